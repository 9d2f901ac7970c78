using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using ALM;
using ALM.DTO;
using ALRATO.Security;
using CYNENOR.LiveBid.Bidder.Contract.Criteria;
using CYNENOR.LiveBid.Contract.Models;
using CYNENOR.LiveBid.Core.Models;
using CYNENOR.LiveBid.Criteria;
using CYNENOR.LiveBid.IrcClient;
using CYNENOR.LiveBid.Mobile.Constants;
using CYNENOR.LiveBid.Mobile.Service;
using CYNENOR.LiveBid.Mobile.ServiceClient;
using CYNENOR.LiveBid.Models;
using Newtonsoft.Json.Linq;
using Xunit;

namespace LiveBid.Server.Tests
{
    /// <summary>
    /// The LiveBid stand-in servers (stubs/LiveBidServer, started with ngircd by .ci/start.d) as the app
    /// reaches them: its WCF service clients, its main-API calls and its IRC client.
    /// </summary>
    public class LiveBidServerTests : IClassFixture<LiveBid.Jobs.Tests.StandInTurn>
    {
        private static readonly JObject Data = JObject.Parse(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "livebid-data.json")));
        private static readonly JToken Buyer = Data["Users"].First(u => (bool)u["IsBuyer"]);
        private static readonly string BuyerCode = (string)Buyer["UserCode"];
        private static readonly long EventId = (long)Data["Events"][0]["AuctionEventId"];
        private static int connections;

        static LiveBidServerTests()
        {
            API.Url = (string)Data["ServerUrl"] + "/";
            LiveBidConstants.LiveBidServerAddress = (string)Data["ServerUrl"] + "/LiveBid";
        }

        private static async Task<string> SignInAndGetLiveBidToken(JToken user)
        {
            using (var http = new HttpClient())
            {
                HttpResponseMessage response = await http.PostAsync(API.BaseUrlToken, new FormUrlEncodedContent(new Dictionary<string, string>
                {
                    { "grant_type", ALMDefault.grant_type },
                    { "username", (string)user["UserCode"] },
                    { "password", (string)user["Password"] },
                }));
                HttpClientExtension.Token = (string)JObject.Parse(await response.Content.ReadAsStringAsync())["access_token"];
            }
            return await App.GenerateToken();
        }

        private static async Task Register(long auctionEventId)
        {
            await HttpClientExtension.HttpClientInstance.SendAsyncWithToken(API.BaseUrl + API.RegisterAuctionEventFromLiveBid,
                HttpMethod.Post, new List<int> { (int)auctionEventId });
        }

        /// <summary>Connects as the app does (nick "UserCode||n") and answers the conductor's token request.</summary>
        private static LiveBidIrcClient Connect(string userCode, string token, BlockingCollection<LiveBidMessage> messages)
        {
            LiveBidConfigurationCache configuration = new ConfigurationServiceClient().FindConfiguration();
            var irc = new LiveBidIrcClient
            {
                TimeoutLimitess = configuration.TimeoutLimit,
                ServerAddress = configuration.IrcServerAddress,
                ServerPort = configuration.IrcServerPort,
            };
            irc.OnRequestUserTokenMessageReceived += (client, e) =>
                client.SendMessage(((RequestUserTokenMessage)e.Message).SenderName, new ResponseTokenMessage { UserCode = userCode, UserToken = token });
            LiveBidIrcClient.LiveBidMessageHandler collect = (client, e) => messages.Add(e.Message);
            irc.OnLiveBidLoginSuccessMessageReceived += collect;
            irc.OnLiveBidLoginFailedMessageReceived += collect;
            irc.OnLotDetailMessageReceived += collect;
            irc.OnFailedBiddingMessageReceived += collect;
            string nick = userCode + "||" + (int)DateTime.Now.TimeOfDay.TotalSeconds + ++connections;
            irc.Connect(nick, nick, nick);
            return irc;
        }

        private static T Next<T>(BlockingCollection<LiveBidMessage> messages) where T : LiveBidMessage
        {
            LiveBidMessage message;
            while (messages.TryTake(out message, TimeSpan.FromSeconds(20)))
            {
                if (message is T found)
                {
                    return found;
                }
            }
            throw new TimeoutException("No " + typeof(T).Name);
        }

        [Fact]
        public async Task ALiveBidTokenFromTheMainApiPassesCheckUserTokenAndAWrongOneIsRefused()
        {
            string token = await SignInAndGetLiveBidToken(Buyer);
            var service = new AuthenticationServiceClient();
            var criteria = new UserTokenCriteria { UserCode = BuyerCode, UserToken = token, CompanyCode = "001" };

            Assert.Equal(token, service.CheckUserToken(criteria));
            SecurityProfile profile = service.GetSecurityProfile();
            Assert.Equal(BuyerCode, profile.UserCode);
            Assert.Equal(token, profile.UserToken);
            Assert.True(profile.IsBuyer);

            criteria.UserToken = token + "0";
            Assert.Null(service.CheckUserToken(criteria));
            Assert.Null(service.GetSecurityProfile());
        }

        [Fact]
        public void TodaysEventIsListedWithItsLanes()
        {
            Event today = Assert.Single(new EventServiceClient().FindTodayEventMobile(string.Empty));
            Assert.Equal(DateTime.Today, today.AuctionEventDate);

            List<LaneEventMobile> lanes = new LaneEventServiceClient().FindLaneEventMobile(today.AuctionEventId.ToString());
            Assert.Equal(new[] { "A", "B" }, lanes.Select(l => l.AuctionEventLaneCode));
            Assert.All(lanes, l => Assert.Equal(today.AuctionEventId, l.AuctionEventID));

            var criteria = new LaneEventCriteria { AuctionEventID = today.AuctionEventId.ToString(), AuctionEventLaneCode = "B" };
            Assert.Equal(today.AuctionSiteDesc, new EventServiceClient().GetEvent(criteria).AuctionSiteDesc);
            Assert.Equal(new[] { 1, 2 }, lanes.Select(l => l.AuctionLaneNo));
            Assert.Equal(today.AuctionEventId, new LaneEventServiceClient().GetLaneEvent(criteria).AuctionEventID);
        }

        [Fact]
        public async Task RegisteringForTheEventGivesALiveBidNumber()
        {
            JToken seller = Data["Users"].First(u => (bool)u["IsSeller"]);
            await SignInAndGetLiveBidToken(seller);

            await Register(EventId);

            string bidNo = new EventServiceClient().GetBidNoByEventId(EventId, (string)seller["UserCode"]);
            Assert.StartsWith("I", bidNo);
            await Register(EventId);
            Assert.Equal(bidNo, new EventServiceClient().GetBidNoByEventId(EventId, (string)seller["UserCode"]));
        }

        [Fact]
        public async Task ALotsItemGoodsAndImagesAreServed()
        {
            AuctionItem item = new AuctionItemServiceClient().GetAuctionItem(new AuctionItemCriteria { AuctionEventLaneID = (long)Data["Lanes"][0]["AuctionEventLaneID"], LotNo = 2 });
            Assert.Equal("A", item.AuctionEventLaneCode);

            var criteria = new GoodsCriteria { ItemCode = item.ItemCode };
            Assert.Equal(item.ItemCode, new GoodsServiceClient().GetGoods(criteria).ItemCode);
            GoodsImage image = new GoodsServiceClient().FindGoodsImage(criteria).First();
            string url = new ConfigurationServiceClient().FindConfiguration().LiveBidUrl + image.FilePath + image.FileName;
            using (var http = new HttpClient())
            {
                Assert.Equal("image/png", (await http.GetAsync(url)).Content.Headers.ContentType.MediaType);
            }
        }

        [Fact]
        public async Task AfterTheHandshakeABidComesBackAsTheLotWithTheRaisedPriceAndTheBidderAsWinner()
        {
            string token = await SignInAndGetLiveBidToken(Buyer);
            await Register(EventId);
            var messages = new BlockingCollection<LiveBidMessage>();
            LiveBidIrcClient irc = Connect(BuyerCode, token, messages);
            try
            {
                Next<LiveBidLoginSuccessMessage>(messages);
                irc.Join(EventId + "_A");
                // The lane may be between lots: wait for one that is auctioning.
                LotDetailMessage lot = Next<LotDetailMessage>(messages);
                while (lot.MainStatus != ((int)LiveBidMessageStatus.Auctioning).ToString())
                {
                    lot = Next<LotDetailMessage>(messages);
                }

                irc.SendMessage(lot.ConductorCode, new BidMessage { LotNo = lot.LotNo, BidPrice = lot.CurrentPrice + (decimal)lot.BidRate });

                LotDetailMessage raised = Next<LotDetailMessage>(messages);
                Assert.Equal(lot.LotNo, raised.LotNo);
                Assert.Equal(lot.CurrentPrice + (decimal)lot.BidRate, raised.CurrentPrice);
                Assert.Equal(BuyerCode, raised.WinnerCode);

                // A bid on the price before it is too late.
                irc.SendMessage(lot.ConductorCode, new BidMessage { LotNo = lot.LotNo, BidPrice = lot.CurrentPrice + (decimal)lot.BidRate });
                Assert.Equal(lot.LotNo, Next<FailedBiddingMessage>(messages).LotNo);
            }
            finally
            {
                irc.Disconnect();
            }
        }

        [Fact]
        public async Task AHandshakeWithATokenThatWasNotIssuedFails()
        {
            string token = await SignInAndGetLiveBidToken(Buyer);
            var messages = new BlockingCollection<LiveBidMessage>();
            LiveBidIrcClient irc = Connect(BuyerCode, token + "0", messages);
            try
            {
                Assert.True(Next<LiveBidLoginFailedMessage>(messages).MisMatchUserToken);
            }
            finally
            {
                irc.Disconnect();
            }
        }
    }
}
