/*
 * Text saying why bidding on a lot failed, on a named channel.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class FailedBiddingMessage : LiveBidMessage
    {
        public string ChannelName { get; set; }
        public long LotNo { get; set; }
        public string AnnounmentFail { get; set; }
    }
}
