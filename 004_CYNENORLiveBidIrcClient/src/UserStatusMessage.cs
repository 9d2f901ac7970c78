/*
 * Whether a bidding agent is active for a lot on a channel.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class UserStatusMessage : LiveBidMessage
    {
        public long LotNo { get; set; }
        public bool IsActiveBiddingAgent { get; set; }
        public string ChannelName { get; set; }
    }
}
