/*
 * Free text from the seller, attached to a lot number.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class SellerTextMessage : LiveBidMessage
    {
        public string SellerText { get; set; }
        public long LotNo { get; set; }
    }
}
