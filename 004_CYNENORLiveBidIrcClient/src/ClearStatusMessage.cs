/*
 * Status text for a lot, tied to a named channel.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class ClearStatusMessage : LiveBidMessage
    {
        public long LotNo { get; set; }

        public string Status { get; set; }
        public string ChannelName { get; set; }
    }
}
