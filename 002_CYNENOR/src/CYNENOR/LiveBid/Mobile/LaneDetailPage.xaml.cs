/*
 * Code-behind for a page that shows one auction lane, with a LaneEventVM as its BindingContext and
 * a MainViewModel that must be set before the page appears. OnAppearing attaches handlers, builds
 * the bidding-history message view and shows or hides the seller notice bar. OnDisappearing undoes
 * those steps and stops the video. Announcement messages go into a history list capped at 20
 * entries, and any property change on the view model recalculates quoting. The item detail and
 * gallery pages are pushed behind flags that block double-opening and keep the video running while
 * they are shown. An accept popup can also be opened over the page.
 */
using static ALM.App;
using ALM.ViewModels;
using ALM.Views;

using CYNENOR.LiveBid.Bidder.Contract.Models;
using CYNENOR.LiveBid.Bidder.Utils;
using CYNENOR.LiveBid.Bidder.ViewModels;
using CYNENOR.LiveBid.Core.Models;
using CYNENOR.LiveBid.IrcClient;
using CYNENOR.LiveBid.Mobile.UserControls;

using Microsoft.Practices.Unity;

using Rg.Plugins.Popup.Extensions;
using Rg.Plugins.Popup.Services;

using System;
using System.ComponentModel;
using System.Linq;

using Xamarin.Forms;
using Xamarin.Forms.Xaml;

namespace CYNENOR.LiveBid.Mobile
{
    public partial class LaneDetailPage : PRINETOR.Xamarin.Controls.PortraitBaseContentPage
    {
        /// <summary>
        /// OnAppearing dereferences this without a check, so it must be assigned before the page
        /// first appears.
        /// </summary>
        public MainViewModel MainViewModel { get; set; }
        private IUnityContainer container;

        /// <summary>
        /// Set before the detail page is pushed and cleared when that page disappears; this blocks
        /// a second open and keeps OnDisappearing from stopping the video.
        /// </summary>
        private bool openningItemDetail = false;
        /// <summary>
        /// Set to true when the video was playing as the detail or gallery page opened.
        /// </summary>
        private bool isNeedToReplay = false;
        private bool openningItemGallery = false;
        /// <summary>
        /// Static, so it is shared by every LaneDetailPage instance; OnOpenPopup replaces it on
        /// each call.
        /// </summary>
        public static AcceptPopup popup;
        public LaneDetailPage(IUnityContainer container)
        {
            NavigationPage.SetHasNavigationBar(this, false);
            NavigationPage.SetHasBackButton(this, false);
            InitializeComponent();
            this.container = container;
        }
        private void CheckSeller()
        {
            if (ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.IsSeller)
            {
                IsSellerShow();
            }
            else
            {
                IsBuyerShow();
            }
        }
        private void IsBuyerShow()
        {
            BuyerLable.IsVisible = true;
            SellerLable.IsVisible = false;
        }
        private void IsSellerShow()
        {
            SellerLable.IsVisible = true;
            BuyerLable.IsVisible = false;
        }
        private void BtnEnable()
        {
            BtnValue.IsEnabled = true;
        }
        private void BtnDisable()
        {
            BtnValue.IsEnabled = false;
        }

        protected override void OnAppearing()
        {
            base.OnAppearing();
            // Setting the event to null drops every earlier subscriber first, so after repeated
            // appearances only one handler is attached and each event triggers a single refresh.
            MainViewModel.OnItemAuctioning = null;
            MainViewModel.OnItemAuctioning += new EventHandler(OnItemAuctioning);
            // Runs once right away so the notice bar reflects the current list before any change
            // event arrives.
            SetViewItemAuctioning();
            CheckSeller();
            initRegister();
        }
        protected override void OnDisappearing()
        {
            base.OnDisappearing();

            // Both flags are set before PushAsync, so a disappearance caused by opening the detail
            // or gallery page leaves the stream playing.
            if (!openningItemDetail && !openningItemGallery)
            {
                // Stop because of the problem about freezing screen when go to other app via multitask button
                videoPlayer.Stop();
                play.Text = "Play";
            }

            // The message view is detached from the grid and the view model's reference to it is
            // dropped. The next initRegister then creates a fresh, empty MessageView.
            LaneEventVM vm = (LaneEventVM)BindingContext;
            vm.PropertyChanged -= new PropertyChangedEventHandler(Vm_PropertyChanged);
            ctlBiddingHisGrid.Children.Clear();
            vm.BiddingHistoriesDetailsView = null;
            if (vm != null)
            {
                vm.OnAnnouncementMsgChanged -= new LaneEventVM.AnnouncementMsgStateChanged(Vm_OnAnnouncementMsgChanged);
            }
        }

        /// <summary>
        /// Hooks property changes so quoting availability is recalculated; initRegister, which
        /// OnAppearing also calls, leaves a single subscription.
        /// </summary>
        public void init()
        {
            LaneEventVM vm = (LaneEventVM)BindingContext;
            vm.PropertyChanged += new PropertyChangedEventHandler(Vm_PropertyChanged);
            container.Resolve<LaneEventVM>();
            initRegister();
        }


        /// <summary>
        /// Detaching each handler before attaching it keeps a single subscription even when init
        /// and OnAppearing both call this. A delegate with the same target and method matches the
        /// one added earlier.
        /// </summary>
        private void initRegister()
        {
            LaneEventVM vm = (LaneEventVM)BindingContext;
            if (vm != null)
            {
                vm.OnAnnouncementMsgChanged -= new LaneEventVM.AnnouncementMsgStateChanged(Vm_OnAnnouncementMsgChanged);
                vm.OnAnnouncementMsgChanged += new LaneEventVM.AnnouncementMsgStateChanged(Vm_OnAnnouncementMsgChanged);
                vm.PropertyChanged -= new PropertyChangedEventHandler(Vm_PropertyChanged);
                vm.PropertyChanged += new PropertyChangedEventHandler(Vm_PropertyChanged);
            }
            if (vm.BiddingHistoriesDetailsView == null)
            {
                vm.BiddingHistoriesDetailsView = new MessageView();
            }
            // Clearing first means repeated calls leave the message view as the grid's only child.
            this.ctlBiddingHisGrid.Children.Clear();
            this.ctlBiddingHisGrid.Children.Add(vm.BiddingHistoriesDetailsView);
        }
        /// <summary>
        /// The sender is either a MessageViewItem or a plain string, which is wrapped in an item
        /// with an empty header. When isClear is true the history is emptied before the new entry
        /// is added.
        /// </summary>
        private void Vm_OnAnnouncementMsgChanged(object sender, bool isClear, EventArgs e)
        {
            LaneEventVM vm = (LaneEventVM)BindingContext;
            if (isClear)
            {
                vm.BiddingHistoriesDetailsView.ItemsSource.Clear();
            }
            var messageItem = sender as MessageViewItem;
            if (sender is string)
            {
                messageItem = new MessageViewItem();
                messageItem.Header = "";
                messageItem.Detail = sender as string;
            }
            // When the list holds exactly 20 items, the one at index 0 is removed before adding,
            // so the 21st message pushes out the first.
            if (vm.BiddingHistoriesDetailsView.ItemsSource.Count == 20)
            {
                vm.BiddingHistoriesDetailsView.ItemsSource.RemoveAt(0);
            }
            vm.BiddingHistoriesDetailsView.ItemsSource.Add(messageItem);
        }


        /// <summary>
        /// Reacts to every property name alike; each change triggers a full CalculateCanQuoting.
        /// </summary>
        private void Vm_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            LaneEventVM viewModel = (LaneEventVM)BindingContext;
            viewModel.CalculateCanQuoting();
        }


        /// <summary>
        /// The button text serves as the play state. "Play" asks for the low-quality mobile stream
        /// for the lane code. The text switches to "Stop" only if Play returns true, so a failed
        /// start leaves it at "Play".
        /// </summary>
        public void playVideo(object sender, EventArgs args)
        {
            LaneEventVM vm = (LaneEventVM)BindingContext;
            Button btn = sender as Button;
            if (btn.Text == "Play")
            {
                if (videoPlayer.Play(LiveBidConfigurationCacheHolder.Configuration.GetVideoStreamingUrlMobile(vm.AuctionEventLaneCode, LiveBidConfigurationCache.VideoQuality.LOW)))
                {
                    btn.Text = "Stop";
                }
            }
            else
            {
                btn.Text = "Play";
                videoPlayer.Stop();
            }
        }

        /// <summary>
        /// Returns early for a blank or "-" item code, or while a detail page is already open. The
        /// button is disabled during the push and enabled again once PushAsync completes.
        /// </summary>
        public async void OpenItemDetail(object sender, EventArgs args)
        {
            LaneEventVM vm = (LaneEventVM)this.BindingContext;
            if (string.IsNullOrWhiteSpace(vm.Item.Good.ItemCode) || vm.Item.Good.ItemCode == "-")
            {
                return;
            }
            if (this.openningItemDetail)
            {
                return;
            }
            this.openningItemDetail = true;
            Button btn = (Button)sender;
            btn.IsEnabled = false;
            ProductDetailPageViewModel model = new ProductDetailPageViewModel();
            // The product view model is filled from the default company code and the current
            // item's code.
            model.Initial(ALM.DTO.ALMDefault.CompanyCode, vm.Item.Good.ItemCode, false, "", null);
            ProductDetailPage detailPage = new ProductDetailPage();
            if (play.Text == "Stop")
            {
                this.isNeedToReplay = true;
            }
            detailPage.Disappearing += new System.EventHandler(this.ProductDetailPage_Disappearing);
            detailPage.BindingContext = model;
            await this.Navigation.PushAsync(detailPage);
            btn.IsEnabled = true;
        }

        #region Gallery
        /// <summary>
        /// Clearing the flag allows the page to be opened again and lets the next OnDisappearing
        /// stop the video.
        /// </summary>
        private void ProductDetailPage_Disappearing(object sender, EventArgs e)
        {
            this.openningItemDetail = false;
        }

        /// <summary>
        /// Works like OpenItemDetail. prepareImage runs before ProductDetailImages is read, and the
        /// gallery model is initialized only when images exist, starting at index 0.
        /// </summary>
        public async void OpenItemGallery(object sender, EventArgs args)
        {
            LaneEventVM vm = (LaneEventVM)this.BindingContext;
            if (string.IsNullOrWhiteSpace(vm.Item.Good.ItemCode) || vm.Item.Good.ItemCode == "-")
            {
                return;
            }
            if (this.openningItemGallery)
            {
                return;
            }
            this.openningItemGallery = true;
            Button btn = (Button)sender;
            btn.IsEnabled = false;
            vm.Item.prepareImage();
            ProductDetailImagePageViewModel galleryImagePageViewModel = new ProductDetailImagePageViewModel();

            if (vm.Item.ProductDetailImages != null && vm.Item.ProductDetailImages.Count > 0)
            {
                galleryImagePageViewModel.Initial(vm.Item.ProductDetailImages, vm.Item.Good.DisplayName, vm.Item.Good.LicensePlateNo, 0);
            }
            ProductDetailImagePage galleryPage = new ProductDetailImagePage();
            galleryPage.BindingContext = galleryImagePageViewModel;
            if (play.Text == "Stop")
            {
                this.isNeedToReplay = true;
            }
            await this.Navigation.PushAsync(galleryPage);
            btn.IsEnabled = true;
            galleryPage.Disappearing += new System.EventHandler(this.GalleryPage_Disappearing);
        }

        private void GalleryPage_Disappearing(object sender, EventArgs e)
        {
            this.openningItemGallery = false;
        }
        #endregion


        #region Action Quote 
        /// <summary>
        /// Looks up the current page of the main page's Detail navigation stack. It opens the popup
        /// only if that page is a LaneDetailPage, which may be a different instance from this one.
        /// </summary>
        private void Btn_QuoteApprove(object sender, System.EventArgs e)
        {
            var page = Xamarin.Forms.Application.Current.MainPage as MainPage;
            NavigationPage nav = page.Detail as NavigationPage;
            if (nav.CurrentPage is LaneDetailPage)
            {
                ((LaneDetailPage)nav.CurrentPage).OnOpenPopup();
            }
        }
        public void ChangeValueBtn(string value)
        {
            container.Resolve<AcceptPopup>(); BtnValue.Text = value;
        }

        public static AcceptPopup Popup
        {
            get { return popup; }
            set { popup = value; }
        }
        /// <summary>
        /// If a popup exists and the popup stack is not empty, the top popup is popped without
        /// awaiting it. A new AcceptPopup is then always built and shares this page's view model.
        /// </summary>
        public async void OnOpenPopup()
        {

            if (Popup != null && PopupNavigation.PopupStack.Count > 0)
            {
                PopupNavigation.PopAsync();
            }
            Popup = null;
            if (popup == null)
            {
                popup = new AcceptPopup();
                popup.IsAnimating = false;
                popup.IsVisible = true;
            }

            popup.BindingContext = this.BindingContext;
            // Black with alpha 140 out of 255, roughly 55% opaque, so the lane page stays dimly
            // visible behind the popup.
            Color color = Color.FromRgba(0, 0, 0, 140);
            popup.BackgroundColor = color;
            await Navigation.PushPopupAsync(popup);




        }
        #endregion
        #region ItemAuctioning
        private void OnItemAuctioning(object sender, EventArgs e)
        {
            SetViewItemAuctioning();
        }

        /// <summary>
        /// Buyers never see the bar. For sellers it shows a scrolling list of sites where the
        /// user's own items are being auctioned.
        /// </summary>
        private void SetViewItemAuctioning()
        {
            if (ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.IsSeller)
            {
                // Seller codes are matched case-insensitively and site names are joined with " ,";
                // for example, sites A and B give "A ,B".
                var siteNames = string.Join(" ,", MainViewModel.ItemAuctioning.Where(item => string.Equals(item.SellerCode, UserAccount.SellerCode, StringComparison.OrdinalIgnoreCase)).Select(s => s.SiteName));
                var htmlWebViewSource = new HtmlWebViewSource
                {
                    Html = $"<html><head><meta name=\"viewport\" content=\"width=device-width,initial-scale=1 ,user-scalable=no\"></head><body><marquee style=\"font-size: 0.9rem;background-color: #ffffb3\">{System.Net.WebUtility.HtmlEncode(siteNames)}</marquee></body></html>"
                };
                notiWebView.Source = htmlWebViewSource;
                // The bar is shown only when at least one matching site name was joined.
                if (!string.IsNullOrEmpty(siteNames))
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
