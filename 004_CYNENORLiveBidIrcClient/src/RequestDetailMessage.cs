/*
 * Detail request with no fields beyond the inherited Type name.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class RequestDetailMessage : LiveBidMessage
    {

    }
}
