/*
 * Login failure flags for a token mismatch and a full server, set separately.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class LiveBidLoginFailedMessage : LiveBidMessage
    {
        public bool MisMatchUserToken { get; set; }
        public bool ServerFull { get; set; }
    }
}
