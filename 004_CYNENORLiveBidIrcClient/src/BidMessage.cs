/*
 * Bid on a lot: the bid price, a key number, and the approve and buyer prices.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class BidMessage : LiveBidMessage
    {
        public long LotNo { get; set; }
        public decimal BidPrice { get; set; }
        public long KeyNumber { get; set; }
        public decimal ApprovePrice { get; set; }
        public decimal BuyerPrice { get; set; }
    }
}
