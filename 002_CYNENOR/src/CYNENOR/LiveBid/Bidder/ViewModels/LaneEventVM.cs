/*
 * Keeps the live state of one auction lane for a bidder screen and turns IRC lane messages into
 * bindable properties, announcements and commands. The constructor subscribes four IRC handlers.
 * Each handler first checks the channel name against AuctionEventID and AuctionEventLaneCode,
 * which Initialize sets, and then does its work on the UI thread. For lot-detail messages, a
 * background worker fetches the auction item, goods and images when the lot changes. Its
 * completion step then updates prices, statuses and announcements, and recomputes CanActivate and
 * CanBidding, which gate the Activate and Bid commands. The commands send bid, activate, quote,
 * approve and seller-text messages to the lane's OperatorName. The static Key lock and the static
 * fragment dictionary are shared by every instance.
 */
using CYNENOR.LiveBid;
using CYNENOR.LiveBid.Bidder.Commands;
using CYNENOR.LiveBid.Bidder.Contract;
using CYNENOR.LiveBid.Bidder.Contract.Models;
using CYNENOR.LiveBid.Bidder.Utils;
using CYNENOR.LiveBid.Contract.Models;
using CYNENOR.LiveBid.Core;
using CYNENOR.LiveBid.Criteria;
using CYNENOR.LiveBid.IrcClient;
using CYNENOR.LiveBid.Models;
using CYNENOR.LiveBid.Mobile.ServiceClient;
using CYNENOR.LiveBid.Mobile.UserControls;
using Microsoft.Practices.Unity;
using Newtonsoft.Json;
using Prism.Events;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using System.Timers;
using System.Windows.Input;
using Xamarin.Forms;

namespace CYNENOR.LiveBid.Bidder.ViewModels
{
    /// <summary>
    /// A view model for one lane. Clone gives a shallow copy through MemberwiseClone, so the copy
    /// shares the original's reference-type members.
    /// </summary>
    public class LaneEventVM : ViewModelBase, ICloneable
    {
        /// <summary>
        /// Set to false on an Unsold message code and to true on Selling or Stopped. The lot-detail
        /// handler sets it on the IRC thread before the worker starts, and the completion step sets
        /// it to false again for Unsold.
        /// </summary>
        public bool FirstAcceptState { get; set; } = false;

        /// <summary>
        /// True only while the most recently applied lot-detail message has the EnterItem code. Any
        /// other code sets it back to false.
        /// </summary>
        public bool EnterItemTemp { get; set; } = false;
        public bool ActivateBtnJoin { get; set; } = false;
        /// <summary>
        /// Set to true when a lot message has the Selling substatus or a new lot is loaded, and set
        /// to false at the end of the activation sequence. CalculateCanActivate recomputes only
        /// while this is true, and BidRateStr also reads it.
        /// </summary>
        public bool IsNewLot { get; set; } = false;
        /// <summary>
        /// Set to true once the activation sequence in Activate_Excute finishes. When BidRate is 0
        /// and bidding is not allowed, BidRateStr then shows "Accept" instead of "Activate".
        /// </summary>
        public bool _Activate { get; set; } = false;


        private bool isLeader = false;
        /// <summary>
        /// CalculateCanBidding writes this flag. It is true when the current user holds WinnerCode
        /// and the substatus is not StopAuctioning, and false in the other branches. Every set
        /// raises the change notification, even when the value does not change.
        /// </summary>
        public bool IsLeader
        {
            get
            {
                return this.isLeader;
            }
            set
            {
                    this.isLeader = value;
                    this.OnPropertyChanged("IsLeader");
            }
        }

        /// <summary>
        /// The countdown states one, two and three use the larger size 70, and every other
        /// substatus uses 50. The SubStatus setter raises this property's change notification,
        /// because the property has no setter of its own.
        /// </summary>
        public double BidStatusFontSize
        {
            get
            {
                if (this.SubStatus == LiveBidMessageSubStatus.CountOne || 
                    this.SubStatus == LiveBidMessageSubStatus.CountTwo || 
                    this.SubStatus == LiveBidMessageSubStatus.CountThree)
                {
                    return 70;
                }
                else
                {
                    return 50;
                }
            }
        }





        /// <summary>
        /// Maps SubStatus to the status text. In the Sold state, the current user's code is
        /// compared with WinnerCode, so the winner sees "You Win" and everyone else sees "Sold". A
        /// substatus without a mapping gives an empty string.
        /// </summary>
        public string BidStatusDisplay
        {
            get
            {
                if (this.SubStatus == LiveBidMessageSubStatus.CountOne)
                {
                    return "1";
                }
                else if (this.SubStatus == LiveBidMessageSubStatus.CountTwo)
                {
                    return "2";
                }
                else if (this.SubStatus == LiveBidMessageSubStatus.CountThree)
                {
                    return "3";
                }
                else if (this.SubStatus == LiveBidMessageSubStatus.Pending)
                {
                    return "Pending";
                }
                else if (this.SubStatus == LiveBidMessageSubStatus.Sold)
                {
                    // string.Equals(string) is ordinal and case-sensitive, so the user code must
                    // match WinnerCode exactly.
                    if (ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.UserCode.Equals(this.WinnerCode))
                        return "You Win";
                    else
                        return "Sold";
                }
                else if (this.SubStatus == LiveBidMessageSubStatus.Unsold)
                {
                    return "Unsold";
                }
                return "";
            }
        }

        private bool supportVideo;
        /// <summary>
        /// The setter also raises NotSupportVideo, because that property is derived from the same
        /// field and would not refresh otherwise.
        /// </summary>
        public bool SupportVideo
        {
            get
            {
                return this.supportVideo;
            }
            set
            {
                    supportVideo = value;
                    OnPropertyChanged("SupportVideo");
                    OnPropertyChanged("NotSupportVideo");
            }
        }

        /// <summary>
        /// The negation of SupportVideo, for bindings that need the inverse flag. When video is not
        /// supported, the lot loader starts the image slide show instead.
        /// </summary>
        public bool NotSupportVideo
        {
            get
            {
                return !supportVideo;
            }
        }

        private Xamarin.Forms.ImageSource slideShowImage;
        public Xamarin.Forms.ImageSource SlideShowImage
        {
            get
            {
                return slideShowImage;
            }
            set
            {
                slideShowImage = value;
                OnPropertyChanged("SlideShowImage");
            }
        }

        /// <summary>
        /// Index into ImageVM of the slide that is showing now. initialSlideShow resets it, and the
        /// timer handler advances it.
        /// </summary>
        private int currentPic = 0;
        /// <summary>
        /// Created the first time initialSlideShow runs and never replaced, so only one timer
        /// drives the slide show per instance.
        /// </summary>
        System.Timers.Timer slideShowTimer = null;
        /// <summary>
        /// Starts the slide show the first time it is called. Later calls only show the given first
        /// image again and reset the index, without adding another timer or handler.
        /// </summary>
        private void initialSlideShow(string firstImage)
        {        
            if (this.slideShowTimer == null)
            {
                slideShowTimer = new System.Timers.Timer();
                // The interval is in milliseconds, so each slide is shown for 5 seconds.
                slideShowTimer.Interval = 5000;
                slideShowTimer.Elapsed += SlideShowTimer_Elapsed;
                slideShowTimer.Start();
            }
            SlideShowImage = ImageHelper.GetBitmapImage(firstImage);
            this.currentPic = 0;
        }


        /// <summary>
        /// System.Timers.Timer raises Elapsed on a thread-pool thread, so the index change and the
        /// SlideShowImage update are marshalled to the UI thread, where the bound property can be
        /// set. The index wraps around: with 3 images and currentPic at 2, the check 3 &lt;= 3 is
        /// true and the show goes back to image 0. With a single image it stays at 0.
        /// </summary>
        private void SlideShowTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            Device.BeginInvokeOnMainThread(() =>
            {
                if (this.ImageVM.Count() <= this.currentPic + 1)
                {
                    this.currentPic = 0;
                }
                else
                {
                    this.currentPic++;
                }

                var image = this.ImageVM.ElementAt(currentPic);
                // Later slides come from each image view model's ImageUrl. The first slide comes
                // from the URI passed to initialSlideShow.
                SlideShowImage = image.ImageUrl;
            });


        }


        #region Events
        /// <summary>
        /// OnStateChanged is raised at the end of each lot-detail update that applies without
        /// error, and when AnnouncementText is set to a non-empty value.
        /// </summary>
        public delegate void AuctionControlStateChanged(object sender, EventArgs e);

        public event AuctionControlStateChanged OnStateChanged;

        /// <summary>
        /// In the shown code, the sender argument carries the payload: either a plain string or a
        /// MessageViewItem with a colour. isClear is passed as false and the EventArgs as null.
        /// </summary>
        public delegate void AnnouncementMsgStateChanged(object sender, bool isClear, EventArgs e);
        public event AnnouncementMsgStateChanged OnAnnouncementMsgChanged;
        #endregion Events

        #region Private Properties

        public MessageView BiddingHistoriesDetailsView;
        /// <summary>
        /// Used to resolve the IRC client, the services and the child view models each time they
        /// are needed, instead of keeping them in fields.
        /// </summary>
        private IUnityContainer container;

        private bool BidRight { get; set; }
        #endregion Private Properties

        #region Constructors
        /// <summary>
        /// The constructor subscribes the IRC handlers and decides whether video is supported. The
        /// os.arch Java system property is compared with the configured list, which is split on
        /// '|'. Contains on the array needs an exact element match. For example, with the list
        /// "a|b", the architecture "b" disables video, but "bb" does not.
        /// </summary>
        public LaneEventVM(IUnityContainer container, IEventAggregator eventAggregator)
        {
            this.container = container;
            this.eventAggregator = eventAggregator;
            // The image collection and the message buffer are created here, so the slide show and
            // the bindings never find them null.
            this.ImageVM = new System.Collections.ObjectModel.ObservableCollection<GoodsImageVM>();
            this.message = new System.Text.StringBuilder();
            //Events
            var ircClient = container.Resolve<LiveBidIrcClient>();
            // The handlers are instance methods, so the IRC client keeps this view model reachable
            // until DeIntilized removes them. Removing them works only if Resolve returns the same
            // client instance that was used here.
            ircClient.OnLotDetailMessageReceived += ircClient_OnLotDetailMessageReceived;
            ircClient.OnAnnounceMessageReceived += ircClient_OnAnnounceMessageReceived;
            ircClient.OnFailedBiddingMessageReceived += ircClient_OnFailedBiddingMessageReceived;
            ircClient.OnUserStatusMessageReceived += ircClient_OnUserStatusMessageReceived;
            string arch = Java.Lang.JavaSystem.GetProperty("os.arch");

            if (LiveBidConfigurationCacheHolder.Configuration.UnSupportAndroidArchitecture.Split('|').Contains(arch))
            {
                this.SupportVideo = false;
            }
            else
            {
                this.SupportVideo = true;
            }


            // Sets up the navigation bar for a detail page: a title and a back button, with the
            // subtitle, burger and icon hidden.
            NavBarDetail.IsShowNavbarTitle = false;
            NavBarDetail.IsShowNavbarSubTitle = false;
            NavBarDetail.IsShowTitle = true;
            NavBarDetail.IsShowBack = true;
            NavBarDetail.IsShowBurger = false;
            NavBarDetail.IsShowIcon = false;
        }
        #endregion Constructors


        /// <summary>
        /// A static lock object, so the handlers of every lane instance serialize on the same
        /// monitor.
        /// </summary>
        public static Object Key = new Object();

        /// <summary>
        /// Static storage, so fragments from every lane instance are grouped only by the key in the
        /// fourth field. Each key maps to its fragment bodies, sorted by index.
        /// </summary>
        private static Dictionary<string, SortedDictionary<int, string>> announcementFragments = new Dictionary<string, SortedDictionary<int, string>>();

        /// <summary>
        /// Removes the four IRC handlers that the constructor added, then raises OnDeInitialize
        /// with null event arguments.
        /// </summary>
        public void DeIntilized()
        {
            var ircClient = this.container.Resolve<LiveBidIrcClient>();
            ircClient.OnLotDetailMessageReceived -= ircClient_OnLotDetailMessageReceived;
            ircClient.OnAnnounceMessageReceived -= ircClient_OnAnnounceMessageReceived;
            ircClient.OnFailedBiddingMessageReceived -= ircClient_OnFailedBiddingMessageReceived;
            ircClient.OnUserStatusMessageReceived -= ircClient_OnUserStatusMessageReceived;

            if (OnDeInitialize != null)
            {
                OnDeInitialize(this, null);
            }
        }

        /// <summary>
        /// Is true only while a user-status message for this lane is being applied. It is cleared
        /// on the early return and after the recalculation.
        /// </summary>
        bool isUserStatusReceived = false;
        /// <summary>
        /// Updates the active-bidding-agent flag from a user-status message and recomputes which
        /// buttons are enabled. Monitor locks are re-entrant, so the inner lock on the same Key
        /// does not block the outer one.
        /// </summary>
        void ircClient_OnUserStatusMessageReceived(LiveBidIrcClient ircClient, LiveBidEventArgs eventArgs)
        {
            try
            {

                Device.BeginInvokeOnMainThread(() =>
                {
                    lock (LaneEventVM.Key)
                    {
                        isUserStatusReceived = true;
                        // This handler takes the channel name from the message itself, while the
                        // other handlers use eventArgs.ChannelName.
                        var userStatusMessage = eventArgs.Message as UserStatusMessage;
                        if (!IsMatchingLaneEvent(userStatusMessage.ChannelName))
                        {
                            isUserStatusReceived = false;
                            return;
                        }

                        lock (LaneEventVM.Key)
                        {
                            IsActiveBiddingAgent = userStatusMessage.IsActiveBiddingAgent;
                            CalculateCanActivate();
                            CalculateCanBidding();
                            // ActivateBtnColor depends on CanBidding and has no setter, so its
                            // change notification has to be raised here.
                            OnPropertyChanged("ActivateBtnColor");
                            isUserStatusReceived = false;
                        }
                    }

                });
            }
            catch (Exception ex)
            {
                // The try covers only the call that queues the lambda. The lambda itself runs
                // later on the UI thread, outside this catch.
                LogUtil.LogError(ex.ToString(), "");
            }
        }

        /// <summary>
        /// Adds the failure text to the AnnouncementMsg history and passes the same text, as a
        /// plain string, to OnAnnouncementMsgChanged.
        /// </summary>
        void ircClient_OnFailedBiddingMessageReceived(LiveBidIrcClient ircClient, LiveBidEventArgs eventArgs)
        {
            Device.BeginInvokeOnMainThread(() =>
            {
                var failedBiddingMessage = eventArgs.Message as FailedBiddingMessage;
                if (!IsMatchingLaneEvent(eventArgs.ChannelName)) return;
                AnnouncementMsg = failedBiddingMessage.AnnounmentFail;

                if (OnAnnouncementMsgChanged != null) OnAnnouncementMsgChanged(failedBiddingMessage.AnnounmentFail, false, null);
            });
        }

        /// <summary>
        /// Decodes an announcement and either shows it at once or stores it as a fragment, until
        /// every index from 0 to the last index of its group has arrived.
        /// </summary>
        void ircClient_OnAnnounceMessageReceived(LiveBidIrcClient ircClient, LiveBidEventArgs eventArgs)
        {
            Device.BeginInvokeOnMainThread(() =>
            {
                var announceMessage = eventArgs.Message as AnnounceMessage;
                if (!IsMatchingLaneEvent(eventArgs.ChannelName)) return;

                // Encoding.Unicode is UTF-16 little-endian, so the bytes decoded from Base64 must
                // use that byte order to read correctly.
                System.Text.Encoding enc = System.Text.Encoding.Unicode;
                // Announcements arrive as Base64 of UTF-16 text. A text with exactly four
                // '~'-separated fields and numeric index fields is one fragment: body, index, last
                // index, and a group key. Any other shape is shown whole, and text that is not
                // valid Base64 is shown as received.
                String orininalText;
                try
                {
                    byte[] bytes = Convert.FromBase64String(announceMessage.Announment);
                    orininalText = enc.GetString(bytes, 0, bytes.Length);
                }
                catch (FormatException)
                {
                    orininalText = announceMessage.Announment;
                }
                // Example of a group: the decoded text "Hi ~0~1~g" stores "Hi " at index 0 under
                // key "g". Then " all~1~1~g" stores index 1, the group is complete and shows as
                // "Hi  all". A text such as "a~b" has only two fields, so it is shown whole.
                string[] arrayOfStr = orininalText.Split('~');
                int index;
                int msgTotal;
                if (arrayOfStr.Count() == 4 && int.TryParse(arrayOfStr[1], out index) && int.TryParse(arrayOfStr[2], out msgTotal))
                {
                    string key = arrayOfStr[3];
                    SortedDictionary<int, string> parts;
                    if (!announcementFragments.TryGetValue(key, out parts))
                    {
                        parts = new SortedDictionary<int, string>();
                        announcementFragments[key] = parts;
                    }

                    // An index outside 0 to msgTotal is dropped, and a repeated index keeps the
                    // first copy. The group's dictionary has already been created at this point,
                    // even when the fragment is dropped.
                    if (index >= 0 && index <= msgTotal && !parts.ContainsKey(index))
                    {
                        parts[index] = arrayOfStr[0];
                    }


                    // The cast to long keeps msgTotal + 1 from overflowing when msgTotal is
                    // int.MaxValue. Only distinct in-range indexes are stored, so reaching
                    // msgTotal + 1 entries means every slot from 0 to msgTotal is filled.
                    if ((long)parts.Count >= (long)msgTotal + 1)
                    {
                        // SortedDictionary lists its values in ascending key order, so the
                        // fragments join in index order, whatever order they arrived in.
                        string value = string.Concat(parts.Values);
                        // AnnouncementMsg adds the text to the top of its history, while
                        // AnnouncementMsgBottom and AnnouncementText are replaced with it.
                        AnnouncementMsg = value;
                        AnnouncementMsgBottom = value;
                        AnnouncementText = value;
                        if (OnAnnouncementMsgChanged != null) OnAnnouncementMsgChanged(value, false, null);
                        // Removing the key lets a later group with the same key start again from
                        // an empty set.
                        announcementFragments.Remove(key);
                    }
                }
                else
                {
                    AnnouncementMsg = orininalText;
                    AnnouncementMsgBottom = orininalText;
                    AnnouncementText = orininalText;
                    if (OnAnnouncementMsgChanged != null) OnAnnouncementMsgChanged(orininalText, false, null);
                }


            });
        }

        /// <summary>
        /// True until a lot has been loaded successfully. This forces the first lot message to load
        /// data even when its LotNo equals the CurrentLotNo of 0 that Initialize set.
        /// </summary>
        bool isProductLoadNeeded = true;

        /// <summary>
        /// Processes a lot-detail update in two stages. DoWork calls the services for a new lot.
        /// RunWorkerCompleted applies every property change under the Key lock. The
        /// FirstAcceptState updates and the worker start run after both stages are defined.
        /// </summary>
        void ircClient_OnLotDetailMessageReceived(LiveBidIrcClient ircClient, LiveBidEventArgs eventArgs)
        {
            try
            {
                var lotDetailMessage = eventArgs.Message as LotDetailMessage;
                if (!IsMatchingLaneEvent(eventArgs.ChannelName)) return;

                AuctionItem auctionItem = null;
                Goods product = null;
                ObservableCollection<GoodsImage> images = null;
                // Follows the BackgroundWorker pattern. Results pass between the two stages
                // through the captured locals auctionItem, product and images, which stay null
                // when no load is needed.
                var worker = new FSBackgroundWorker();
                worker.DoWork += (sender, e) =>
                {
                    try
                    {
                        // The substatus arrives as text, so it is compared with the Selling value
                        // converted from its enum integer to a string.
                        if (lotDetailMessage.SubStatus == ((int)LiveBidMessageSubStatus.Selling).ToString())
                        {
                            IsNewLot = true;
                            SetBtnQuotingLabel("");
                        }

                        // The services are called only for a new lot or before the first
                        // successful load. Otherwise the completion step keeps the existing Item
                        // and only refreshes the lot's prices and statuses.
                        if (lotDetailMessage.LotNo != CurrentLotNo || isProductLoadNeeded)
                        {
                            IsNewLot = true;
                            SetBtnQuotingLabel("");
                            var auctionItemCriteria = new AuctionItemCriteria()
                            {
                                AuctionEventLaneID = this.AuctionEventLaneID,
                                LotNo = lotDetailMessage.LotNo,
                                UserCode = ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.UserCode
                            };
                            // When no auction item is found, the goods lookups are skipped. The
                            // completion step still builds an Item, but without item data.
                            auctionItem = this.container.Resolve<IAuctionItemService>().GetAuctionItem(auctionItemCriteria);
                            if (auctionItem != null)
                            {


                                var goodService = this.container.Resolve<IGoodsService>();
                                var goodCriteria = new GoodsCriteria()
                                {
                                    ItemCode = auctionItem.ItemCode
                                };
                                // Goods and their images are both looked up by the auction item's
                                // ItemCode. Images are fetched only when the goods are found.
                                product = goodService.GetGoods(goodCriteria);

                                if (product != null)
                                {

                                    var goodImageCriteria = new GoodsCriteria()
                                    {
                                        ItemCode = auctionItem.ItemCode
                                    };
                                    images = goodService.FindGoodsImage(goodImageCriteria);


                                }
                            }
                        }


                    }
                    catch (Exception ex)
                    {
                        LogUtil.LogError(ex.ToString(), "");
                        // Rethrowing makes the worker report e.Error, so the completion step logs
                        // the error again and skips the whole update.
                        throw ex;
                    }


                };
                // Runs every change to the bound properties. An exception partway through is
                // logged and ends the update, and the properties set before that point keep their
                // new values.
                worker.RunWorkerCompleted += (sender, e) =>
                {
                    lock (LaneEventVM.Key)
                    {
                        if (e.Error != null)
                        {
                            LogUtil.LogError(e.Error);
                            return;
                        }
                        else
                        {
                            lock (LaneEventVM.Key)
                            {
                                try
                                {

                                    #region Raise Event
                                    // The event is published before CurrentLotNo is updated
                                    // further down, so this comparison is still made against the
                                    // previous lot.
                                    if (lotDetailMessage.LotNo != CurrentLotNo)
                                    {
                                        eventAggregator.GetEvent<AuctionItemChangedEvent>().Publish(new HilightItem() { AuctionEventLaneID = this.AuctionEventLaneID, LotNo = lotDetailMessage.LotNo });
                                    }
                                    #endregion Raise Event

                                    // These conversions throw on text that is not numeric. The
                                    // catch below then ends the update with only the earlier steps
                                    // applied.
                                    int subStatusInt = Convert.ToInt32(lotDetailMessage.SubStatus);
                                    MainStatus = (LiveBidMessageStatus)Convert.ToInt32(lotDetailMessage.MainStatus);
                                    CurrentPrice = Convert.ToDouble(lotDetailMessage.CurrentPrice);
                                    MaxQuote = Convert.ToDouble(lotDetailMessage.BuyerPrice);

                                    if (lotDetailMessage.LotNo != CurrentLotNo || isProductLoadNeeded)
                                    {
                                        var item = this.container.Resolve<AuctionItemVM>();
                                        // The item view model is resolved even when the lookup
                                        // returned nothing. In that case it is left uninitialized,
                                        // with a fresh goods view model.
                                        if (auctionItem != null) item.Initialize(auctionItem);

                                        item.Good = this.container.Resolve<GoodsVM>();
                                        if (product != null)
                                        {
                                            item.Good.SetGoods(product);
                                        }


                                        if (images != null && images.Count > 0)
                                        {
                                            // The existing ImageVM collection is cleared and
                                            // refilled in place, so bindings to it stay attached.
                                            // item.Good.Images then points at the same collection.
                                            ImageVM.Clear();
                                            foreach (GoodsImage image in images)
                                            {
                                                var img = this.container.Resolve<GoodsImageVM>();
                                                img.Initialize(image);
                                                img.PathParameter = LiveBidConfigurationCacheHolder.Configuration.LiveBidUrl;

                                                ImageVM.Add(img);
                                                item.Good.Images = ImageVM;
                                            }

                                            if (ImageVM.Count > 0)
                                            {
                                                var imgVM = ImageVM[0];
                                                // The parts are joined with no separator. For
                                                // example, base "B", path "P/" and name "f.jpg" give
                                                // "BP/f.jpg", so the configured parts must already
                                                // carry their slashes.
                                                string uri = string.Format("{0}{1}{2}", LiveBidConfigurationCacheHolder.Configuration.LiveBidUrl, imgVM.FilePath, imgVM.FileName);
                                                FirstImage = ImageHelper.GetBitmapImage(uri);
                                                // The slide show is started only when video is not
                                                // supported. It uses the first image, the one also
                                                // shown as FirstImage.
                                                if (!SupportVideo)
                                                {
                                                    initialSlideShow(uri);
                                                }
                                            }
                                        }
                                        else
                                        {
                                            // With no images, a placeholder resource is shown, and
                                            // ImageVM keeps the images of the previous lot.
                                            FirstImage = ImageHelper.GetBitmapImage("/CYNENOR.LiveBid.Bidder.Desktop;component/Images/PleaseWait.jpg");
                                        }


                                        this.Item = item;
                                        // The flag is cleared only after a rebuild succeeds. A
                                        // failure before this point leaves it true, so the next
                                        // lot message tries the load again.
                                        isProductLoadNeeded = false;
                                    }

                                    this.Item.SetIsProxyBidChk(CurrentPrice);

                                    // The first message parameter is read as a new maximum quote.
                                    // It can only raise MaxQuote. Here currentLotNo still holds
                                    // the previous lot, so the update applies only when the lot
                                    // has not changed. For example, with MaxQuote 5000, "4500"
                                    // leaves it at 5000, and text that cannot be parsed becomes 0,
                                    // which changes nothing.
                                    if (lotDetailMessage.MessageCode == ActivityMessageCode.BuyerProxyUpdate)
                                    {
                                        double maxQuote = 0;
                                        if (!double.TryParse((lotDetailMessage.MessageParameter).FirstOrDefault().ToString(), out maxQuote))
                                        {
                                            maxQuote = 0;
                                        }

                                        if (lotDetailMessage.LotNo == currentLotNo &&
                                            maxQuote > MaxQuote)
                                        {
                                            MaxQuote = maxQuote;
                                        }

                                    }

                                    // Entering an item resets the approved price and the maximum
                                    // quote to 0, so the values of the previous lot are not shown
                                    // for the new one.
                                    if (lotDetailMessage.MessageCode == ActivityMessageCode.EnterItem)
                                    {
                                        EnterItemTemp = true;
                                        ApprovePrice = 0;
                                        MaxQuote = 0;
                                    }
                                    else
                                    {
                                        EnterItemTemp = false;
                                    }

                                    if (lotDetailMessage.MessageCode == ActivityMessageCode.Unsold)
                                    {
                                        FirstAcceptState = false;
                                    }

                                    // The Null and Ready codes produce no announcement. Transfer
                                    // and proxy-update messages go out as red MessageViewItems,
                                    // other-bidder bids as blue, and every other code as a plain
                                    // string.
                                    if (lotDetailMessage.MessageCode != ActivityMessageCode.Null && lotDetailMessage.MessageCode != ActivityMessageCode.Ready)
                                    {
                                        string msg = MessageHelper.GetMessage(lotDetailMessage.MessageCode, lotDetailMessage.MessageParameter);
                                        AnnouncementMsg = msg;

                                        if (lotDetailMessage.MessageCode == ActivityMessageCode.TransferBidder ||
                                            lotDetailMessage.MessageCode == ActivityMessageCode.BuyerProxyUpdate
                                            )
                                        {
                                            var messageItem = new MessageViewItem();
                                            messageItem.Properties = new Dictionary<string, object>();
                                            messageItem.Detail = msg;
                                            messageItem.MessageColorHex = "#ff0000";
                                            if (OnAnnouncementMsgChanged != null)
                                            {
                                                OnAnnouncementMsgChanged(messageItem, false, null);
                                            }
                                        }
                                        else if (lotDetailMessage.MessageCode == ActivityMessageCode.OtherBidderHasBid)
                                        {
                                            var messageItem = new MessageViewItem();
                                            messageItem.Properties = new Dictionary<string, object>();
                                            messageItem.Detail = msg;
                                            messageItem.MessageColorHex = "#0000ff";
                                            if (OnAnnouncementMsgChanged != null)
                                            {
                                                OnAnnouncementMsgChanged(messageItem, false, null);
                                            }
                                        }
                                        else
                                        {
                                            if (OnAnnouncementMsgChanged != null) OnAnnouncementMsgChanged(msg, false, null);
                                        }
                                    }

                                    // A missing substatus becomes Null. Otherwise the numeric text
                                    // is cast to the enum, and the setter refreshes the status
                                    // text and font size.
                                    if (lotDetailMessage.SubStatus == null)
                                    {
                                        SubStatus = LiveBidMessageSubStatus.Null;
                                    }
                                    else
                                    {
                                        SubStatus = (LiveBidMessageSubStatus)Convert.ToInt32(lotDetailMessage.SubStatus);
                                    }


                                    // Outside the Auctioning state the announcement text is
                                    // cleared to null. The AnnouncementText setter then does not
                                    // raise OnStateChanged.
                                    if (!MainStatus.Equals(LiveBidMessageStatus.Auctioning))
                                    {
                                        AnnouncementText = null;
                                    }

                                    // The lot number is stored only after the comparisons above
                                    // that need the old value.
                                    CurrentLotNo = lotDetailMessage.LotNo;
                                    BidRate = lotDetailMessage.BidRate;
                                    OperatorName = lotDetailMessage.ConductorCode;
                                    WinnerCode = lotDetailMessage.WinnerCode;
                                    MinimumPrice = Convert.ToDouble(lotDetailMessage.MinimumPrice);
                                    IsLiveBidItem = lotDetailMessage.IsLiveBidItem;

                                    // MsgCode has to be set before CalculateCanBidding runs,
                                    // because the Reject and UnderMin codes disable bidding.
                                    MsgCode = lotDetailMessage.MessageCode;
                                    CalculateCanActivate();
                                    CalculateCanBidding();
                                    OnPropertyChanged("ActivateBtnColor");
                                    // Raised last, so listeners see the fully updated state.
                                    if (OnStateChanged != null) OnStateChanged(this, new EventArgs());
                                }
                                catch (Exception ex)
                                {
                                    LogUtil.LogError(ex.ToString(), "");
                                    return;
                                }

                            }

                        }
                    }
                };

                // These two checks run on the IRC thread before the worker is queued. The
                // completion step sets the flag to false again on Unsold.
                if (lotDetailMessage.MessageCode == ActivityMessageCode.Unsold)
                {
                    this.FirstAcceptState = false;
                }

                if (lotDetailMessage.MessageCode == ActivityMessageCode.Selling || lotDetailMessage.MessageCode == ActivityMessageCode.Stopped)
                {
                    this.FirstAcceptState = true;
                }

                // Queuing RunWorkerAsync on the UI thread starts the worker from there, and the
                // completion stage applies the changes under the Key lock.
                Device.BeginInvokeOnMainThread(() =>
                {
                    worker.RunWorkerAsync();
                });
            }
            catch (Exception)
            {

            }
        }

        #region Private Methods

        /// <summary>
        /// While IsNewLot is true, works out whether the activate button is enabled. Visitors,
        /// sellers, users without a bid number, users who are not an active bidding agent, and any
        /// state other than Auctioning all disable it.
        /// </summary>
        private void CalculateCanActivate()
        {
            if (IsNewLot)
            {
                bool tmpCanActivate = true;
                if (ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.UserType == CYNENOR.LiveBid.Core.UserType.Visitor ||
                    ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.IsSeller ||
                    string.IsNullOrEmpty(this.BidNo) ||
                    !IsActiveBiddingAgent)
                {
                    tmpCanActivate = false;
                }
                else if (!MainStatus.Equals(LiveBidMessageStatus.Auctioning))
                {
                    tmpCanActivate = false;
                }



                // Acts only when the value changes, so a repeated true does not reset an
                // activation already under way. When the value becomes true, activateStep returns
                // to 0 and the button reads "Activate" again.
                if (CanActivate != tmpCanActivate)
                {
                    CanActivate = tmpCanActivate;

                    if (canActivate)
                    {
                        activateStep = 0;
                        OnPropertyChanged("ActivateText");
                    }

                    Device.BeginInvokeOnMainThread(() =>
                    {
                        this.ActivateCommand.CanExecute(this);
                        this.BidCommand.CanExecute(this);
                    });

                    // Raising a change for the command property makes the bindings read the
                    // command again and pick up its new enabled state.
                    OnPropertyChanged("ActivateCommand");
                }
            }
        }

        /// <summary>
        /// &amp;&amp; binds tighter than ||, so a seller qualifies without a bid number, while a
        /// buyer needs a non-empty BidNo. Quoting also needs the Auctioning state and no winner
        /// yet. A seller must also own the goods, matched through SellerCode.
        /// </summary>
        public void CalculateCanQuoting()
        {
            bool tmpCanQuoting = false;
            if (ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.IsSeller ||
                ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.IsBuyer && 
                !string.IsNullOrEmpty(BidNo))
            {
                if (MainStatus.Equals(LiveBidMessageStatus.Auctioning) && string.IsNullOrEmpty(this.WinnerCode))
                {
                    tmpCanQuoting = true;
                }
                
                if(tmpCanQuoting && ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.IsSeller)
                {
                    // For a seller who passes the checks above, Item.Good must already be set for
                    // this comparison.
                    if(ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.SellerCode == this.Item.Good.SellerCode)
                    {
                        tmpCanQuoting = true;
                    }
                    else
                    {
                        tmpCanQuoting = false;
                    }
                }
            }

            if (CanQuoting != tmpCanQuoting)
            {
                CanQuoting = tmpCanQuoting;
            }
        }

        /// <summary>
        /// Checks the conditions in order, and the first one that applies decides. For example, if
        /// the current user is the winner during CountTwo, IsLeader becomes true and bidding is
        /// disabled. Otherwise, a ProxyPrice of 12000 against a CurrentPrice of 10000 disables
        /// manual bidding.
        /// </summary>
        private void CalculateCanBidding()
        {
            bool tmpCanBidding = true;

            if (this.SubStatus == LiveBidMessageSubStatus.Unsold)
            {
                IsLeader = false;
            }

            if (ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.UserType == CYNENOR.LiveBid.Core.UserType.Visitor ||
                string.IsNullOrEmpty(this.BidNo) ||
                !IsActiveBiddingAgent)
            {
                tmpCanBidding = false;
            }
            else if (!IsLiveBidItem)
            {
                tmpCanBidding = false;
            }
            else if (!MainStatus.Equals(LiveBidMessageStatus.Auctioning))
            {
                tmpCanBidding = false;
            }
            else if (this.MsgCode.Equals(ActivityMessageCode.Reject) ||
                     this.MsgCode.Equals(ActivityMessageCode.UnderMin))
            {
                tmpCanBidding = false;
            }
            else if (this.WinnerCode == ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.UserCode)
            {
                if (!this.SubStatus.Equals(LiveBidMessageSubStatus.StopAuctioning))
                {
                    this.IsLeader = true;
                }
                else
                {
                    this.IsLeader = false;
                }
                tmpCanBidding = false;
            }
            else
            {
                IsLeader = false;
                if (this.Item.ProxyPrice > this.CurrentPrice)
                {
                    tmpCanBidding = false;
                }
            }

            // The bid command state and its change notification are updated only when the value
            // actually changes.
            if (CanBidding != tmpCanBidding)
            {
                CanBidding = tmpCanBidding;

                Device.BeginInvokeOnMainThread(() =>
                {
                    this.BidCommand.CanExecute(this);
                });

                OnPropertyChanged("BidCommand");
            }
        }

        /// <summary>
        /// Removes every '#' and splits the name on '_'. The first part is read as the event ID and
        /// the second as the lane code, so "#120_A" matches event 120 and lane "A". Extra parts are
        /// ignored. A missing part or a non-numeric ID throws. The lane code comparison is
        /// case-sensitive.
        /// </summary>
        private bool IsMatchingLaneEvent(string channelName)
        {
            var channels = channelName.Replace("#", string.Empty).Split('_');
            long auctionEventID = Convert.ToInt64(channels[0]);
            var auctionEventLaneCode = channels[1];
            if (this.AuctionEventID.Equals(auctionEventID) &&
                this.AuctionEventLaneCode.Equals(auctionEventLaneCode))
            {
                return true;
            }

            return false;
        }


        #endregion Private Methods

        #region Public Methods       
        #endregion Public Methods

        #region Private Properties
        private bool isActiveBiddingAgent;
        private ObservableCollection<GoodsImageVM> imageVM;
        private long currentLotNo;
        private string winnerCode;
        private string winnerLabel;
        private bool canBidding;
        private bool canActivate;
        private bool canQuoting;

        private ImageSource firstImage;

        /// <summary>
        /// IsLiveBidItem and MsgCode raise no change notification. They are read only when the
        /// Calculate methods run.
        /// </summary>
        private bool isLiveBidItem;
        private ActivityMessageCode msgCode;
        private IEventAggregator eventAggregator;



        /// <summary>
        /// A public delegate field that DeIntilized raises after it has removed the IRC handlers.
        /// </summary>
        public EventHandler OnDeInitialize;
        #endregion Private Properties

        #region Properties
        public string WinnerCode
        {
            get
            {
                return this.winnerCode;
            }
            set
            {
                this.winnerCode = value;
                OnPropertyChanged("WinnerCode");

            }
        }

        /// <summary>
        /// The setter raises no change notification. The user-status handler sets it and then
        /// recomputes the dependent flags itself.
        /// </summary>
        public bool IsActiveBiddingAgent
        {
            get
            {
                return this.isActiveBiddingAgent;
            }
            set
            {
                this.isActiveBiddingAgent = value;

            }
        }

        public ObservableCollection<GoodsImageVM> ImageVM
        {
            get
            {
                return this.imageVM;
            }
            set
            {
                this.imageVM = value;
                OnPropertyChanged("ImageVM");

            }
        }

        /// <summary>
        /// The setter also raises CurrentLotLabel and IsItemEntered, because both are derived from
        /// the lot number.
        /// </summary>
        public long CurrentLotNo
        {
            get
            {
                return this.currentLotNo;
            }
            set
            {
                this.currentLotNo = value;
                OnPropertyChanged("CurrentLotNo");
                OnPropertyChanged("CurrentLotLabel");
                OnPropertyChanged("IsItemEntered");
            }
        }

        public string WinnerLabel
        {
            get
            {
                return this.winnerLabel;
            }
            set
            {
                this.winnerLabel = value;
                OnPropertyChanged("WinnerLabel");
            }
        }

        public bool CanBidding
        {
            get
            {
                return this.canBidding;
            }
            set
            {
                this.canBidding = value;
                OnPropertyChanged("CanBidding");
            }
        }

        public bool CanActivate
        {
            get
            {
                return this.canActivate;
            }
            set
            {
                this.canActivate = value;
                OnPropertyChanged("CanActivate");
            }
        }

        public bool CanQuoting
        {
            get
            {
                return this.canQuoting;
            }
            set
            {
                this.canQuoting = value;
                OnPropertyChanged("CanQuoting");
            }
        }

        public ImageSource FirstImage
        {
            get
            {
                return firstImage;
            }
            set
            {
                firstImage = value;
                OnPropertyChanged("FirstImage");
            }
        }

        public bool IsLiveBidItem
        {
            get
            {
                return isLiveBidItem;
            }
            set
            {
                isLiveBidItem = value;
            }
        }

        public ActivityMessageCode MsgCode
        {
            get
            {
                return msgCode;
            }
            set
            {
                msgCode = value;
            }
        }

        /// <summary>
        /// Reads and writes straight through to Item.Good.Images, so Item and its Good must be set
        /// before it is used.
        /// </summary>
        public ObservableCollection<GoodsImageVM> AuctionItemImanges
        {
            get
            {
                return this.Item.Good.Images;
            }
            set
            {
                this.Item.Good.Images = value;
                OnPropertyChanged("AuctionItemImanges");
            }
        }
        #endregion Properties

        #region Public Properties

        /// <summary>
        /// Steps 0, 1 and 2 give "Activate", "Ready" and a padded "Go". Any step above 1 also shows
        /// "Go".
        /// </summary>
        public string ActivateText
        {
            get
            {
                if (activateStep == 0)
                {
                    return "Activate";
                }
                else if (activateStep == 1)
                {
                    return "Ready";
                }
                else
                {
                    return "  Go  ";
                }
            }
        }


        /// <summary>
        /// A colour name chosen by CanBidding. It is refreshed only where ActivateBtnColor is
        /// raised explicitly.
        /// </summary>
        public string ActivateBtnColor
        {
            get
            {
                if (CanBidding)
                {
                    return "Chartreuse";
                }
                else
                {
                    return "LightGray";
                }
            }
        }


        /// <summary>
        /// A non-zero rate is shown with a plus sign and grouping, so 1500 becomes "+ 1,500". A
        /// rate of 0 gives a label chosen by state. For example, CanActivate false with IsNewLot
        /// true gives "Activate". After activation, IsNewLot is false and _Activate is true, so
        /// with CanBidding false the label becomes "Accept".
        /// </summary>
        public string BidRateStr
        {
            get
            {
                if (this.BidRate == 0)
                {
                    if (!CanActivate && IsNewLot)
                    {
                        return "Activate";
                    }
                    else if (!CanBidding && !IsNewLot)
                    {
                        if (_Activate)
                            return "Accept";
                        else
                            return "Activate";
                    }
                    else
                    {
                        return "Accept";
                    }
                }
                else
                {
                    return string.Format("+ {0:#,###}", this.BidRate);
                }
            }
        }

        public string CurrentLotLabel
        {
            get
            {
                // For example, lot 3 of 20 items shows "3/20".
                return string.Format("{0}/{1}", this.CurrentLotNo, this.TotalItem);
            }
        }

        /// <summary>
        /// The getter returns the full history. The setter adds the new text above the old, so
        /// setting "A" and then "B" from empty gives "B\nA\n".
        /// </summary>
        private string announcementMsg = "";
        public string AnnouncementMsg
        {
            get { return this.announcementMsg; }
            set
            {
                this.announcementMsg = value + "\n" + this.announcementMsg;
                OnPropertyChanged("AnnouncementMsg");
            }
        }

        private string msg;
        /// <summary>
        /// Keeps the latest text in msg and also appends each value as a line to the message
        /// buffer.
        /// </summary>
        public string Msg
        {
            get
            {
                return this.msg;
            }
            set
            {
                this.msg = value;
                this.message.AppendLine(value);
                OnPropertyChanged("Msg");
            }
        }

        /// <summary>
        /// Holds only the latest announcement and is replaced on each set, unlike the cumulative
        /// AnnouncementMsg.
        /// </summary>
        private string announcementMsgBottom;
        public string AnnouncementMsgBottom
        {
            get
            {
                return this.announcementMsgBottom;
            }
            set
            {
                this.announcementMsgBottom = value;
                OnPropertyChanged("AnnouncementMsgBottom");
            }
        }

        private System.Text.StringBuilder message;
        private DateTime auctionEventLaneTime;
        public DateTime AuctionEventLaneTime
        {
            get
            {
                return this.auctionEventLaneTime;
            }
            set
            {
                this.auctionEventLaneTime = value;
                OnPropertyChanged("AuctionEventLaneTime");

            }
        }

        private long auctionEventLaneID;
        public long AuctionEventLaneID
        {
            get
            {
                return this.auctionEventLaneID;
            }
            set
            {
                this.auctionEventLaneID = value;
                OnPropertyChanged("AuctionEventLaneID");

            }
        }

        private long auctionEventID;
        public long AuctionEventID
        {
            get
            {
                return this.auctionEventID;
            }
            set
            {
                this.auctionEventID = value;
                OnPropertyChanged("AuctionEventID");

            }
        }

        private string auctionEventLaneCode;
        public string AuctionEventLaneCode
        {
            get
            {
                return this.auctionEventLaneCode;
            }
            set
            {
                this.auctionEventLaneCode = value;
                OnPropertyChanged("AuctionEventLaneCode");

            }
        }

        private string companyCode;
        public string CompanyCode
        {
            get
            {
                return this.companyCode;
            }
            set
            {
                this.companyCode = value;
                OnPropertyChanged("CompanyCode");

            }
        }

        private string auctionSiteCode;
        public string AuctionSiteCode
        {
            get
            {
                return this.auctionSiteCode;
            }
            set
            {
                this.auctionSiteCode = value;
                OnPropertyChanged("AuctionSiteCode");

            }
        }

        private string auctionLaneCode;
        public string AuctionLaneCode
        {
            get
            {
                return this.auctionLaneCode;
            }
            set
            {
                this.auctionLaneCode = value;
                OnPropertyChanged("AuctionLaneCode");

            }
        }

        private string auctionEventLaneDesc;
        public string AuctionEventLaneDesc
        {
            get
            {
                return this.auctionEventLaneDesc;
            }
            set
            {
                this.auctionEventLaneDesc = value;
                OnPropertyChanged("AuctionEventLaneDesc");

            }
        }

        private string categoryCode;
        public string CategoryCode
        {
            get
            {
                return this.categoryCode;
            }
            set
            {
                this.categoryCode = value;
                OnPropertyChanged("CategoryCode");

            }
        }

        private string auctionDeposit;
        public string AuctionDeposit
        {
            get
            {
                return this.auctionDeposit;
            }
            set
            {
                this.auctionDeposit = value;
                OnPropertyChanged("AuctionDeposit");

            }
        }

        private int totalItem;
        public int TotalItem
        {
            get
            {
                return this.totalItem;
            }
            set
            {
                this.totalItem = value;
                OnPropertyChanged("TotalItem");

            }
        }

        private string auctionLaneDesc;
        public string AuctionLaneDesc
        {
            get
            {
                return this.auctionLaneDesc;
            }
            set
            {
                this.auctionLaneDesc = value;
                OnPropertyChanged("AuctionLaneDesc");

            }
        }

        private string auctionTime;
        public string AuctionTime
        {
            get
            {
                return this.auctionTime;
            }
            set
            {
                this.auctionTime = value;
                OnPropertyChanged("AuctionTime");

            }
        }

        private bool active;
        public bool Active
        {
            get
            {
                return this.active;
            }
            set
            {
                this.active = value;
                OnPropertyChanged("Active");

            }
        }

        /// <summary>
        /// The setter also raises BidRateStr, because the label text depends on the rate.
        /// </summary>
        private double bidRate;
        public double BidRate
        {
            get
            {
                return this.bidRate;
            }
            set
            {
                this.bidRate = value;
                OnPropertyChanged("BidRate");
                OnPropertyChanged("BidRateStr");
            }
        }

        private double currentPrice;
        public double CurrentPrice
        {
            get
            {
                return this.currentPrice;
            }
            set
            {
                this.currentPrice = value;
                OnPropertyChanged("CurrentPrice");
                OnPropertyChanged("CurrentPriceDisplay");
            }
        }

        /// <summary>
        /// The format "0,0" groups thousands and shows at least two digits, so 5 becomes "05" and
        /// 12345 becomes "12,345".
        /// </summary>
        public string CurrentPriceDisplay
        {
            get
            {
                return string.Format("{0:0,0}", currentPrice);
            }
        }

        private string sellerText;
        public string SellerText
        {
            get
            {
                return this.sellerText;
            }
            set
            {
                this.sellerText = value;
                OnPropertyChanged("SellerText");
            }
        }

        private double maxQuote;
        public double MaxQuote
        {
            get
            {
                return this.maxQuote;
            }
            set
            {
                this.maxQuote = value;
                OnPropertyChanged("MaxQuote");
                OnPropertyChanged("MaxQuoteDisplay");
            }
        }

        /// <summary>
        /// The format "#,###" turns 0 into an empty string, so 0 is returned as "0" on its own.
        /// Other values are rounded, so 1234.6 becomes "1,235".
        /// </summary>
        public string MaxQuoteDisplay
        {
            get
            {
                if (this.MaxQuote != 0)
                {
                    return string.Format("{0:#,###}", MaxQuote);
                }
                else
                {
                    return "0";
                }
            }
        }

        private double approvePrice;
        public double ApprovePrice
        {
            get
            {
                return approvePrice;
            }
            set
            {
                this.approvePrice = value;
                OnPropertyChanged("ApprovePrice");
                OnPropertyChanged("ApprovePriceDisplay");
            }
        }

        /// <summary>
        /// Uses the same rule as MaxQuoteDisplay: 0 shows as "0", and other values are grouped and
        /// rounded to whole numbers.
        /// </summary>
        public string ApprovePriceDisplay
        {
            get
            {
                if (this.ApprovePrice != 0)
                {
                    return string.Format("{0:#,###}", this.ApprovePrice);
                }
                else
                {
                    return "0";
                }
            }
        }


        private AuctionItemVM item;
        public AuctionItemVM Item
        {
            get
            {
                return this.item;
            }
            set
            {
                this.item = value;
                OnPropertyChanged("Item");
            }
        }

        private EventVM site;
        public EventVM Site
        {
            get
            {
                return this.site;
            }
            set
            {
                this.site = value;
                OnPropertyChanged("Site");
            }
        }

        private string operatorName;
        public string OperatorName
        {
            get
            {
                return this.operatorName;
            }
            set
            {
                this.operatorName = value;
                OnPropertyChanged("OperatorName");
            }
        }

        /// <summary>
        /// 0 is idle, 1 means the activate message has been sent, and 2 means the first delay has
        /// passed. CalculateCanActivate sets it back to 0 when activation becomes allowed again.
        /// </summary>
        private int activateStep = 0;



        private double minimumPrice;
        public double MinimumPrice
        {
            get
            {
                return this.minimumPrice;
            }
            set
            {
                this.minimumPrice = value;
                OnPropertyChanged("MinimumPrice");
            }
        }

        private bool isEnableFavorite;
        public bool IsEnableFavorite
        {
            get
            {
                return isEnableFavorite;
            }
            set
            {
                this.isEnableFavorite = value;
                OnPropertyChanged("IsEnableFavorite");
            }
        }

        private LiveBidMessageStatus mainStatus;
        public LiveBidMessageStatus MainStatus
        {
            get
            {
                return this.mainStatus;
            }
            set
            {
                this.mainStatus = value;
                OnPropertyChanged("MainStatus");
            }
        }

        /// <summary>
        /// The setter also raises BidStatusDisplay and BidStatusFontSize, because both are derived
        /// from SubStatus.
        /// </summary>
        private LiveBidMessageSubStatus subStatus;
        public LiveBidMessageSubStatus SubStatus
        {
            get
            {
                return this.subStatus;
            }
            set
            {
                this.subStatus = value;
                OnPropertyChanged("SubStatus");
                OnPropertyChanged("BidStatusDisplay");
                OnPropertyChanged("BidStatusFontSize");
            }
        }
        #endregion Public Properties

        #region Public Commands
        /// <summary>
        /// Each command is created on first access and then reused, and its enabled state comes
        /// from the matching Can flag.
        /// </summary>
        private ICommand bidCommand;
        public ICommand BidCommand
        {
            get
            {
                if (this.bidCommand == null)
                {
                    this.bidCommand = new DelegateCommand(Bid_Execute, Bid_CanExecute);
                }

                return this.bidCommand;
            }
        }
        /// <summary>
        /// The bid price is the current price plus the bid rate, so 10000 + 500 sends 10500, for
        /// the current lot, to the operator.
        /// </summary>
        private void Bid_Execute(object parameter)
        {
            var ircClient = container.Resolve<LiveBidIrcClient>();
            ircClient.SendMessage(this.OperatorName, new BidMessage { BidPrice = Convert.ToDecimal(CurrentPrice + BidRate), LotNo = CurrentLotNo });
        }
        private bool Bid_CanExecute(object parameter)
        {
            return this.CanBidding;
        }


        private ICommand sellerTextCommand;
        public ICommand SellerTextCommand
        {
            get
            {
                if (this.sellerTextCommand == null)
                {
                    this.sellerTextCommand = new DelegateCommand(SellerText_Execute, SellerText_CanExecute);
                }

                return this.sellerTextCommand;
            }
        }
        /// <summary>
        /// Sends the current SellerText for the current lot to the lane operator.
        /// </summary>
        private void SellerText_Execute(object parameter)
        {
            var ircClient = container.Resolve<LiveBidIrcClient>();
            ircClient.SendMessage(this.OperatorName, new SellerTextMessage { SellerText = SellerText, LotNo = CurrentLotNo });
        }
        private bool SellerText_CanExecute(object parameter)
        {
            return this.CanQuoting;
        }
        private ICommand approveCommand;
        public ICommand ApproveCommand
        {
            get
            {
                if (this.approveCommand == null)
                {
                    this.approveCommand = new DelegateCommand(Approve_Execute, Approve_CanExecute);
                }

                return this.approveCommand;
            }
        }
        /// <summary>
        /// The parameter must be a boxed double. Unboxing any other type throws
        /// InvalidCastException. The approval is recorded locally and announced in green before the
        /// message goes to the operator.
        /// </summary>
        private void Approve_Execute(object parameter)
        {
            var approvePrice = (double)parameter;
            this.ApprovePrice = approvePrice;

            string msg = "You have been approved price: " + string.Format("{0:0,0}", ApprovePrice);
            AnnouncementMsg = msg;
            var messageItem = new MessageViewItem();
            messageItem.Properties = new Dictionary<string, object>();
            messageItem.Detail = msg;
            messageItem.MessageColorHex = "#009900";

            OnAnnouncementMsgChanged(messageItem, false, null);

            var ircClient = container.Resolve<LiveBidIrcClient>();
            ircClient.SendMessage(this.OperatorName, new ApproveMessage { ApprovePrice = Convert.ToDecimal(ApprovePrice), LotNo = CurrentLotNo });
        }
        private bool Approve_CanExecute(object parameter)
        {
            return this.CanQuoting;
        }
        private ICommand quoteCommand;
        public ICommand QuoteCommand
        {
            get
            {
                if (this.quoteCommand == null)
                {
                    this.quoteCommand = new DelegateCommand(Quote_Execute, Quote_CanExecute);
                }

                return this.quoteCommand;
            }
        }

        public bool EnabledChkEvent { get; set; } = false;
        /// <summary>
        /// A quote is accepted only above the current MaxQuote. MaxQuote is updated first, so the
        /// message carries the new value. For example, with MaxQuote 5000, a quote of 6000 is sent,
        /// and a quote of 5000 gets a red rejection message.
        /// </summary>
        private void Quote_Execute(object parameter)
        {
            var ircClient = container.Resolve<LiveBidIrcClient>();

            double quotePrice = (double)parameter;
            if (MaxQuote < quotePrice)
            {
                MaxQuote = quotePrice;
                ircClient.SendMessage(this.OperatorName, new QuoteMessage { BuyerPrice = Convert.ToDecimal(MaxQuote), LotNo = CurrentLotNo });
            }
            else
            {
                // The rejected price is joined using the default double-to-text conversion,
                // without the grouping used elsewhere.
                string msg = "Can not quoting price: " + quotePrice;
                AnnouncementMsg = msg;
                var messageItem = new MessageViewItem();
                messageItem.Properties = new Dictionary<string, object>();
                messageItem.Detail = msg;
                messageItem.MessageColorHex = "#ff0000";

                OnAnnouncementMsgChanged(messageItem, false, null);
            }




        }

        private ICommand activateCommand;
        public ICommand ActivateCommand
        {
            get
            {
                if (this.activateCommand == null)
                {
                    this.activateCommand = new DelegateCommand(Activate_Excute, Activate_CanExecute);
                }

                return this.activateCommand;
            }
        }

        private bool Activate_CanExecute(object parameter)
        {
            return CanActivate;
        }

        public void SetEnableFavorite(bool state)
        {
            this.IsEnableFavorite = state;
        }

        /// <summary>
        /// Works only from step 0. Further clicks during the sequence do nothing. It sends the
        /// activate message, shows "Ready", waits the configured delay, shows "Go", waits again,
        /// and then turns off activation and clears IsNewLot, so BidRateStr moves on to its
        /// post-activation labels.
        /// </summary>
        private async void Activate_Excute(object parameter)
        {
            if (activateStep == 0)
            {
                BidCommand.CanExecute(this);

                var ircClient = container.Resolve<LiveBidIrcClient>();
                ircClient.SendMessage(this.OperatorName, new ActivateMessage { LotNo = CurrentLotNo });

                activateStep = 1;
                OnPropertyChanged("ActivateText");

                await Task.Delay(LiveBidConfigurationCacheHolder.Configuration.ActivateTimeDelay);
                activateStep = 2;
                OnPropertyChanged("ActivateText");

                await Task.Delay(LiveBidConfigurationCacheHolder.Configuration.ActivateTimeDelay);
                this.CanActivate = false;
                this.IsNewLot = false;
                this._Activate = true;

                OnPropertyChanged("ActivateText");
                OnPropertyChanged("BidRateStr");

            }


        }
        #endregion Public Commands

        #region Public Command CanExecute
        /// <summary>
        /// Reads the backing field directly, which gives the same value as CanQuoting.
        /// </summary>
        private bool Quote_CanExecute(object parameter)
        {
            return this.canQuoting;
        }
        #endregion Public Command CanExecute

        #region Public Methods
        /// <summary>
        /// Copies the lane's fields onto this instance. The event ID and lane code are what the
        /// handlers compare incoming channel names with. Setting CurrentLotNo to 0 makes
        /// IsItemEntered false until a lot message is applied.
        /// </summary>
        public void Initialize(LaneEvent laneEvent)
        {
            this.AuctionEventLaneTime = laneEvent.AuctionEventLaneTime;
            this.AuctionEventLaneID = laneEvent.AuctionEventLaneID;
            this.AuctionEventID = laneEvent.AuctionEventID;
            this.AuctionEventLaneCode = laneEvent.AuctionEventLaneCode;
            this.CompanyCode = laneEvent.CategoryCode;
            this.AuctionSiteCode = laneEvent.AuctionSiteCode;
            this.AuctionLaneCode = laneEvent.AuctionLaneCode;
            this.AuctionEventLaneDesc = laneEvent.AuctionEventLaneDesc;
            this.CategoryCode = laneEvent.CategoryCode;
            this.AuctionDeposit = laneEvent.AuctionDeposit;
            this.TotalItem = laneEvent.TotalItem;
            this.AuctionLaneDesc = laneEvent.AuctionLaneDesc;
            this.AuctionTime = laneEvent.AuctionTime;
            this.Active = laneEvent.Active;
            this.CurrentLotNo = 0;
        }
        #endregion Public Methods

        /// <summary>
        /// True once a lot message has set a non-zero lot number.
        /// </summary>
        public bool IsItemEntered
        {
            get
            {
                return this.CurrentLotNo != 0;
            }
        }

        

        #region Clone
        /// <summary>
        /// MemberwiseClone also copies the event backing fields, so the copy has the same
        /// subscribers. The IRC handlers, however, stay bound to the original instance.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }
        #endregion Clone

        public string BidNo
        {
            get { return bidNo; }
            set
            {
                bidNo = value;
                OnPropertyChanged("BidNo");
            }
        }

        /// <summary>
        /// Reading this property also sets the navigation bar title as a side effect. Site must be
        /// set before it is read.
        /// </summary>
        public string SiteLane
        {
            get
            {
                var siteLaneText = this.Site.AuctionSiteDesc + " - " + this.AuctionLaneDesc;
                NavBarDetail.Title = siteLaneText;
                return this.Site.AuctionSiteDesc + " - " + this.AuctionLaneDesc;
            }
        }
        private string bidNo;

        private String announcementText;

        /// <summary>
        /// Every set raises the property change, but OnStateChanged is raised only for non-empty
        /// text.
        /// </summary>
        public String AnnouncementText
        {
            get { return this.announcementText; }
            set
            {
                this.announcementText = value;
                OnPropertyChanged("AnnouncementText");
                if (!string.IsNullOrEmpty(this.AnnouncementText))
                {
                    if (OnStateChanged != null) OnStateChanged(this, new EventArgs());
                }
            }
        }

        #region Platform Quoting Button Lable

        /// <summary>
        /// SetBtnQuotingLabel writes this public field directly and then raises the change itself.
        /// </summary>
        public string btnQuotingLabel = "";

        /// <summary>
        /// The getter removes the commas from the stored field itself and then formats it again if
        /// it parses as an int. For example, "1,500" is stored as "1500" and shown as "1,500". Text
        /// that does not parse, or a number outside the int range, is returned without its commas.
        /// </summary>
        public string BtnQuotingLabel
        {
            get
            {
                if (!string.IsNullOrEmpty(this.btnQuotingLabel))
                {
                    this.btnQuotingLabel = this.btnQuotingLabel.ToString().Replace(",", "");

                    int parsedAmount;
                    int? amount = (int.TryParse(this.btnQuotingLabel.ToString(), out parsedAmount)) ? parsedAmount : (int?)null;
                    if (amount != null)
                    {
                        return string.Format("{0:#,###}", amount);
                    }
                }

                return this.btnQuotingLabel;
            }
            set {
                this.btnQuotingLabel = value;
                OnPropertyChanged("BtnQuotingLabel");
            }
        }

        /// <summary>
        /// A non-empty text is used as given. An empty text picks a default label that depends on
        /// whether the user is a seller. The lot-detail worker calls this with an empty text
        /// whenever a new lot starts.
        /// </summary>
        public void SetBtnQuotingLabel(string text = "")
        {
            if (!string.IsNullOrEmpty(text))
            {
                this.btnQuotingLabel = text;
            }
            else if (ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.IsSeller)
            {
                this.btnQuotingLabel = "กดเพื่ออนุมัติราคา";
            }
            else
            {
                this.btnQuotingLabel = "กดเพื่อเสนอราคา";
            }
            OnPropertyChanged("BtnQuotingLabel");
        }




        #endregion
    }
}
