/*
 * Plain data holder pairing an auction lane ID, item code and lot number with a live-bid message
 * status.
 */
using MainIRC = CYNENOR.LiveBid.IrcClient;

namespace CYNENOR.LiveBid.Bidder.ViewModels
{
    public class HilightItem
    {
        public long AuctionEventLaneID { get; set; }
        public string ItemCode { get; set; }
        public long LotNo { get; set; }
        public MainIRC.LiveBidMessageStatus MainStatus { get; set; }
    }
}
