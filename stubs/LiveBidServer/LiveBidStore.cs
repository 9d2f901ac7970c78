// Stand-in for the LiveBid back end's data: reads livebid-data.json (users, today's event, lanes, items,
// goods, images, configuration) and keeps what the requests change (tokens, bid numbers) in memory.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using ALRATO.Security;
using CYNENOR.LiveBid.Contract.Models;
using CYNENOR.LiveBid.Core.Models;
using CYNENOR.LiveBid.Models;
using Newtonsoft.Json.Linq;

namespace LiveBidServer
{
    /// <summary>
    /// Loads the JSON once into LiveBidData, then sets each event's date and each lane's time from
    /// today's date and copies each item's event, lane, site, company and lot count from its lane
    /// record. After loading, it keeps bearer tokens (from SignIn), LiveBid tokens (from
    /// IssueLiveBidToken or RenewToken) and bid numbers (from Register, keyed by event id and
    /// upper-cased user code) in three dictionaries behind one lock.
    /// </summary>
    public class UserRecord : SecurityProfile
    {
        public string Password { get; set; }
    }

    public class ConductorSettings
    {
        public string ConductorCode { get; set; }
        public string IrcOperName { get; set; }
        public string IrcOperPassword { get; set; }
        public int OpenSeconds { get; set; }
        public int CountSeconds { get; set; }
        public int NextLotSeconds { get; set; }
    }

    public class AppVersion
    {
        public int VersionCode { get; set; }
        public string Url { get; set; }
    }

    public class LiveBidData
    {
        public string ServerUrl { get; set; }
        public string CompanyCode { get; set; }
        public ConductorSettings Conductor { get; set; }
        public LiveBidConfigurationCache Configuration { get; set; }
        public Dictionary<string, AppVersion> LatestVersion { get; set; }
        public List<UserRecord> Users { get; set; }
        public List<Event> Events { get; set; }
        public List<LaneEvent> Lanes { get; set; }
        public Dictionary<long, double> BidRates { get; set; }
        public List<AuctionItem> Items { get; set; }
        public List<Goods> Goods { get; set; }
        public List<GoodsImage> GoodsImages { get; set; }
    }

    public class LiveBidStore
    {
        public LiveBidData Data { get; }
        public List<LaneEventMobile> MobileLanes { get; }
        private readonly object key = new object();
        private readonly Dictionary<string, string> bearerTokens = new Dictionary<string, string>();
        private readonly Dictionary<string, string> liveBidTokens = new Dictionary<string, string>();
        private readonly Dictionary<string, string> bidNumbers = new Dictionary<string, string>();

        public LiveBidStore(string path)
        {
            JObject json = JObject.Parse(File.ReadAllText(path));
            Data = json.ToObject<LiveBidData>();
            MobileLanes = json["Lanes"].ToObject<List<LaneEventMobile>>();
            // The event is today's, whatever day the stand-in starts on.
            foreach (Event e in Data.Events)
            {
                e.AuctionEventDate = DateTime.Today;
            }
            foreach (LaneEvent lane in Data.Lanes)
            {
                lane.AuctionEventLaneTime = DateTime.Today + TimeSpan.Parse(lane.AuctionTime);
            }
            foreach (AuctionItem item in Data.Items)
            {
                LaneEvent lane = FindLane(item.AuctionEventLaneID);
                item.AuctionEventID = lane.AuctionEventID.ToString();
                item.AuctionEventLaneCode = lane.AuctionEventLaneCode;
                item.AuctionLaneDesc = lane.AuctionLaneDesc;
                item.AuctionSiteDesc = Data.Events.First(e => e.AuctionEventId == lane.AuctionEventID).AuctionSiteDesc;
                item.CompanyCode = Data.CompanyCode;
                item.TotalItem = Data.Items.Count(i => i.AuctionEventLaneID == lane.AuctionEventLaneID);
            }
        }

        public UserRecord FindUser(string userCode)
        {
            return Data.Users.FirstOrDefault(u => string.Equals(u.UserCode, userCode, StringComparison.OrdinalIgnoreCase));
        }

        private static string NewToken()
        {
            return Convert.ToHexString(RandomNumberGenerator.GetBytes(16));
        }

        /// <summary>Main Web API sign-in (grant_type=password): a bearer token, or null for a wrong password.</summary>
        public string SignIn(string userCode, string password)
        {
            UserRecord user = FindUser(userCode);
            if (user == null || user.Password != password)
            {
                return null;
            }
            lock (key)
            {
                string token = NewToken();
                bearerTokens[token] = user.UserCode;
                return token;
            }
        }

        public UserRecord UserOfBearer(string authorization)
        {
            if (authorization == null || !authorization.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase))
            {
                return null;
            }
            lock (key)
            {
                string userCode;
                return bearerTokens.TryGetValue(authorization.Substring(7).Trim(), out userCode) ? FindUser(userCode) : null;
            }
        }

        public void SignOut(string authorization)
        {
            lock (key)
            {
                bearerTokens.Remove(authorization.Substring(7).Trim());
            }
        }

        /// <summary>Issues a LiveBid token for a user; CheckUserToken and the conductor accept it.</summary>
        public string IssueLiveBidToken(string userCode)
        {
            lock (key)
            {
                string token = NewToken();
                liveBidTokens[token] = FindUser(userCode).UserCode;
                return token;
            }
        }

        public bool IsIssued(string userCode, string token)
        {
            string owner = OwnerOf(token);
            return owner != null && string.Equals(owner, userCode, StringComparison.OrdinalIgnoreCase);
        }

        public string CheckToken(string userCode, string token)
        {
            return IsIssued(userCode, token) ? token : null;
        }

        /// <summary>The user that a LiveBid token was issued to, or null for none or an unknown token.</summary>
        private string OwnerOf(string token)
        {
            lock (key)
            {
                string owner;
                return token != null && liveBidTokens.TryGetValue(token, out owner) ? owner : null;
            }
        }

        /// <summary>GetSecurityProfile: the profile of the caller whose token the request's header carries.</summary>
        public SecurityProfile Profile(string token)
        {
            string owner = OwnerOf(token);
            if (owner == null)
            {
                return null;
            }
            SecurityProfile profile = JObject.FromObject(FindUser(owner)).ToObject<SecurityProfile>();
            profile.UserToken = token;
            profile.CompanyCode = Data.CompanyCode;
            return profile;
        }

        /// <summary>generateToken: a new LiveBid token for the caller whose token the request's header carries.</summary>
        public string RenewToken(string token)
        {
            string owner = OwnerOf(token);
            return owner == null ? null : IssueLiveBidToken(owner);
        }

        public string GetBidNo(long eventId, string userCode)
        {
            lock (key)
            {
                string bidNo;
                return bidNumbers.TryGetValue(eventId + "/" + userCode.ToUpperInvariant(), out bidNo) ? bidNo : string.Empty;
            }
        }

        /// <summary>Registers a user for an event: a live-bid ("I") bid number, numbered in order of registration.</summary>
        public string Register(long eventId, string userCode)
        {
            lock (key)
            {
                string bidNo = GetBidNo(eventId, userCode);
                if (bidNo.IndexOf("I") == -1 && Data.Events.Any(e => e.AuctionEventId == eventId))
                {
                    bidNo = "I" + (bidNumbers.Count + 1).ToString("0000");
                    bidNumbers[eventId + "/" + userCode.ToUpperInvariant()] = bidNo;
                }
                return bidNo;
            }
        }

        public Goods FindGoods(string itemCode)
        {
            return Data.Goods.FirstOrDefault(g => g.ItemCode == itemCode);
        }

        /// <summary>The main API's product detail of an item: its goods, its lot and its lane and event, as JSON.</summary>
        public string ProductDetail(string itemCode)
        {
            Goods goods = FindGoods(itemCode);
            AuctionItem item = Data.Items.FirstOrDefault(i => i.ItemCode == itemCode);
            if (goods == null || item == null)
            {
                return null;
            }
            LaneEvent lane = FindLane(item.AuctionEventLaneID);
            JObject detail = JObject.FromObject(lane);
            detail.Merge(JObject.FromObject(item));
            detail.Merge(JObject.FromObject(goods));
            detail["Color"] = goods.ColorName;
            detail["ManufactureYear"] = goods.LicenseYears;
            detail["AuctionEventDate"] = DateTime.Today;
            return detail.ToString();
        }

        public LaneEvent FindLane(long laneId)
        {
            return Data.Lanes.FirstOrDefault(l => l.AuctionEventLaneID == laneId);
        }
    }
}
