/*
 * WCF service contract for lane events: listing them by site ID, with a mobile variant that
 * returns LaneEventMobile, and fetching one by LaneEventCriteria.
 */
using CYNENOR.LiveBid.Core.Models;
using CYNENOR.LiveBid.Criteria;
using System.Collections.Generic;
using System.ServiceModel;
using ALRATO.Security;
using CYNENOR.LiveBid.Models;

namespace CYNENOR.LiveBid.Bidder.Contract
{
    [ServiceContract]
    public interface ILaneEventService
    {
        /// <summary>
        /// The site ID is passed as a string, not a number.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(SecurityServiceException))]
        List<LaneEvent> FindLaneEvent(string siteid);
        [FaultContract(typeof(SecurityServiceException))]
        [OperationContract]
        LaneEvent GetLaneEvent(LaneEventCriteria criteria);
        [OperationContract]
        [FaultContract(typeof(SecurityServiceException))]
        List<LaneEventMobile> FindLaneEventMobile(string siteid);
    }
}
