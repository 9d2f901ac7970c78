/*
 * Status of a LiveBid message, numbered 1 to 4 from Normal to Auctioned.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public enum LiveBidMessageStatus
    {
        Normal = 1,
        Ready = 2,
        Auctioning = 3,
        Auctioned = 4,
    }
}
