/*
 * Lets a user pick an auction event, tick lanes and join each ticked lane's live-bidding channel.
 * Starting the page fills the event list on a background worker. Adding lanes then fetches the
 * event and lane records for each lane not yet joined, gets a bid number (registering for the
 * auction when needed), and hands a built LaneEventVM to the shared EventSummaryVM. A
 * "Connecting..." overlay is reference-counted through EventSummaryVM.CountJoiningChannelLoading.
 * start must run before AddLane, and MainViewModel must be set before the page appears.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using ALM;
using ALM.DTO;
using ALM.ViewModels;
using ALM.Views;
using ALRATO.Security;
using Acr.UserDialogs;
using CYNENOR.LiveBid.Bidder.Contract;
using CYNENOR.LiveBid.Bidder.Utils;
using CYNENOR.LiveBid.Bidder.ViewModels;
using CYNENOR.LiveBid.Core;
using CYNENOR.LiveBid.Criteria;
using CYNENOR.LiveBid.IrcClient;
using CYNENOR.LiveBid.Models;
using CYNENOR.LiveBid.Mobile.Constants;
using CYNENOR.LiveBid.Mobile.ViewModels;
using Microsoft.Practices.Unity;
using Newtonsoft.Json;
using PRINETOR.Xamarin;
using PRINETOR.Xamarin.Controls;
using PRINETOR.Xamarin.Helpers;
using Xamarin.Forms;
using XLabs.Forms.Mvvm;

namespace CYNENOR.LiveBid.Mobile
{
    public partial class LaneListingPage : PortraitBaseContentPage
    {
        /// <summary>
        /// Supplies the event and lane services and the view models built for each joined lane.
        /// </summary>
        private IUnityContainer container;
        private EventSummaryVM eventSummaryVM;
        private List<Event> eventList;
        /// <summary>
        /// Stops a second tap from pushing another registration page; it is cleared when that page
        /// disappears.
        /// </summary>
        private bool openningRegisterPage = false;

        /// <summary>
        /// Dereferenced in OnAppearing and SetViewItemAuctioning, so it must be assigned before the
        /// page is shown.
        /// </summary>
        public Bidder.ViewModels.MainViewModel MainViewModel { get; set; }

        public LaneListingPage(IUnityContainer container)
        {
            InitializeComponent();
            this.container = container;

            NavigationPage.SetHasNavigationBar(this, false);
            NavigationPage.SetHasBackButton(this, false);
        }

        /// <summary>
        /// Each call adds the join handlers again. The first picker entry is selected on the main
        /// thread because the worker runs off the UI thread.
        /// </summary>
        public void start(EventSummaryVM eventSummaryVM)
        {
            this.eventSummaryVM = eventSummaryVM;
            this.eventSummaryVM.OnJoiningChannel += OnJoiningChannel;
            this.eventSummaryVM.OnJoiningChannelFinish += OnJoiningChannelFinish;

            var bw = new FSBackgroundWorker(this);
            bw.DoWork += (s, e) =>
            {
                this.eventList = ((LaneListingVM)BindingContext).prepareLaneList();
                Device.BeginInvokeOnMainThread(() => this.LaneListing.SelectedIndex = 0);
            };
            bw.RunWorkerAsync();
        }

        public void deselectSite()
        {
            LaneListing.SelectedIndex = 0;
        }

        /// <summary>
        /// Posts a one-element list holding the event id. The response is not read, and
        /// ConfigureAwait(false) lets the rest run off the UI thread.
        /// </summary>
        private async Task RegisterAuctionEvent(int auctionEventId)
        {
            HttpClient client = HttpClientExtension.HttpClientInstance;

            List<int> model = new List<int>();
            model.Add(auctionEventId); //AuctionEvent id

            await client.SendAsyncWithToken(API.BaseUrl + "AuctionEvent/RegisterAuctionEventFromLiveBid/",
                    HttpMethod.Post, model, Settings.CurrentUserLanguage, "application/json").ConfigureAwait(false);
        }

        /// <summary>
        /// The flag is set before the push and cleared only by Pg_Disappearing, so taps made while
        /// the page is open are ignored.
        /// </summary>
        public async void Register(object sender, EventArgs args)
        {
            if (openningRegisterPage)
            {
                return;
            }

            UserDialogs.Instance.ShowLoading();
            openningRegisterPage = true;
            var registerPage = (Page)ViewFactory.CreatePage<RegisterAccessAuctionPageViewModel, RegisterAccessAuctionPage>((viewModel, page) =>
            {
                viewModel.Initial(null, true);
            });

            registerPage.Disappearing += Pg_Disappearing;

            await this.Navigation.PushAsync(registerPage);
            UserDialogs.Instance.HideLoading();
        }

        private void Pg_Disappearing(object sender, EventArgs e)
        {
            this.openningRegisterPage = false;
        }

        protected override void OnAppearing()
        {
            base.OnAppearing();

            // Clearing the delegate first drops the subscription from any earlier appearance, so
            // only one handler stays attached.
            MainViewModel.OnItemAuctioning = null;
            MainViewModel.OnItemAuctioning += OnItemAuctioning;
            SetViewItemAuctioning();
        }

        public void AddLane(object sender, EventArgs args)
        {
            try
            {
                // Rejects a missing or empty lane list. The check below then rejects a list where
                // no lane is ticked; both show the same toast.
                if (((LaneListingVM)BindingContext).LaneEvents == null || ((LaneListingVM)BindingContext).LaneEvents.Count() == 0)
                {
                    var MessageTextNo = TranslationUtils.getTranslation("LBErrorPleaseSelectLane");
                    DependencyService.Get<IToastNotificator>()
                            .Notify(ToastNotificationType.Error, "Error", MessageTextNo, TimeSpan.FromSeconds(5), this, true);
                    return;
                }

                IList<LaneVM> selectedLane = new List<LaneVM>();
                foreach(LaneVM lane in ((LaneListingVM)BindingContext).LaneEvents)
                {
                    if (lane.IsChecked == true)
                    {
                        selectedLane.Add(lane);
                    }
                }

                if (selectedLane.Count() == 0)
                {
                    var MessageTextNo = TranslationUtils.getTranslation("LBErrorPleaseSelectLane");
                    DependencyService.Get<IToastNotificator>()
                            .Notify(ToastNotificationType.Error, "Error", MessageTextNo, TimeSpan.FromSeconds(5), this, true);
                    return;
                }

                // Lanes join in descending lane number order, so ticked lanes 1, 3 and 2 join as
                // 3, 2, 1.
                selectedLane = selectedLane.OrderByDescending(t => t.LaneEvent.AuctionLaneNo).ToList();
                Device.BeginInvokeOnMainThread(async () =>
                {
                    // Raises the overlay count once for the whole batch; the matching finish call
                    // runs after the page is popped.
                    OnJoiningChannel(null, null);
                    foreach(LaneVM lane in selectedLane)
                    {
                        long auctionEventID = lane.LaneEvent.AuctionEventID;
                        string auctionEventLaneCode = lane.LaneEvent.AuctionEventLaneCode;

                        // For event 42 and lane code "A" the channel key is "42_A". It is checked
                        // against the lanes already joined so a lane is never added twice.
                        var channelName = auctionEventID.ToString() + "_" + auctionEventLaneCode;

                        if (lane.IsChecked == true && !eventSummaryVM.JoinedLaneEvents.ContainsKey(channelName))
                        {
                            // Lookups run on the thread pool, but Wait blocks this main-thread
                            // loop until each lane finishes, so lanes are handled one at a time. A
                            // fault is only logged by the continuation, and the loop moves on to
                            // the next lane.
                            Task.Run(async () =>
                            {
                                var criteria = new Criteria.LaneEventCriteria
                                {
                                    AuctionEventID = auctionEventID.ToString(),
                                    AuctionEventLaneCode = auctionEventLaneCode
                                };

                                IEventService eventService = container.Resolve<IEventService>();
                                Models.Event site = container.Resolve<IEventService>().GetEvent(criteria);
                                AssertHelper.AssertNotNull(site, "Selected Site does not found in database");
                                LaneEvent laneEvent = container.Resolve<ILaneEventService>().GetLaneEvent(criteria);
                                AssertHelper.AssertNotNull(laneEvent, "Selected Lane Event does not found in database");

                                var bidNo = eventService.GetBidNoByEventId(site.AuctionEventId, ALM.App.UserAccount.UserCode);

                                // No bid number yet: register for the auction, then read the
                                // number again.
                                if (string.IsNullOrWhiteSpace(bidNo))
                                {
                                    await RegisterAuctionEvent(int.Parse(selectedLane[0].LaneEvent.AuctionEventID.ToString()));
                                    bidNo = eventService.GetBidNoByEventId(site.AuctionEventId, ALM.App.UserAccount.UserCode);
                                }

                                // A bid number with no "I" in it also triggers registration and a
                                // fresh lookup.
                                if (!string.IsNullOrEmpty(bidNo) && bidNo.IndexOf("I") == -1)
                                {
                                    await RegisterAuctionEvent(int.Parse(selectedLane[0].LaneEvent.AuctionEventID.ToString()));
                                    bidNo = eventService.GetBidNoByEventId(site.AuctionEventId, ALM.App.UserAccount.UserCode);
                                }

                                updateLaneEventControls(channelName, site, laneEvent, bidNo);
                            }).ContinueWith(t => { if (t.IsFaulted) LogUtil.LogError(t.Exception.ToString(), ""); }).Wait();
                        }
                    }

                    //return this to main page
                    await this.Navigation.PopAsync();

                    // Runs only after every lane's work has finished and the page has been popped.
                    OnJoiningChannelFinish(null, null);
                });
            }
            catch (Exception ex)
            {
                LogUtil.LogError(ex.ToString(), "");
                // Only errors raised before the main-thread work is queued reach here. Failures
                // inside the queued lambda do not.
                throw ex;
            }
        }

        /// <summary>
        /// Builds the lane view model on the main thread from the event and lane records, with
        /// placeholder item and goods values and the bid number. It then registers the view model
        /// under the channel key.
        /// </summary>
        private void updateLaneEventControls(string channelName, Event site, LaneEvent laneEvent, string bidNo)
        {
            Device.BeginInvokeOnMainThread(async () =>
            {
                var laneEventVM = container.Resolve<LaneEventVM>();
                laneEventVM.Initialize(laneEvent);
                laneEventVM.Site = container.Resolve<EventVM>();
                laneEventVM.Site.Initialize(site);
                laneEventVM.Item = container.Resolve<AuctionItemVM>();
                laneEventVM.Item.DummyItem();
                laneEventVM.Item.Good = container.Resolve<GoodsVM>();
                laneEventVM.Item.Good.DummyGood();
                laneEventVM.BidNo = bidNo;
                try
                {
                    eventSummaryVM.addLaneEventVM(channelName, laneEventVM);
                }
                catch (Exception ex)
                {
                    // If adding the lane fails, the user is asked to confirm. Yes rethrows inside
                    // the async lambda; No logs the error and the page carries on.
                    var message = TranslationUtils.getTranslation("LBExitConfirmation");
                    var isYes = await DisplayAlert("Error", message, "Yes", "No");
                    if (isYes)
                    {
                        throw ex;
                    }

                    LogUtil.LogError(ex);
                }
            });
        }

        /// <summary>
        /// Loads the lanes for the picked event. Any exception is swallowed, so a failed load
        /// leaves the lane list as it was.
        /// </summary>
        public void selectedChanged(object sender, EventArgs e)
        {
            try
            {
                ((LaneListingVM)BindingContext).loadLaneEvent((string)LaneListing.SelectedValue, this);
                (sender as BindablePicker).Unfocus();
            }
            catch(Exception)
            {
            }
        }

        public void OnJoiningChannel(object sender, EventArgs e)
        {
            Device.BeginInvokeOnMainThread(() =>
            {
                // Counts joins in progress so overlapping joins share one overlay.
                eventSummaryVM.CountJoiningChannelLoading = eventSummaryVM.CountJoiningChannelLoading + 1;
                Acr.UserDialogs.UserDialogs.Instance.ShowLoading("Connecting...");
            });
        }

        public void OnJoiningChannelFinish(object sender, EventArgs e)
        {
            Device.BeginInvokeOnMainThread(() =>
            {
                // The overlay hides only when the last join ends. With two joins in flight the
                // count goes 2 to 1 on the first finish, then to 0 on the second, which hides the
                // overlay. A count already at 0 also hides it.
                if (eventSummaryVM.CountJoiningChannelLoading <= 1)
                {
                    eventSummaryVM.CountJoiningChannelLoading = 0;
                    Acr.UserDialogs.UserDialogs.Instance.HideLoading();

                    return;
                }
                else
                {
                    eventSummaryVM.CountJoiningChannelLoading = eventSummaryVM.CountJoiningChannelLoading - 1;
                }
            });
        }

        private void OnItemAuctioning(object sender, EventArgs e)
        {
            SetViewItemAuctioning();
        }

        /// <summary>
        /// Sellers see a scrolling bar naming the sites where their items are being auctioned. Site
        /// names from ItemAuctioning with a matching SellerCode, compared case-insensitively, are
        /// joined as "North ,South". The bar is hidden when that text is empty or the user is not a
        /// seller.
        /// </summary>
        private void SetViewItemAuctioning()
        {
            if (ClientAuthenticationHelper.SecurityProfile.IsSeller)
            {
                var messageContent = string.Join(" ,", MainViewModel.ItemAuctioning.Where(item => string.Equals(item.SellerCode, ALM.App.UserAccount.SellerCode, StringComparison.OrdinalIgnoreCase)).Select(s => s.SiteName));

                var htmlSource = new HtmlWebViewSource
                {
                    Html = string.Format("<html><head><meta name=\"viewport\" content=\"width=device-width,initial-scale=1 ,user-scalable=no\"></head><body><marquee style=\"font-size: 0.9rem;background-color: #ffffb3\">{0}</marquee></body></html>", messageContent)
                };

                notiWebView.Source = htmlSource;

                if (!string.IsNullOrEmpty(messageContent))
                {
                    notiBar.IsVisible = true;
                }
                else
                {
                    notiBar.IsVisible = false;
                }
            }
            else
            {
                notiBar.IsVisible = false;
            }
        }
    }
}
