/*
 * Event data that pairs a parsed LiveBidMessage with its channel, its sender and its raw text.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class LiveBidEventArgs
    {
        public string ChannelName{ get; set; }
        public string SenderName { get; set; }
        public LiveBidMessage Message { get; set; }
        public string RawMessage { get; set; }
    }
}
