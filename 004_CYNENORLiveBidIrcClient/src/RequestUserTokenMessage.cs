/*
 * Request for a user token that names its sender.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class RequestUserTokenMessage : LiveBidMessage
    {
        public string SenderName { get; set; }
    }
}
