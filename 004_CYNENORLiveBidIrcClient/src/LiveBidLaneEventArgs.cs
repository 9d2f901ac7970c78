/*
 * Event data that names a channel, an event id and a lane code.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class LiveBidLaneEventArgs
    {
        public string ChannelName { get; set; }
        public string EventID { get; set; }
        public string LaneCode { get; set; }
    }
}
