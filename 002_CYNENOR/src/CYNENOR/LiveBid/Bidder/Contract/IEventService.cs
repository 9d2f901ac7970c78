/*
 * WCF service contract for auction events: listing today's events, with a separate mobile variant,
 * fetching one event, resolving a user's bid number for an event and saving a registration token.
 * Each operation declares SecurityServiceException as a fault contract.
 */
using System.Collections.Generic;
using System.ServiceModel;
using ALRATO.Security;
using CYNENOR.LiveBid.Criteria;
using CYNENOR.LiveBid.Models;
namespace CYNENOR.LiveBid.Bidder.Contract
{
    [ServiceContract]
    public interface IEventService
    {
        [FaultContract(typeof(SecurityServiceException))]
        [OperationContract]
        List<Event> FindTodayEvent(string type);
        [OperationContract]
        [FaultContract(typeof(SecurityServiceException))]
        List<Event> FindTodayEventMobile(string type);
        [OperationContract]
        [FaultContract(typeof(SecurityServiceException))]
        Event GetEvent(LaneEventCriteria criteria);
        [OperationContract]
        [FaultContract(typeof(SecurityServiceException))]
        string GetBidNoByEventId(long eventId, string userCode);
        [OperationContract]
        [FaultContract(typeof(SecurityServiceException))]
        bool SaveAuctionEventRegistrationToken(string token, string companyCode, string userCode, long auctionEventID);
    }
}
