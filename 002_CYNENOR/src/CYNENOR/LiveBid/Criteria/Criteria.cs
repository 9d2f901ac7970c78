using System.Runtime.Serialization;

namespace CYNENOR.LiveBid.Criteria
{
    /// <summary>
    /// Selects one lot of a lane for a user (IAuctionItemService).
    /// </summary>
    [DataContract]
    public class AuctionItemCriteria
    {
        [DataMember]
        public long AuctionEventLaneID { get; set; }
        [DataMember]
        public long LotNo { get; set; }
        [DataMember]
        public string UserCode { get; set; }
    }

    /// <summary>
    /// Selects an event and one of its lanes (IEventService.GetEvent, ILaneEventService.GetLaneEvent).
    /// </summary>
    [DataContract]
    public class LaneEventCriteria
    {
        [DataMember]
        public string AuctionEventID { get; set; }
        [DataMember]
        public string AuctionEventLaneCode { get; set; }
    }

    /// <summary>
    /// Selects the goods of an item and their images (IGoodsService).
    /// </summary>
    [DataContract]
    public class GoodsCriteria
    {
        [DataMember]
        public string ItemCode { get; set; }
    }
}
