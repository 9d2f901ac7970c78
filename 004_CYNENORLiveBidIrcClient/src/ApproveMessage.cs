/*
 * Message that pairs a lot number with its approve price.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class ApproveMessage : LiveBidMessage
    {
        public decimal ApprovePrice { get; set; }
        public long LotNo { get; set; }
    }
}
