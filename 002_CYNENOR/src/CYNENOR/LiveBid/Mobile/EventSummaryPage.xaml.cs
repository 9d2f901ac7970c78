/*
 * Runs the screen that lists the lanes a user has joined, opens lane detail and lane listing
 * pages, and reacts to IRC connection events from the shared main view model. Assigning
 * MainViewModel subscribes the page's handlers for connection progress, success, lost-connection
 * prompts and the already-in-IRC question, and OnAppearing re-attaches the auctioning handler.
 * ReConnectionCount carries the connection state: a lost connection gets one automatic reconnect,
 * and a second loss before any success logs the user out. Lane changes go through the
 * EventSummaryVM in BindingContext, and the lane listing page is cached and reused across taps.
 */
using System;
using Xamarin.Forms;
using Xamarin.Forms.Xaml;
using Microsoft.Practices.Unity;
using System.Linq;
using PRINETOR.Xamarin.Controls;
using CYNENOR.LiveBid.Mobile.Adapter.Control;
using CYNENOR.LiveBid.Bidder.ViewModels;
using CYNENOR.LiveBid.Mobile.ViewModels;
using System.Threading.Tasks;
using ALM;
using ALM.Views;
using CYNENOR.LiveBid.IrcClient;
using System.ServiceModel;
using CYNENOR.LiveBid.Core;
using ALRATO.Security;
using Acr.UserDialogs;

namespace CYNENOR.LiveBid.Mobile
{
    public partial class EventSummaryPage : PortraitBaseContentPage
    {
        IUnityContainer container;
        MainViewModel mainViewModel;
        /// <summary>
        /// Each non-null assignment subscribes this page's handlers to the new model, so connection
        /// prompts, progress and success reach the page; assigning null subscribes nothing.
        /// </summary>
        public MainViewModel MainViewModel
        {
            get => mainViewModel;
            set
            {
                mainViewModel = value;
                if (value != null)
                {
                    mainViewModel.displayprompt += displayPrompt;
                    mainViewModel.OnIrcConnecting += OnIrcConnecting;
                    mainViewModel.OnIrcConnectSuccess += IrcConnectSuccess;
                    mainViewModel.OnUserAlreadyInIRC += async (sender, args) => { await OnUserAlreadyInIRC(sender, args); };
                }
        
            }
        }

        /// <summary>
        /// The loading dialog is shown through the main thread, whatever thread raises the event.
        /// </summary>
        public void OnIrcConnecting(object sender, EventArgs e)
        {
            Device.BeginInvokeOnMainThread(() =>
            {
                UserDialogs.Instance.ShowLoading("Connecting...");
            });
        }


        /// <summary>
        /// Hands the work to go on the main thread; the catch covers only queuing that call, not go
        /// itself.
        /// </summary>
        public async void displayPrompt(object sender, EventArgs e)
        {
            try
            {
                Device.BeginInvokeOnMainThread(() => go());
            }
            catch (Exception ex)
            {
                LogUtil.LogError(ex);
            }
        }

        /// <summary>
        /// Chooses between one automatic reconnect and a forced logout by ReConnectionCount, which
        /// IrcConnectSuccess resets to 0. Example: count 0 on the first loss takes the retry branch
        /// and becomes 1; a second loss before any success finds 1 and logs out.
        /// </summary>
        private async void go()
        {
            if (MainViewModel.ReConnectionCount <= 0)
            {
                await DisplayAlert("การเชื่อมต่อขัดข้อง", "ระบบจะทำการเชื่อมต่ออีกครั้ง", "OK");

                // The count goes up before reconnecting, so a loss during this attempt takes the
                // logout branch.
                MainViewModel.ReConnectionCount++;
                Device.BeginInvokeOnMainThread(() =>
                {
                    UserDialogs.Instance.ShowLoading("Connecting...");
                });

                // Everything from the first LaneDetailPage up to the top of the stack is popped.
                // Example: stack [summary, detail, other] gives index 1 and count 3, so two pops
                // leave only the summary page.
                var prevLaneDetailPage = Navigation.NavigationStack.ToList().Where(_ => _ is LaneDetailPage).FirstOrDefault();
                if (prevLaneDetailPage != null)
                {
                    int index = Navigation.NavigationStack.ToList().IndexOf(prevLaneDetailPage);
                    if (index != -1)
                    {
                        var count = Navigation.NavigationStack.Count();
                        for (int i = index; i <= count - 1; i++)
                        {
                            await Navigation.PopAsync();
                        }
                    }
                }
                (BindingContext as EventSummaryVM).clearLaneEvent();
                await mainViewModel.reconnectIrc();
                
            }
            else
            {
                UserDialogs.Instance.HideLoading();


                // The cached lane listing page is dropped because the whole stack is cleared and a
                // new main page is shown with logout set.
                this.laneListingPage = null;
                App.ClearStack();
                
                Application.Current.MainPage = new MainPage(logout: true, auto_detail: false, auto_login: false);

                return;
            }
        }

        /// <summary>
        /// Resetting the count here re-arms the single automatic reconnect in go for the next lost
        /// connection.
        /// </summary>
        public void IrcConnectSuccess(object sender, EventArgs e)
        {
            Device.BeginInvokeOnMainThread(() =>
            {
                MainViewModel.ReConnectionCount = 0;
                UserDialogs.Instance.HideLoading();
            });
        }

        protected override void OnAppearing()
        {
            base.OnAppearing();
            // Setting the event to null drops earlier handlers, so repeated appearances leave
            // exactly one subscription; the bar is then refreshed for items already auctioning.
            MainViewModel.OnItemAuctioning = null;
            MainViewModel.OnItemAuctioning += OnItemAuctioning;
            
            SetViewItemAuctioning();
            
        }

        public EventSummaryPage(IUnityContainer container)
        {

            InitializeComponent();
            this.container = container;

        }

        /// <summary>
        /// The tapped button's BindingContext is the LaneEventVM, which becomes the detail page's
        /// context, with SiteLane as its title. Any failure, including a sender without a
        /// LaneEventVM, is logged as a warning.
        /// </summary>
        public async void openLaneBtnCliked(object sender, EventArgs args)
        {
            try
            {
                var laneEventVM = ((sender as Button).BindingContext as LaneEventVM);

                var laneDetailPage = container.Resolve<LaneDetailPage>();
                laneDetailPage.BindingContext = laneEventVM;
                laneDetailPage.Title = laneEventVM.SiteLane;
                laneDetailPage.MainViewModel = MainViewModel;

             

                laneDetailPage.init();

                try
                {
                    // Removing the page first lets an instance that is already on the stack be
                    // pushed again; an exception from the removal is only logged, and the push
                    // still runs.
                    this.Navigation.RemovePage(laneDetailPage);
                }
                catch (Exception ex)
                {
                    LogUtil.LogWarning(ex.ToString());
                }

                await this.Navigation.PushAsync(laneDetailPage);

                laneEventVM.OnPropertyChanged("AnnouncementMsg");
            }
            catch (Exception ex)
            {
                LogUtil.LogWarning(ex.ToString());
            }
        }



        /// <summary>
        /// Set while the lane listing page is opening or shown and reset when it disappears, so
        /// repeated taps push it only once.
        /// </summary>
        private bool openAddlane;

        /// <summary>
        /// Kept across taps so one listing page and its view model are reused; go clears it on
        /// logout.
        /// </summary>
        private LaneListingPage laneListingPage;

        public void AddLaneBtnClicked(object sender, EventArgs args)
        {
            if(openAddlane == true)
            {
                return;
            }
            openAddlane = true;
            try
            {
                // On the first open the page gets the shared MainViewModel, a resolved
                // LaneListingVM, this page's EventSummaryVM through start, and the Disappearing
                // handler that clears openAddlane; later opens only deselect the previous site.
                if (laneListingPage == null)
                {
                    laneListingPage = container.Resolve<LaneListingPage>();

                    if (laneListingPage.BindingContext == null)
                    {
                        var laneListingVM = container.Resolve<LaneListingVM>();

                        laneListingPage.MainViewModel = MainViewModel;
                        laneListingPage.BindingContext = laneListingVM;

                        laneListingPage.start((BindingContext as EventSummaryVM));

                        laneListingPage.Disappearing += LaneListingPage_Disappearing;
                    }
                }
                else
                {
                    laneListingPage.deselectSite();
                }


                Navigation.PushAsync(laneListingPage);
            }
            catch(Exception e)
            {
                LogUtil.LogError(e.ToString(),"");
            }
           
        }

        private void LaneListingPage_Disappearing(object sender, EventArgs e)
        {
            openAddlane = false;
        }

        /// <summary>
        /// The removal runs on the main thread because it changes the collection the page binds.
        /// </summary>
        public void closeBtnClicked(object sender, EventArgs args)
        {
            try
            {
                Device.BeginInvokeOnMainThread(() =>
                {
                    var laneEventVM = ((sender as Button).BindingContext as LaneEventVM);

                    var currentVM = (BindingContext as EventSummaryVM);

                    currentVM.removeLaneEventVM(laneEventVM);
                });
                
            }
            catch (Exception ex)
            {
                LogUtil.LogError(ex.ToString(), "");
            }
        }

        /// <summary>
        /// Asks on the Detail page of the MasterDetailPage main page whether to take over the
        /// session from another device, and stores the answer in the BooleanEventArgs Result, where
        /// the raiser can read it. Failures, including a main page of another type, are logged and
        /// leave Result unset.
        /// </summary>
        public async Task OnUserAlreadyInIRC(object sender, EventArgs e)
        {
            try
            {
                bool value = await (Xamarin.Forms.Application.Current.MainPage as MasterDetailPage).Detail.DisplayAlert("แจ้งเตือน", "ท่านกำลังใช้งานผ่านเครื่องอื่นอยู่\nต้องการใช้งานผ่านเครื่องนี้ใช่หรือไม่?", "OK", "Cancel");

                (e as CYNENOR.LiveBid.Bidder_Shared_.Utils.BooleanEventArgs).Result = value;
            }
            catch(Exception err)
            {
                LogUtil.LogError(err);
            }
        }

        #region auction

        private void OnItemAuctioning(object sender, EventArgs e)
        {
            
            SetViewItemAuctioning();
        }

        /// <summary>
        /// For sellers, the bar shows the site names of auctioning items whose SellerCode matches
        /// the user's, compared case-insensitively, in a scrolling web view; for example, matching
        /// items at sites A and B give "A ,B". The names are HTML-encoded before they go into the
        /// markup. The bar is visible only when that text is non-empty, and never for non-sellers.
        /// </summary>
        private void SetViewItemAuctioning()
        {
            if (ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.IsSeller)
            {
                string sitenames = string.Join(" ,",
                        MainViewModel.ItemAuctioning
                        .Where(item=>string.Equals(item.SellerCode, App.UserAccount.SellerCode, StringComparison.OrdinalIgnoreCase))
                        .Select(s => s.SiteName));

                var htmlSource = new HtmlWebViewSource();

                htmlSource.Html = $@"<html><head><meta name=""viewport"" content=""width=device-width,initial-scale=1 ,user-scalable=no""></head><body><marquee style=""font-size: 0.9rem;background-color: #ffffb3"">{System.Net.WebUtility.HtmlEncode(sitenames)}</marquee></body></html>";
                this.notiWebView.Source = htmlSource;

                if (!String.IsNullOrEmpty(sitenames))
                {
                    this.notiBar.IsVisible = true;
                }
                else
                {
                    this.notiBar.IsVisible = false;
                }
            }
            else
            {
                this.notiBar.IsVisible = false;
            }
        }

        #endregion
    }
}
