using System;
using System.Runtime.Serialization;

namespace CYNENOR.LiveBid.Models
{
    /// <summary>
    /// One lane of an auction event, as ILaneEventService.GetLaneEvent returns it.
    /// </summary>
    [DataContract]
    public class LaneEvent
    {
        [DataMember]
        public DateTime AuctionEventLaneTime { get; set; }
        [DataMember]
        public long AuctionEventLaneID { get; set; }
        [DataMember]
        public long AuctionEventID { get; set; }
        [DataMember]
        public string AuctionEventLaneCode { get; set; }
        [DataMember]
        public string CategoryCode { get; set; }
        [DataMember]
        public string AuctionSiteCode { get; set; }
        [DataMember]
        public string AuctionLaneCode { get; set; }
        [DataMember]
        public string AuctionEventLaneDesc { get; set; }
        [DataMember]
        public string AuctionDeposit { get; set; }
        [DataMember]
        public int TotalItem { get; set; }
        [DataMember]
        public string AuctionLaneDesc { get; set; }
        [DataMember]
        public string AuctionTime { get; set; }
        [DataMember]
        public bool Active { get; set; }
    }

    /// <summary>
    /// The short lane entry of the lane list (ILaneEventService.FindLaneEventMobile).
    /// </summary>
    [DataContract]
    public class LaneEventMobile
    {
        [DataMember]
        public long AuctionEventID { get; set; }
        [DataMember]
        public string AuctionEventLaneCode { get; set; }
        [DataMember]
        public int AuctionLaneNo { get; set; }
        [DataMember]
        public string CategoryCode { get; set; }
    }

    /// <summary>
    /// A bid history entry (IAuctionItemService.FindHistoryItem); the app reads none of its fields.
    /// </summary>
    [DataContract]
    public class HistoryItem
    {
    }

    /// <summary>
    /// Status of an auction item in AuctionInfoMessage.MainStatus: an item that is closing or sold
    /// leaves the seller's "items auctioning" banner.
    /// </summary>
    public enum AuctionItemStatus
    {
        Closing = 5,
        Sold = 6
    }
}
