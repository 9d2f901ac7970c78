// Stand-in for the LiveBid WCF services (served over SOAP 1.1 by SoapCore): the six service contracts of
// the app, answered from LiveBidStore. Operations the app never calls are not served.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using ALRATO.Security;
using CYNENOR.LiveBid.Bidder.Contract;
using CYNENOR.LiveBid.Bidder.Contract.Criteria;
using CYNENOR.LiveBid.Bidder.Contract.Models;
using CYNENOR.LiveBid.Contract.Models;
using CYNENOR.LiveBid.Core.Models;
using CYNENOR.LiveBid.Criteria;
using CYNENOR.LiveBid.Models;
using Microsoft.AspNetCore.Http;
using SoapCore.Extensibility;
using SoapCore.ServiceModel;
using System.ServiceModel.Channels;

namespace LiveBidServer
{
    public class AuthenticationService : IAuthenticationService
    {
        private readonly LiveBidStore store;
        private readonly Conductor conductor;
        private readonly IHttpContextAccessor request;

        public AuthenticationService(LiveBidStore store, Conductor conductor, IHttpContextAccessor request)
        {
            this.store = store;
            this.conductor = conductor;
            this.request = request;
        }

        /// <summary>The caller's token, from the request's header (TokenHeaderInspector).</summary>
        private string CallerToken => request.HttpContext.Items[TokenHeaderInspector.Key] as string;

        public string CheckUserToken(UserTokenCriteria criteria) => store.CheckToken(criteria.UserCode, criteria.UserToken);
        public SecurityProfile GetSecurityProfile() => store.Profile(CallerToken);
        public string generateToken() => store.RenewToken(CallerToken);
        public bool UserAlreadyInIRC(string usercode) => conductor.IsLoggedIn(usercode);
        /// <summary>
        /// Unlike a working service, GetUserData, DeleteUserToken and Login throw
        /// NotSupportedException here, so a client that calls them gets a failure instead of an
        /// answer.
        /// </summary>
        public UserData GetUserData(UserTokenCriteria criteria) => throw new NotSupportedException();
        public void DeleteUserToken(UserTokenCriteria criteria) => throw new NotSupportedException();
        public string Login(string usercode, string password) => throw new NotSupportedException();
    }

    /// <summary>
    /// Reads the token header that the app's clients put on each request (MessageSecurityTokenHelper.SetToken:
    /// "token" in namespace "ns") into the request's items, for the services that answer for the caller.
    /// </summary>
    public class TokenHeaderInspector : IMessageInspector2
    {
        public const string Key = "token";
        private readonly IHttpContextAccessor request;

        public TokenHeaderInspector(IHttpContextAccessor request)
        {
            this.request = request;
        }

        public object AfterReceiveRequest(ref Message message, ServiceDescription serviceDescription)
        {
            int header = message.Headers.FindHeader("token", "ns");
            request.HttpContext.Items[Key] = header < 0 ? null : message.Headers.GetHeader<string>(header);
            return null;
        }

        public void BeforeSendReply(ref Message reply, ServiceDescription serviceDescription, object correlationState)
        {
        }
    }

    public class ConfigurationService : IConfigurationService
    {
        private readonly LiveBidStore store;
        public ConfigurationService(LiveBidStore store) { this.store = store; }

        public LiveBidConfigurationCache FindConfiguration() => store.Data.Configuration;
    }

    public class EventService : IEventService
    {
        private readonly LiveBidStore store;
        public EventService(LiveBidStore store) { this.store = store; }

        public List<Event> FindTodayEventMobile(string type) => store.Data.Events.Where(e => e.AuctionEventDate == DateTime.Today).ToList();
        public Event GetEvent(LaneEventCriteria criteria) => store.Data.Events.FirstOrDefault(e => e.AuctionEventId.ToString() == criteria.AuctionEventID);
        public string GetBidNoByEventId(long eventId, string userCode) => store.GetBidNo(eventId, userCode);
        public List<Event> FindTodayEvent(string type) => throw new NotSupportedException();
        public bool SaveAuctionEventRegistrationToken(string token, string companyCode, string userCode, long auctionEventID) => throw new NotSupportedException();
    }

    public class LaneEventService : ILaneEventService
    {
        private readonly LiveBidStore store;
        public LaneEventService(LiveBidStore store) { this.store = store; }

        public List<LaneEventMobile> FindLaneEventMobile(string siteid) => store.MobileLanes.Where(l => l.AuctionEventID.ToString() == siteid).ToList();
        public LaneEvent GetLaneEvent(LaneEventCriteria criteria) => store.Data.Lanes.FirstOrDefault(l =>
            l.AuctionEventID.ToString() == criteria.AuctionEventID && l.AuctionEventLaneCode == criteria.AuctionEventLaneCode);
        public List<LaneEvent> FindLaneEvent(string siteid) => throw new NotSupportedException();
    }

    public class AuctionItemService : IAuctionItemService
    {
        private readonly LiveBidStore store;
        public AuctionItemService(LiveBidStore store) { this.store = store; }

        public AuctionItem GetAuctionItem(AuctionItemCriteria criteria) => store.Data.Items.FirstOrDefault(i =>
            i.AuctionEventLaneID == criteria.AuctionEventLaneID && i.LotNo == criteria.LotNo);
        public AuctionItem GetAuctionItemByID(long auctionItemID) => store.Data.Items.FirstOrDefault(i => i.AuctionItemID == auctionItemID);
        /// <summary>
        /// Six of this service's eight operations throw NotSupportedException in this stub; only
        /// the two lookups above answer, from the store.
        /// </summary>
        public List<AuctionItem> FindAuctionItem(AuctionItemCriteria criteria) => throw new NotSupportedException();
        public List<CatalogItem> FindAuctionItemCatalog(AuctionItemCriteria criteria) => throw new NotSupportedException();
        public int AddFavoriteItem(AuctionItem item) => throw new NotSupportedException();
        public bool CheckBeforeAddAuctionItem(AuctionItem item) => throw new NotSupportedException();
        public int DeleteFavoriteItem(long favouriteItemID) => throw new NotSupportedException();
        public List<HistoryItem> FindHistoryItem(AuctionItemCriteria criteria) => throw new NotSupportedException();
    }

    public class GoodsService : IGoodsService
    {
        private readonly LiveBidStore store;
        public GoodsService(LiveBidStore store) { this.store = store; }

        public Goods GetGoods(GoodsCriteria criteria) => store.FindGoods(criteria.ItemCode);
        public ObservableCollection<GoodsImage> FindGoodsImage(GoodsCriteria criteria) => new ObservableCollection<GoodsImage>(
            store.Data.GoodsImages.Where(i => i.ItemCode == criteria.ItemCode).OrderBy(i => i.ImageSeq));
    }
}
