/*
 * Drives the one running app through jobs that depend on each other. The ByName orderer runs them
 * in ordinal name order, and the two-digit numbers make that order numeric, so Job10 follows
 * Job09. Job01 stores the summary page that later jobs read, and Job05 joins lane B again after
 * Job04 leaves it. JoinLane and OpenLane let a job start from whatever screen the previous job
 * left. Checks inside the app go through RunningApp's OnUi, Wait and Find on the main looper.
 * Checks from outside open separate Irc connections to the chat server.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Threading;
using ALM.DTO;
using ALRATO.Security;
using CYNENOR.LiveBid.Bidder.Contract;
using CYNENOR.LiveBid.Bidder.Contract.Criteria;
using CYNENOR.LiveBid.Bidder.ViewModels;
using CYNENOR.LiveBid.IrcClient;
using CYNENOR.LiveBid.Mobile;
using CYNENOR.LiveBid.Mobile.Adapter.Control;
using CYNENOR.LiveBid.Mobile.Service;
using CYNENOR.LiveBid.Mobile.ViewModels;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Xamarin.Forms;
using Xamarin.Forms.Platform.Android;
using Xunit;
using static LiveBid.Jobs.Tests.RunningApp;

namespace LiveBid.Jobs.Tests
{
    /// <summary>
    /// Each LiveBid job from the program's start, as a user taps it on the host: the buyer signs in,
    /// enters LiveBid, lists, registers, joins lane B, follows its lot, quotes, activates and bids,
    /// watches the video, is reconnected and logs out; then the seller approves a price.
    /// </summary>
    public class LiveBidJobsTests : IClassFixture<RunningApp>
    {
        /// <summary>
        /// LaneB is the key in JoinedLaneEvents, and with "#" in front it is the channel asked of
        /// the server. SignIn types each user name as its own password too.
        /// </summary>
        const string Buyer = "buyer01", Seller = "seller01", LaneB = "101_B";

        /// <summary>
        /// Static, because xUnit creates a new class instance for each test and an instance field
        /// would be lost between jobs. Job01 and Job10 set it.
        /// </summary>
        static EventSummaryPage Summary;
        /// <summary>
        /// Read on the main thread, and read again on each access, so a replaced binding context is
        /// seen.
        /// </summary>
        static EventSummaryVM SummaryVM => OnUi(() => (EventSummaryVM)Summary.BindingContext);

        /// <summary>
        /// Joins only when the lane is not already joined, so several jobs can call it in turn. The
        /// checkbox name is matched by StyleId, or else as the 1-based place of the visible
        /// CheckBox.
        /// </summary>
        static LaneEventVM JoinLane(string lane, string checkbox)
        {
            if (!OnUi(() => SummaryVM.JoinedLaneEvents.ContainsKey(lane)))
            {
                Shown<EventSummaryPage>();
                Tap("AddLaneBtn");
                Shown<LaneListingPage>();
                // Job02 shows item 1 to be the first event, so a count over one means the event
                // list has loaded.
                Wait(() => Find<Picker>("LaneListing").Items.Count > 1);
                OnUi(() => Find<Picker>("LaneListing").SelectedIndex = 1);
                // The lanes of the chosen event show as labels, and waiting for the second one
                // makes sure the checkboxes exist before one is ticked.
                Wait(() => Labels().Contains("Lane 2"));
                OnUi(() => Find<CheckBox>(checkbox).IsChecked = true);
                Tap("AddLaneBtn");
                // The join completes over the chat connection, so it gets 30 seconds instead of
                // Wait's default of 20.
                Wait(() => SummaryVM.JoinedLaneEvents.ContainsKey(lane), 30);
            }
            return OnUi(() => SummaryVM.JoinedLaneEvents[lane]);
        }

        static LaneDetailPage OpenLane(LaneEventVM lane)
        {
            // When this lane's page is already on screen it is returned as is, with no navigation
            // back to the summary.
            if (OnUi(() => Visible() is LaneDetailPage p && p.BindingContext == lane)) return OnUi(() => (LaneDetailPage)Visible());
            Shown<EventSummaryPage>();
            // The summary lists each lane as a Button whose Text is its SiteLane. Find matches
            // buttons by text when no StyleId matches.
            Tap(OnUi(() => lane.SiteLane));
            var page = Shown<LaneDetailPage>();
            // Waits for the lot number, item and first image, so later checks on price, lot and
            // gallery see loaded data.
            Wait(() => lane.CurrentLotNo > 0 && lane.Item.Good.ItemCode != null && lane.FirstImage != null, 30);
            return page;
        }

        /// <summary>
        /// The Detail text of each bidding-history entry, in list order, copied on the main thread.
        /// Jobs poll this to see server announcements.
        /// </summary>
        static string[] Messages(LaneEventVM lane) => OnUi(() => lane.BiddingHistoriesDetailsView.ItemsSource.Select(m => m.Detail).ToArray());

        [Fact]
        public void Job01_SignsInAndEntersLiveBidThroughTheTokenHandshake()
        {
            SignIn(Buyer);
            // LiveBid refuses the first login (the token is not the app user's); entering again logs in.
            bool refused = false;
            // The flag is set from the app's log, and |= keeps it true once the refusal text has
            // been seen.
            Android.App.ActivityThread.Log += line => refused |= line.Contains("Please Login Before Enter LiveBid");
            OnUi(() => ALM.App.UserAccount.UserCode = Seller);
            Menu("LiveBid");
            Wait(() => refused);
            OnUi(() => ALM.App.UserAccount.UserCode = Buyer);
            // EnterLiveBid returns only after the buyer's nickname is seen in the temp channel
            // from outside the app.
            Summary = EnterLiveBid(Buyer);

            // The handshake has loaded the buyer's security profile, with the buyer flag set.
            Assert.Equal(Buyer, ClientAuthenticationHelper.SecurityProfile.UserCode);
            Assert.True(ClientAuthenticationHelper.SecurityProfile.IsBuyer);
        }

        [Fact]
        public void Job02_ListsTodaysEventsAndTheLanesOfTheChosenOne()
        {
            // Starts on the summary page Job01 left on screen.
            Tap("AddLaneBtn");
            Shown<LaneListingPage>();
            Wait(() => Find<Picker>("LaneListing").Items.Count > 1);
            // Item 1 is the event the later jobs join.
            Assert.Equal("Bangkok Auction Site", OnUi(() => Find<Picker>("LaneListing").Items[1]));

            OnUi(() => Find<Picker>("LaneListing").SelectedIndex = 1);
            Wait(() => Labels().Contains("Lane 2"));
            Assert.Contains("Lane 1", Labels());
        }

        [Fact]
        public void Job03_RegistersForAuctionAccess()
        {
            Tap("RegisterBtn");
            Shown<ALM.Views.RegisterAccessAuctionPage>();
            // "1" matches the first visible Picker when no picker has that StyleId.
            Wait(() => Find<Picker>("1").Items.Count > 0);
            OnUi(() => Find<Picker>("1").SelectedIndex = 0);
            Tap("Register");
            Wait(() => Labels().Contains("Registered: Bangkok Auction Site"));

            // Goes back to the listing so Job04 can tick a lane there.
            Back();
            Shown<LaneListingPage>();
        }

        [Fact]
        public void Job04_JoinsALaneWithALiveBidNumberAndLeavesIt()
        {
            OnUi(() => Find<CheckBox>("2").IsChecked = true);
            Tap("AddLaneBtn");
            Wait(() => Visible() is EventSummaryPage && SummaryVM.JoinedLaneEvents.ContainsKey(LaneB), 30);
            LaneEventVM lane = OnUi(() => SummaryVM.JoinedLaneEvents[LaneB]);
            // Joining assigns a LiveBid number that starts with "I".
            Assert.StartsWith("I", lane.BidNo);
            // Server nicknames begin with the user code and "||", so this prefix finds the buyer's
            // connection in the lane's channel.
            Assert.Contains(Irc.Names("#" + LaneB), n => n.StartsWith(Buyer + "||"));

            Tap("X");
            Wait(() => SummaryVM.LaneEventVMs.Count == 0);
            // Poll runs off the main thread because Irc.Names opens a TCP connection and blocks
            // while it waits for the server's reply.
            Poll(() => !Irc.Names("#" + LaneB).Any(n => n.StartsWith(Buyer + "||")), 15);
        }

        [Fact]
        public void Job05_FollowsTheCurrentLotWithItsDetailAndGallery()
        {
            // Joined again after Job04 left it, into the list the page shows: its view is added on the main thread.
            var addedOnMain = new List<bool>();
            // Records, for each element added under the summary page, whether it was added on the
            // Android main looper's thread.
            OnUi(() => Summary.DescendantAdded += (s, e) => addedOnMain.Add(Android.OS.Looper.MainLooper.Thread == Thread.CurrentThread));
            LaneEventVM lane = JoinLane(LaneB, "2");
            Wait(() => addedOnMain.Count > 0);
            Assert.DoesNotContain(false, OnUi(() => addedOnMain.ToArray()));
            OpenLane(lane);
            // The "0,0" format adds group separators, so 125000 shows as "125,000" under a comma
            // culture.
            Assert.Contains($"Price {lane.CurrentPrice:0,0}", Labels());
            Assert.Contains($"Lot {lane.CurrentLotNo}/2", Labels());
            // Kept before navigating, so the detail page can be matched against the item code.
            string itemCode = OnUi(() => lane.Item.Good.ItemCode);

            Tap("Detail");
            Shown<ALM.Views.ProductDetailPage>();
            Wait(() => Labels().Contains(itemCode));
            Back();

            Tap("Gallery");
            Shown<ALM.Views.ProductDetailImagePage>();
            Assert.Contains(OnUi(() => lane.Item.Good.LicensePlateNo), Labels());
            Back();
            Shown<LaneDetailPage>();
        }
    
        [Fact]
        public void Job06_QuotesAPriceAsABuyer()
        {
            LaneEventVM lane = JoinLane(LaneB, "2");
            OpenLane(lane);
            // The quote button can take up to 60 seconds to enable, until the lane allows a quote.
            Wait(() => Find<BidButton>("BtnValue").IsEnabled, 60);
            // The quote is 50,000 over the current price, for example 125000 becomes 175000. It is
            // typed with format "0" and looked for in the history with "N0", as "175,000".
            double quote = OnUi(() => lane.CurrentPrice) + 50000;

            // A price that is not a number sends nothing and closes the popup.
            Tap("BtnValue");
            Shown<AcceptPopup>();
            Type("InputValue", "-");
            Tap("AcceptBtn");
            Shown<LaneDetailPage>();

            Tap("BtnValue");
            Shown<AcceptPopup>();
            // A visible QuoteHeader shows the popup is in buyer quote mode. Job10 sees
            // ApproveHeader instead.
            Assert.True(OnUi(() => Find<Label>("QuoteHeader").IsVisible));
            Type("InputValue", quote.ToString("0"));
            Tap("AcceptBtn");

            Shown<LaneDetailPage>();
            Wait(() => Messages(lane).Any(m => m.Contains(quote.ToString("N0"))), 15);
        }

        [Fact]
        public void Job07_ActivatesThenBidsAndABidTooLateOrAgainstItselfIsRefused()
        {
            LaneEventVM lane = JoinLane(LaneB, "2");
            OpenLane(lane);
            Wait(() => Find<BidButton>("Activate").IsEnabled, 60);
            Tap("Activate");
            Wait(() => Find<BidButton>("BidBtn").IsEnabled, 10);
            // Price and step are read before bidding, so the rise can be checked afterwards.
            double price = OnUi(() => lane.CurrentPrice), rate = OnUi(() => lane.BidRate);

            // A double tap: the second bid offers the same price and comes too late.
            OnUi(() => { ((IButtonController)Find<BidButton>("BidBtn")).SendClicked(); ((IButtonController)Find<BidButton>("BidBtn")).SendClicked(); });

            // Only one bid is taken, so the price rises by exactly one step with the buyer
            // leading. For example, 100000 at rate 5000 becomes 105000.
            Wait(() => lane.WinnerCode == Buyer && lane.CurrentPrice == price + rate, 15);
            Wait(() => Messages(lane).Any(m => m.Contains("too late")), 15);
            // The leader may not quote; the page, back from Detail and Gallery, still works this out.
            Wait(() => !Find<BidButton>("BtnValue").IsEnabled, 15);
            // The leading bidder cannot bid against itself.
            Assert.False(OnUi(() => Find<BidButton>("BidBtn").IsEnabled));
        }

        [Fact]
        public void Job08_PlaysTheLaneVideo()
        {
            // Job07 left the lane page open.
            Shown<LaneDetailPage>();
            var player = Find<VlcPlayerView>("videoPlayer");
            // The video view's renderer holds an Android WebView, found by resource id, so its URL
            // and the scripts run in it can be read.
            var web = OnUi(() => ((Android.Views.View)((IVisualElementRenderer)Platform.GetRenderer(player)).View).FindViewById<Android.Webkit.WebView>(PELROBEX.Droid.Resource.Id.webview));
            Assert.Equal("http://127.0.0.1:5080/LiveBid/player.html", OnUi(() => web.Url));

            Tap("play");
            Wait(() => Find<Button>("play").Text == "Stop");
            // The play tap ran the start script with the B_LOW argument.
            Assert.Contains("start(\"B_LOW\");", OnUi(() => web.EvaluatedScripts.ToList()));
        }

        /// <summary>The server drops the user's IRC connection; the app's alert is answered and it connects again.</summary>
        static void DropAndReconnect(string user)
        {
            // The nickname is kept so the reconnect can be recognised by a different nickname for
            // the same user.
            string nick = Irc.Names("#ChannelTemp").First(n => n.StartsWith(user + "||"));
            using (var oper = new Irc())
            {
                // The server accepts KILL only from an operator, so the probe first sends OPER and
                // waits for reply 381 confirming the rights.
                oper.Send("OPER conductor conductor");
                oper.Until(l => l.Contains(" 381 "));
                oper.Send("KILL " + nick + " :dropped");
            }

            // The connection alert must appear within 60 seconds, and it is accepted.
            Assert.True(Answer("การเชื่อมต่อขัดข้อง", true, 60));
            // AnswerInUse always returns true, so on each poll it only answers the in-use prompt
            // if shown. The condition is met when a new nickname for the user appears.
            Poll(() => AnswerInUse() && Irc.Names("#ChannelTemp").Any(n => n.StartsWith(user + "||") && n != nick), 40);
        }

        [Fact]
        public void Job09_ReconnectsOnceAfterTheConnectionDropsThenLogsOut()
        {
            DropAndReconnect(Buyer);
            Shown<EventSummaryPage>();

            Menu("LogOut");
            Shown<ALM.Views.MyAccountPage>();
            // Logging out clears the app's user code.
            Assert.Null(ALM.App.UserAccount.UserCode);
            // After logout the user's connection leaves the temp channel.
            Poll(() => !Irc.Names("#ChannelTemp").Any(n => n.StartsWith(Buyer + "||")), 15);
        }

        [Fact]
        public void Job10_TheSellerSeesItsItemsAuctioningAndApprovesAPriceWithText()
        {
            SignIn(Seller);
            var summary = Summary = EnterLiveBid(Seller);
            // The notification bar appears once the seller has items auctioning, which can take up
            // to 90 seconds.
            Wait(() => summary.FindByName<StackLayout>("notiBar").IsVisible, 90);
            // The site of the first auctioning item owned by the signed-in seller must be named in
            // the notification HTML.
            string site = OnUi(() => summary.MainViewModel.ItemAuctioning.First(i => i.SellerCode == ALM.App.UserAccount.SellerCode).SiteName);
            Assert.Contains(site, OnUi(() => ((HtmlWebViewSource)summary.FindByName<WebView>("notiWebView").Source).Html));

            // "Lane A" in the site name maps to channel 101_A and checkbox 1. Anything else maps
            // to 101_B and checkbox 2.
            string laneCode = site.Contains("Lane A") ? "A" : "B";
            LaneEventVM lane = JoinLane("101_" + laneCode, laneCode == "A" ? "1" : "2");
            Assert.StartsWith("I", lane.BidNo);
            OpenLane(lane);
            // The seller may approve only its own lot: it waits for one.
            Wait(() => Find<BidButton>("BtnValue").IsEnabled, 120);
            Tap("BtnValue");
            Shown<AcceptPopup>();
            // ApproveHeader shows the popup is in seller approval mode.
            Assert.True(OnUi(() => Find<Label>("ApproveHeader").IsVisible));
            Type("InputValue", "500000");
            OnUi(() => Find<Editor>("InputText").Text = "Ready to sell");
            Tap("AcceptBtn");

            // The conductor takes the price (its "Admin ลงราคา") and announces the text.
            Wait(() => Messages(lane).Contains("Admin ลงราคา") && Messages(lane).Contains("Ready to sell"), 15);
            // The approved price has been stored on the lane.
            Assert.Equal(500000, OnUi(() => lane.ApprovePrice));
        }

        [Fact]
        public async System.Threading.Tasks.Task Job11_AWrongLiveBidTokenIsRefused()
        {
            var mainViewModel = OnUi(() => Summary.MainViewModel);
            // A fresh token for the signed-in seller.
            string token = await ALM.App.GenerateToken();

            // The token with one extra character is refused: login returns null and no token is
            // kept. The unchanged token then logs in.
            Assert.Null(mainViewModel.login(Seller, token + "0", "001"));
            Assert.Null(ClientAuthenticationHelper.Token);
            Assert.Equal(Seller, mainViewModel.login(Seller, token, "001").UserCode);
        }

        [Fact]
        public void Job12_ALaneJoinThatTheServerNeverConfirmsTimesOutAndAddsNoLane()
        {
            // ngircd refuses a channel name over its 50 characters, so no JOIN comes back.
            string channel = "101_" + new string('Z', 50);
            var summary = SummaryVM;
            // The lane count before the join attempt, to compare after it.
            int lanes = OnUi(() => summary.JoinedLaneEvents.Count);
            using (var finished = new ManualResetEventSlim())
            {
                summary.OnJoiningChannelFinish += (s, e) => finished.Set();
                // Called off the main thread with an existing lane, so the join runs against a
                // channel the server will not confirm.
                summary.addLaneEventVM(channel, OnUi(() => summary.JoinedLaneEvents.Values.First()));
                // The finish event still fires once the join gives up, within 30 seconds.
                Assert.True(finished.Wait(TimeSpan.FromSeconds(30)));
            }
            Assert.Equal(lanes, OnUi(() => summary.JoinedLaneEvents.Count));
        }

        [Fact]
        public async System.Threading.Tasks.Task Job13_TwoUsersOnOneServerKeepTheirOwnProfileThroughAReconnect()
        {
            // A second device signs the buyer in on the same server after this app's seller.
            string buyerToken;
            using (var http = new HttpClient())
            {
                // A password grant for the buyer gives a bearer token, which is then used to ask
                // the API for the buyer's LiveBid token.
                var form = new FormUrlEncodedContent(new Dictionary<string, string> { ["grant_type"] = "password", ["username"] = Buyer, ["password"] = Buyer });
                string bearer = (string)JObject.Parse(await (await http.PostAsync(API.BaseUrlToken, form)).Content.ReadAsStringAsync())["access_token"];
                http.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", bearer);
                buyerToken = JsonConvert.DeserializeObject<string>(await http.GetStringAsync(API.BaseUrl + API.GetLiveBidToken));
            }
            // A separate channel to the same authentication service address, so its calls carry
            // their own context apart from the app's client.
            var otherDevice = new ChannelFactory<IAuthenticationService>(new BasicHttpBinding(), new AuthenticationServiceClient().Endpoint.Address).CreateChannel();
            Assert.Equal(buyerToken, otherDevice.CheckUserToken(new UserTokenCriteria { UserCode = Buyer, UserToken = buyerToken, CompanyCode = "001" }));
            // Without a token header this channel gets no profile.
            Assert.Null(otherDevice.GetSecurityProfile());
            using (new OperationContextScope((IContextChannel)otherDevice))
            {
                // The token is sent as a message header named "token" in namespace "ns".
                OperationContext.Current.OutgoingMessageHeaders.Add(new MessageHeader<string>(buyerToken).GetUntypedHeader("token", "ns"));
                Assert.Equal(Buyer, otherDevice.GetSecurityProfile().UserCode);
            }
            // The app's own client still gets the seller's profile, so the buyer's sign-in did not
            // replace it.
            Assert.Equal(Seller, new AuthenticationServiceClient().GetSecurityProfile().UserCode);

            // The seller's connection drops: generateToken renews the seller's token, not the buyer's.
            DropAndReconnect(Seller);
            // After the reconnect the app's profile is still the seller's, and the renewed token
            // is accepted for the seller.
            Assert.Equal(Seller, ClientAuthenticationHelper.SecurityProfile.UserCode);
            string renewed = ClientAuthenticationHelper.SecurityProfile.UserToken;
            Assert.Equal(renewed, otherDevice.CheckUserToken(new UserTokenCriteria { UserCode = Seller, UserToken = renewed, CompanyCode = "001" }));
        }
    }
}
