/*
 * Reply that carries a user token and its user code.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class ResponseTokenMessage : LiveBidMessage
    {
        public string UserToken { get; set; }
        public string UserCode { get; set; }
    }
}
