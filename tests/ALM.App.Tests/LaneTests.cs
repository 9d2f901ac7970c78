/*
 * Runs the app's LaneEventVM and EventSummaryVM against live IRC traffic, with a fresh container
 * and two newly connected clients for each test. The constructor fills the container before
 * anything is resolved from it. JoinLane then builds a lane view model and puts both clients in
 * its channel. SendLot has the conductor post a lot and blocks until the view model raises
 * OnStateChanged. Flags are read only after such a wait, and CanQuoting only after
 * CalculateCanQuoting. Channel names are the random event id, an underscore and the lane code, for
 * example 123456_A.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;
using System.Threading;
using ALRATO.Security;
using CYNENOR.LiveBid.Bidder.Contract;
using CYNENOR.LiveBid.Bidder.Utils;
using CYNENOR.LiveBid.Bidder.ViewModels;
using CYNENOR.LiveBid.Contract.Models;
using CYNENOR.LiveBid.Core;
using CYNENOR.LiveBid.Core.Models;
using CYNENOR.LiveBid.Criteria;
using CYNENOR.LiveBid.IrcClient;
using CYNENOR.LiveBid.Mobile.Constants;
using CYNENOR.LiveBid.Mobile.ServiceClient;
using CYNENOR.LiveBid.Mobile.ViewModels;
using CYNENOR.LiveBid.Models;
using Prism.Events;
using Microsoft.Practices.Unity;
using Xunit;

namespace ALM.Mobile.Tests
{
    /// <summary>
    /// LiveBid's lane view models as the app joins them: Unity, the IRC client on the running
    /// ngircd (.ci/start.d/20-ngircd.sh), and a second IRC client in the test as the conductor.
    /// The item and goods services answer from the test, behind the app's own client classes.
    /// </summary>
    public class LaneTests : IDisposable
    {
        private const string Host = "127.0.0.1"; // stubs/ngircd/ngircd.conf
        private const int Port = 16667;
        /// <summary>
        /// Static, so one generator serves every instance; it gives each test its own event id and
        /// nicknames on the shared server.
        /// </summary>
        private static readonly Random random = new Random();

        /// <summary>
        /// xUnit makes a new instance of this class for each test, so every test gets its own
        /// container, clients, event id and conductor nick.
        /// </summary>
        private readonly IUnityContainer container = new UnityContainer();
        private readonly LiveBidIrcClient app = NewClient();
        private readonly LiveBidIrcClient conductor = NewClient();
        private readonly long eventId = random.Next(100000, 999999);
        private readonly string conductorNick = "C" + random.Next(100000, 999999);

        public LaneTests()
        {
            TestPlatform.Init();
            LiveBidConstants.LiveBidServerAddress = "http://127.0.0.1:9";
            container.RegisterInstance<IEventAggregator>(new EventAggregator());
            container.RegisterInstance<IConfigurationService>(new Configuration());
            container.RegisterInstance<IAuctionItemService>(new AuctionItems());
            container.RegisterInstance<IGoodsService>(new GoodsClient());
            container.RegisterInstance(app);
            // Called only after the four registrations above, because it is handed the container
            // that holds them.
            LiveBidConfigurationCacheHolder.Initialize(container);
            // Both clients connect here, so every test starts with the app and the conductor
            // already on the server.
            app.Connect("B" + random.Next(100000, 999999) + "||1", "bidder", "bidder");
            conductor.Connect(conductorNick, conductorNick, conductorNick);
        }

        /// <summary>
        /// xUnit calls this after each test, so neither client stays connected once the test's
        /// instance is done.
        /// </summary>
        public void Dispose()
        {
            app.Disconnect();
            conductor.Disconnect();
        }

        /// <summary>
        /// Static because field initializers cannot call instance methods. Both clients point at
        /// the same server and get 15000 as TimeoutLimitess.
        /// </summary>
        private static LiveBidIrcClient NewClient()
        {
            return new LiveBidIrcClient { ServerAddress = Host, ServerPort = Port, TimeoutLimitess = 15000 };
        }

        private LaneEventVM JoinLane(string laneCode)
        {
            // Unity builds a new view model from what is registered. Lane ID 7 is copied by
            // AuctionItems into the items it makes. The conductor joins the channel before the
            // app, and the view model is returned before any lot has arrived.
            var vm = container.Resolve<LaneEventVM>();
            vm.Initialize(new LaneEvent { AuctionEventID = eventId, AuctionEventLaneCode = laneCode, AuctionEventLaneID = 7 });
            vm.BidNo = "I0001";
            conductor.Join(eventId + "_" + laneCode);
            app.Join(eventId + "_" + laneCode);
            return vm;
        }

        // Sends a lot to the lane and waits until the view model has applied it.
        private void SendLot(LaneEventVM vm, string laneCode, LotDetailMessage lot)
        {
            using (var applied = new ManualResetEventSlim())
            {
                // The handler is attached before the message goes out, so a quick state change is
                // not missed. Any OnStateChanged raise releases the wait.
                LaneEventVM.AuctionControlStateChanged done = (s, e) => applied.Set();
                vm.OnStateChanged += done;
                lot.ConductorCode = conductorNick;
                // No lot sent in this class sets MessageParameter, so every one gets these six
                // empty strings.
                lot.MessageParameter = lot.MessageParameter ?? new object[] { "", "", "", "", "", "" };
                conductor.SendMessage("#" + eventId + "_" + laneCode, lot);
                // Fails the test if no state change is raised within 5000 ms.
                Assert.True(applied.Wait(5000), "the lot was not applied within 5 s");
                vm.OnStateChanged -= done;
            }
        }

        [Fact]
        public void BuyerMayActivateAndBidOnALiveLotUntilHeLeadsOrIsRejected()
        {
            ClientAuthenticationHelper.SecurityProfile = new SecurityProfile { UserCode = "B01", UserType = UserType.Member, IsBuyer = true };
            var vm = JoinLane("A");
            // Marks the bidding agent active for lot 1. Nothing waits for this message; only the
            // SendLot that follows is awaited.
            conductor.SendMessage("#" + eventId + "_A", new UserStatusMessage { ChannelName = "#" + eventId + "_A", IsActiveBiddingAgent = true, LotNo = 1 });

            SendLot(vm, "A", new LotDetailMessage { LotNo = 1, MainStatus = "3", SubStatus = "3", CurrentPrice = 1000, BidRate = 100, IsLiveBidItem = true, MessageCode = ActivityMessageCode.Null });
            Assert.Equal(1, vm.CurrentLotNo);
            // I-1 comes from AuctionItems, which makes ItemCode as I- plus the lot number.
            Assert.Equal("I-1", vm.Item.ItemCode);
            Assert.True(vm.CanActivate);
            Assert.True(vm.CanBidding);
            Assert.True(vm.BidCommand.CanExecute(null));
            // CanQuoting is read only after CalculateCanQuoting, which the test calls again after
            // each change it checks.
            vm.CalculateCanQuoting();
            Assert.True(vm.CanQuoting);

            // The buyer leads: no bid against himself, and no quote once there is a winner.
            SendLot(vm, "A", new LotDetailMessage { LotNo = 1, MainStatus = "3", SubStatus = "3", CurrentPrice = 1100, BidRate = 100, WinnerCode = "B01", IsLiveBidItem = true, MessageCode = ActivityMessageCode.OtherBidderHasBid });
            Assert.False(vm.CanBidding);
            Assert.True(vm.IsLeader);
            vm.CalculateCanQuoting();
            Assert.False(vm.CanQuoting);

            // A rejected bid closes bidding even with another winner.
            SendLot(vm, "A", new LotDetailMessage { LotNo = 1, MainStatus = "3", SubStatus = "3", CurrentPrice = 1100, BidRate = 100, WinnerCode = "B02", IsLiveBidItem = true, MessageCode = ActivityMessageCode.Reject });
            Assert.False(vm.CanBidding);

            // A lot that is not a live-bid item, and a lane no longer auctioning, take no bids.
            SendLot(vm, "A", new LotDetailMessage { LotNo = 1, MainStatus = "3", SubStatus = "3", CurrentPrice = 1100, BidRate = 100, WinnerCode = "B02", IsLiveBidItem = false, MessageCode = ActivityMessageCode.Null });
            Assert.False(vm.CanBidding);
            SendLot(vm, "A", new LotDetailMessage { LotNo = 2, MainStatus = "4", SubStatus = "12", CurrentPrice = 0, BidRate = 100, IsLiveBidItem = true, MessageCode = ActivityMessageCode.Null });
            Assert.False(vm.CanActivate);
            Assert.False(vm.CanBidding);
            Assert.False(vm.BidCommand.CanExecute(null));
        }

        [Fact]
        public void VisitorsAndSellersNeverBidAndASellerApprovesOnlyHisOwnGoods()
        {
            // ClientAuthenticationHelper.SecurityProfile is static. Each test sets it first, and
            // xUnit runs the tests of one class one after another, so no test overwrites another's
            // profile mid-run.
            ClientAuthenticationHelper.SecurityProfile = new SecurityProfile { UserCode = "V01", UserType = UserType.Visitor };
            var vm = JoinLane("B");
            conductor.SendMessage("#" + eventId + "_B", new UserStatusMessage { ChannelName = "#" + eventId + "_B", IsActiveBiddingAgent = true, LotNo = 1 });
            SendLot(vm, "B", new LotDetailMessage { LotNo = 1, MainStatus = "3", SubStatus = "3", CurrentPrice = 1000, BidRate = 100, IsLiveBidItem = true, MessageCode = ActivityMessageCode.Null });
            Assert.False(vm.CanActivate);
            Assert.False(vm.CanBidding);
            vm.CalculateCanQuoting();
            Assert.False(vm.CanQuoting);

            // This SellerCode equals the one GoodsChannel puts on every Goods, so the goods of lot
            // 2 count as this seller's own.
            ClientAuthenticationHelper.SecurityProfile = new SecurityProfile { UserCode = "S01", SellerCode = GoodsClient.SellerCode, UserType = UserType.Seller, IsSeller = true };
            SendLot(vm, "B", new LotDetailMessage { LotNo = 2, MainStatus = "3", SubStatus = "3", CurrentPrice = 1000, BidRate = 100, IsLiveBidItem = true, MessageCode = ActivityMessageCode.Null });
            Assert.False(vm.CanActivate);
            vm.CalculateCanQuoting();
            Assert.True(vm.CanQuoting);

            // The static profile is changed in place, and quoting is recalculated without a new
            // lot. It turns off, so the comparison with the goods' seller S01 is made at
            // CalculateCanQuoting time.
            ClientAuthenticationHelper.SecurityProfile.SellerCode = "S99";
            vm.CalculateCanQuoting();
            Assert.False(vm.CanQuoting);
        }

        [Fact]
        public void AnnouncementIsDecodedFromItsBase64FragmentsInIndexOrder()
        {
            ClientAuthenticationHelper.SecurityProfile = new SecurityProfile { UserCode = "B01", UserType = UserType.Member, IsBuyer = true };
            var vm = JoinLane("C");
            var shown = new List<string>();
            // Two announcements are expected: the three fragments joined into one, then the plain
            // Lane closed.
            using (var done = new CountdownEvent(2))
            {
                // The list is locked because the handler may be raised on a thread other than the
                // test's.
                vm.OnAnnouncementMsgChanged += (sender, isClear, e) => { lock (shown) shown.Add(sender as string); done.Signal(); };
                // The key is made from this test's event id, and the three fragments share it.
                string key = "k" + eventId;
                // The fragments are text~index~2~key, sent in the order 1, 0, 2. Joining them by
                // index gives the first expected string. The last fragment has no tildes and is
                // shown as it stands.
                foreach (var fragment in new[] { "lot 5 ~1~2~" + key, "ราคาเริ่มต้น ~0~2~" + key, "starts now~2~2~" + key, "Lane closed" })
                {
                    // Each announcement is Base64 of UTF-16 (Encoding.Unicode) bytes; the expected
                    // strings hold only if the view model decodes them the same way.
                    conductor.SendMessage("#" + eventId + "_C", new AnnounceMessage { LotNo = 5, Announment = Convert.ToBase64String(Encoding.Unicode.GetBytes(fragment)) });
                }
                Assert.True(done.Wait(5000), "announcements not shown within 5 s");
            }
            Assert.Equal(new[] { "ราคาเริ่มต้น lot 5 starts now", "Lane closed" }, shown);
            // The view model keeps the last announcement shown.
            Assert.Equal("Lane closed", vm.AnnouncementText);
        }

        [Fact]
        public void EventSummaryAddsAJoinedLaneAndRemovesItAgain()
        {
            ClientAuthenticationHelper.SecurityProfile = new SecurityProfile { UserCode = "B01", UserType = UserType.Member, IsBuyer = true };
            var summary = container.Resolve<EventSummaryVM>();
            // Built on its own, without JoinLane, so the conductor never joins channel D and the
            // joining is left to the summary.
            var lane = container.Resolve<LaneEventVM>();
            lane.Initialize(new LaneEvent { AuctionEventID = eventId, AuctionEventLaneCode = "D" });
            string channel = eventId + "_D";

            // An AutoResetEvent resets after each successful WaitOne, so the second wait needs a
            // second OnJoiningChannelFinish.
            using (var finished = new AutoResetEvent(false))
            {
                summary.OnJoiningChannelFinish += (s, e) => finished.Set();
                summary.addLaneEventVM(channel, lane);
                Assert.True(finished.WaitOne(20000), "the lane was not joined within 20 s");

                // Added again while it is listed (here after its channel was left): joined, listed once.
                app.Leave(channel, string.Empty);
                summary.addLaneEventVM(channel, lane);
                Assert.True(finished.WaitOne(20000), "adding a listed lane again did not finish");
            }
            Assert.Same(lane, Assert.Single(summary.LaneEventVMs));
            Assert.Same(lane, summary.JoinedLaneEvents[channel]);
            Assert.NotNull(app.GetChannel(channel));

            summary.removeLaneEventVM(lane);
            Assert.Empty(summary.LaneEventVMs);
            Assert.Empty(summary.JoinedLaneEvents);
            // Leaving is not immediate, so this polls up to 50 times at 100 ms, 5 s in all, before
            // asserting the channel is gone.
            for (int i = 0; i < 50 && app.GetChannel(channel) != null; i++) Thread.Sleep(100);
            Assert.Null(app.GetChannel(channel));
        }

        private class Configuration : IConfigurationService
        {
            public LiveBidConfigurationCache FindConfiguration()
            {
                // Points the app's IRC settings at the same server and port as the test clients.
                // TimeoutLimit is 5000 here, against 15000 on the clients.
                return new LiveBidConfigurationCache { IrcServerAddress = Host, IrcServerPort = Port, TimeoutLimit = 5000, ActivateTimeDelay = 10, UnSupportAndroidArchitecture = "", LiveBidUrl = "http://127.0.0.1:9/" };
            }
        }

        /// <summary>
        /// Only GetAuctionItem answers; every other member throws NotSupportedException.
        /// </summary>
        private class AuctionItems : IAuctionItemService
        {
            public AuctionItem GetAuctionItem(AuctionItemCriteria criteria)
            {
                // Lot 1 on lane ID 7 gives ItemCode I-1, LotNo 1 and lane 7. LotNo is cast to int.
                return new AuctionItem { ItemCode = "I-" + criteria.LotNo, LotNo = (int)criteria.LotNo, AuctionEventLaneID = criteria.AuctionEventLaneID };
            }

            public List<AuctionItem> FindAuctionItem(AuctionItemCriteria criteria) => throw new NotSupportedException();
            public List<CatalogItem> FindAuctionItemCatalog(AuctionItemCriteria criteria) => throw new NotSupportedException();
            public AuctionItem GetAuctionItemByID(long auctionItemID) => throw new NotSupportedException();
            public int AddFavoriteItem(AuctionItem item) => throw new NotSupportedException();
            public bool CheckBeforeAddAuctionItem(AuctionItem item) => throw new NotSupportedException();
            public int DeleteFavoriteItem(long favouriteItemID) => throw new NotSupportedException();
            public List<HistoryItem> FindHistoryItem(AuctionItemCriteria criteria) => throw new NotSupportedException();
        }

        // The app's goods client with its channel answering from here instead of the server.
        private class GoodsClient : GoodsServiceClient
        {
            /// <summary>
            /// The second test uses the same constant in its seller profile, so that seller matches
            /// every item's goods.
            /// </summary>
            public const string SellerCode = "S01";

            protected override IGoodsService CreateChannel()
            {
                return new GoodsChannel();
            }

            private class GoodsChannel : IGoodsService
            {
                public Goods GetGoods(GoodsCriteria criteria)
                {
                    // Every item gets seller S01, whatever its code.
                    return new Goods { ItemCode = criteria.ItemCode, SellerCode = SellerCode };
                }

                public ObservableCollection<GoodsImage> FindGoodsImage(GoodsCriteria criteria)
                {
                    // One image per item, named after its code: I-2 gives images/ and I-2.png.
                    return new ObservableCollection<GoodsImage> { new GoodsImage { ItemCode = criteria.ItemCode, FilePath = "images/", FileName = criteria.ItemCode + ".png" } };
                }
            }
        }
    }
}
