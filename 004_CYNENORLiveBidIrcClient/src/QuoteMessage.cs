/*
 * Buyer price quoted for a lot number.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class QuoteMessage : LiveBidMessage
    {
        public decimal BuyerPrice { get; set; }
        public long LotNo { get; set; }
    }
}
