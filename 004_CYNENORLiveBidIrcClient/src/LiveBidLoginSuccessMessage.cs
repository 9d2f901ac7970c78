/*
 * Login success signal that carries no data beyond the inherited Type name.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class LiveBidLoginSuccessMessage : LiveBidMessage
    {
    }
}
