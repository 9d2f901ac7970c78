/*
 * Logs a user in, connects the app to the live-bid IRC server, and keeps a shared list of items
 * currently being auctioned. connectToIrcServer registers a fresh LiveBidIrcClient in the Unity
 * container, calls connect to configure and start it, then waits for a login-success message
 * before listening for auction info and joining the channel. Failures and disconnects surface
 * through displayprompt, while reconnectIrc refreshes the user token, rechecks through
 * ForceConnectToIRC whether the user is already on IRC, and either reconnects or sends the user to
 * the account page and logs out. Incoming auction info messages are enriched on a background
 * worker and then added to or removed from ItemAuctioning under a lock.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.Practices.Unity;
using CYNENOR.LiveBid.Models;
using CYNENOR.LiveBid.Bidder.Contract;
using CYNENOR.LiveBid.Bidder.Contract.Criteria;
using CYNENOR.LiveBid.Bidder.Utils;
using CYNENOR.LiveBid.Bidder_Shared_.Utils;
using CYNENOR.LiveBid.Core;
using CYNENOR.LiveBid.Criteria;
using CYNENOR.LiveBid.IrcClient;
using CYNENOR.LiveBid.Mobile.Adapter;
using CYNENOR.LiveBid.Mobile.Service;
using ALRATO.Security;
using Acr.UserDialogs;
using Xamarin.Forms;
using XLabs.Ioc;
using XLabs.Forms.Mvvm;
using ALM.Views;
using ALM.ViewModels;

namespace CYNENOR.LiveBid.Bidder.ViewModels
{
    public class MainViewModel : ViewModelBase
    {
        public int ReConnectionCount { get; set; }
        /// <summary>
        /// Raised with null arguments on a login timeout, on the client's disconnect event, and
        /// from reconnectIrc's catch.
        /// </summary>
        public EventHandler displayprompt;
        /// <summary>
        /// Raised after the login-success message arrives, before the channel is joined.
        /// </summary>
        public EventHandler OnIrcConnectSuccess;
        /// <summary>
        /// Raised on the background task as the first step of connectToIrcServer.
        /// </summary>
        public EventHandler OnIrcConnecting;
        public EventHandler OnClearPane;
        /// <summary>
        /// Awaited when the server reports the user already on IRC; the handler decides whether to
        /// proceed by setting Result on the passed BooleanEventArgs.
        /// </summary>
        public AsyncEventHandler OnUserAlreadyInIRC;
        private IUnityContainer container;
        private readonly string ObjectKey = Guid.NewGuid().ToString();

        public MainViewModel(IUnityContainer container)
        {
            this.container = container;
        }

        public LaneListingVM getLaneListingVM()
        {
            return container.Resolve<LaneListingVM>();
        }

        /// <summary>
        /// Stores the token returned by CheckUserToken in ClientAuthenticationHelper before the
        /// security profile is requested and returned.
        /// </summary>
        public SecurityProfile login(string userCode, string token, string companyCode)
        {
            IAuthenticationService service = container.Resolve<IAuthenticationService>();

            UserTokenCriteria userTokenCriteria = new UserTokenCriteria();
            userTokenCriteria.UserCode = userCode;
            userTokenCriteria.UserToken = token;
            userTokenCriteria.CompanyCode = companyCode;
            ClientAuthenticationHelper.Token = service.CheckUserToken(userTokenCriteria);

            return service.GetSecurityProfile();
        }

        /// <summary>
        /// Returns whether connecting should go ahead; with the already-in-IRC check disabled by
        /// configuration it always returns true without touching the client.
        /// </summary>
        public async Task<bool> ForceConnectToIRC(string usercode)
        {
            if (!LiveBidConfigurationCacheHolder.Configuration.IsCheckUserAlreadyInIRC)
            {
                return true;
            }

            LiveBidIrcClient liveBidIrcClient = container.Resolve<LiveBidIrcClient>();
            bool isInIrcChannel = false;
            try
            {
                // The checks short-circuit so IsConnected is only called when both the client and
                // its inner IrcClient exist, and a disposed client counts as not connected.
                if (liveBidIrcClient != null &&
                    liveBidIrcClient.IrcClient != null &&
                    liveBidIrcClient.IsConnected())
                {
                    isInIrcChannel = true;
                }
            }
            catch (ObjectDisposedException)
            {
                isInIrcChannel = false;
            }

            // Only a user the server reports as already on IRC while this client is not connected
            // goes to the prompt; every other case returns true.
            if (container.Resolve<IAuthenticationService>().UserAlreadyInIRC(usercode) && !isInIrcChannel)
            {
                // With no handler attached the connection is refused outright by returning false.
                if (OnUserAlreadyInIRC != null)
                {
                    // The loading overlay is hidden on the main thread without waiting, so the
                    // prompt raised next is not covered by it.
                    Xamarin.Forms.Device.InvokeOnMainThreadAsync(delegate
                    {
                        UserDialogs.Instance.HideLoading();
                    });
                    BooleanEventArgs args = new BooleanEventArgs();
                    await OnUserAlreadyInIRC(this, args);
                    return args.Result;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return true;
            }
        }

        public void connectToIrcServer()
        {
            Task.Run(() =>
            {

                if (OnIrcConnecting != null)
                {
                    OnIrcConnecting(this, null);
                }

                // Registering the new client replaces the container's instance, so connect and
                // every later Resolve<LiveBidIrcClient> use this one; it must happen before
                // connect runs.
                LiveBidIrcClient ircClient = new LiveBidIrcClient();
                container.RegisterInstance(ircClient);

                using (System.Threading.ManualResetEvent ircLoginSuccess =
                    new System.Threading.ManualResetEvent(false))
                {
                    LiveBidIrcClient.LiveBidMessageHandler onIrcLoginSuccess = new LiveBidIrcClient.LiveBidMessageHandler(delegate
                        (LiveBidIrcClient o, LiveBidEventArgs e)
                    {
                        ircLoginSuccess.Set();
                    });
                    // Subscribed before connecting so a login-success message arriving quickly
                    // still sets the wait handle.
                    ircClient.OnLiveBidLoginSuccessMessageReceived += onIrcLoginSuccess;

                    // A connect failure is only logged; the wait below then runs out and the
                    // timeout path reports it.
                    try
                    {
                        connect();
                    }
                    catch (Exception e)
                    {
                        LogUtil.LogError(e);
                    }
                    // Waits up to twice the configured TimeoutLimit; on timeout it unsubscribes,
                    // disconnects and raises displayprompt, and the method ends.
                    if (!ircLoginSuccess.WaitOne(LiveBidConfigurationCacheHolder.Configuration.TimeoutLimit * 2))
                    {
                        ircClient.OnLiveBidLoginSuccessMessageReceived -= onIrcLoginSuccess;
                        ircClient.Disconnect();
                        IrcClient_onIrcDisconnected(this, null);
                        return;
                    }

                    if (OnIrcConnectSuccess != null)
                    {
                        OnIrcConnectSuccess(this, null);
                    }
                    // Auction info is only listened to after a successful login.
                    ircClient.OnAuctionInfoMessageReceived += ircClient_OnAuctionInfoMessageReceived;

                    // Joining the channel runs on its own worker so the connecting task can finish
                    // without waiting for it.
                    FSBackgroundWorker worker = new FSBackgroundWorker();
                    worker.DoWork += delegate (object s, System.ComponentModel.DoWorkEventArgs e)
                    {
                        ircClient.Join(LiveBidIrcClient.ChannelName);
                    };
                    worker.RunWorkerAsync();
                }
            });
        }

        /// <summary>
        /// Without a security profile nothing is configured or connected, so the wait in
        /// connectToIrcServer times out.
        /// </summary>
        private void connect()
        {
            if (ClientAuthenticationHelper.SecurityProfile != null)
            {
                // subscribe OnRequestUserTokenMessageReceived to listen to token challenge
                LiveBidIrcClient ircClient = container.Resolve<LiveBidIrcClient>();
                ircClient.onIrcDisconnected += IrcClient_onIrcDisconnected;
                ircClient.TimeoutLimitess = LiveBidConfigurationCacheHolder.Configuration.TimeoutLimit;
                ircClient.ServerAddress = LiveBidConfigurationCacheHolder.Configuration.IrcServerAddress;
                ircClient.ServerPort = LiveBidConfigurationCacheHolder.Configuration.IrcServerPort;
                // Answers the server's token challenge: non-General users reply with their user
                // code and token, General users ask to join as a guest under their user code.
                ircClient.OnRequestUserTokenMessageReceived += delegate (LiveBidIrcClient client, LiveBidEventArgs eventArgs)
                {
                    if (!ClientAuthenticationHelper.SecurityProfile.UserType.Equals(UserType.General))
                    {
                        ircClient.SendMessage(((RequestUserTokenMessage ) eventArgs.Message).SenderName, new ResponseTokenMessage()
                        {
                            UserCode = ClientAuthenticationHelper.SecurityProfile.UserCode,
                            UserToken = ClientAuthenticationHelper.SecurityProfile.UserToken
                        });
                    }
                    else
                    {
                        ircClient.SendMessage(((RequestUserTokenMessage ) eventArgs.Message).SenderName, new RequestToBeGuestMessage()
                        {
                            GuestName = ClientAuthenticationHelper.SecurityProfile.UserCode
                        });
                    }
                };

                // start connecting to IRC server
                // HACK: append connection time stamp to prevent IRC connection flooding
                System.DateTime now = System.DateTime.Now;
                // The suffix is seconds since midnight, e.g. 13:05:07 gives 13*3600+5*60+7 =
                // 47107, so the name becomes the user code followed by "||47107"; it is passed as
                // all three Connect arguments.
                TimeSpan timeStamp = new System.TimeSpan(now.Hour, now.Minute, now.Second);
                string userCode = ClientAuthenticationHelper.SecurityProfile.UserCode + "||" + timeStamp.TotalSeconds.ToString();

                ircClient.Connect(userCode, userCode, userCode);
            }
        }

        private void IrcClient_onIrcDisconnected(object sender, EventArgs e)
        {
            if (displayprompt != null)
            {
                displayprompt(this, null);
            }
        }

        /// <summary>
        /// The token is refreshed first so the token challenge reply in connect sends the new value
        /// from the security profile.
        /// </summary>
        public async Task reconnectIrc()
        {
            try
            {
                ClientAuthenticationHelper.SecurityProfile.UserToken = container.Resolve<IAuthenticationService>().generateToken();
                if (await ForceConnectToIRC(ClientAuthenticationHelper.SecurityProfile.UserCode))
                {
                    connectToIrcServer();
                }
                else
                {
                    // When the user may not connect, the current page's view model navigates to a
                    // new MyAccountPage and the page factory logs out; with no navigation page or
                    // view model nothing happens.
                    NavigationPage navigationPage = ((Xamarin.Forms.Application.Current.MainPage as MasterDetailPage).Detail as NavigationPage);
                    if (navigationPage != null)
                    {
                        ALM.ViewModels.ViewModelBase viewModel = navigationPage.CurrentPage.BindingContext as ALM.ViewModels.ViewModelBase;

                        if (viewModel != null)
                        {
                            Page logInPage =
                                new NavigationPage(ViewFactory.CreatePage<MyAccountPageViewModel, MyAccountPage>());

                            viewModel.Navigate(logInPage, true, 0, "MyAccountPage");

                            Resolver.Resolve<ILiveBidPageFactory>().LogOut();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                displayprompt(this, null);
            }
        }

        /// <summary>
        /// Decides from the current list whether the message removes an item, adds one, or does
        /// nothing, and applies that change on a background worker's completion.
        /// </summary>
        private void ircClient_OnAuctionInfoMessageReceived(LiveBidIrcClient ircClient, LiveBidEventArgs eventArgs)
        {
            try
            {
                AuctionInfoMessage message = eventArgs.Message as AuctionInfoMessage;
                bool isRemove;
                AuctionInfoMessage item;
                lock (ItemAuctioning)
                {
                    item = ItemAuctioning.FirstOrDefault(f => f.AuctionItemID == message.AuctionItemID);
                }
                // A MainStatus equal to the integer text of Closing or Sold marks the item as
                // closing.
                bool isClosing = message.MainStatus == Convert.ToString((int)AuctionItemStatus.Closing)
                                 || message.MainStatus == Convert.ToString((int)AuctionItemStatus.Sold);
                // A known item is removed once closing; an unknown item is added only while open
                // and only when the user is a seller.
                isRemove = item != null && isClosing;
                bool isAdd = item == null && !isClosing
                    && ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.IsSeller;
                FSBackgroundWorker worker = new FSBackgroundWorker();
                worker.DoWork += delegate (object sender, System.ComponentModel.DoWorkEventArgs e)
                {
                    try
                    {
                        if (isAdd)
                        {
                            AuctionItem auctionItem = container.Resolve<IAuctionItemService>().GetAuctionItemByID(message.AuctionItemID);
                            // An add is dropped if the item cannot be fetched; isAdd is a captured
                            // variable, so the completion handler sees the change.
                            if (auctionItem != null)
                            {
                                Goods goods = container.Resolve<IGoodsService>()
                                                        .GetGoods(new GoodsCriteria()
                                                        {
                                                            ItemCode = auctionItem.ItemCode
                                                        });
                                if (goods != null)
                                {
                                    message.SellerCode = goods.SellerCode;
                                }
                                LaneEventCriteria criteria = new LaneEventCriteria()
                                {
                                    AuctionEventID = auctionItem.AuctionEventID.ToString(),
                                    AuctionEventLaneCode = auctionItem.AuctionEventLaneCode.ToString()
                                };
                                Event eventModel = container.Resolve<IEventService>().GetEvent(criteria);
                                LaneEvent laneEvent = container.Resolve<ILaneEventService>().GetLaneEvent(criteria);
                                if (laneEvent != null)
                                {
                                    // For example site "North", lane "Lane 3" and lot 12 give
                                    // "North - Lane 3 Lot No. 12".
                                    string siteName = $"{eventModel.AuctionSiteDesc} - {laneEvent.AuctionLaneDesc} Lot No. {auctionItem.LotNo}";
                                    message.SiteName = siteName;
                                }
                            }
                            else
                            {
                                isAdd = false;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        LogUtil.LogError(ex.ToString(), "");
                        throw ex;
                    }
                };

                // If DoWork failed, the error is logged and ItemAuctioning is left unchanged.
                worker.RunWorkerCompleted += delegate (object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
                {
                    if (e.Error != null)
                    {
                        LogUtil.LogError(e.Error);
                        return;
                    }
                    lock (ItemAuctioning)
                    {
                        if (isRemove)
                        {
                            ItemAuctioning.Remove(item);
                            OnItemAuctioning?.Invoke(null, null);
                        }
                        else if (isAdd && !ItemAuctioning.Any(f => f.AuctionItemID == message.AuctionItemID))
                        {
                            ItemAuctioning.Add(message);
                            OnItemAuctioning?.Invoke(null, null);
                        }
                    }
                };

                // The worker is started from the main thread.
                Device.BeginInvokeOnMainThread(() =>
                {
                    worker.RunWorkerAsync();
                });
            }
            catch (Exception ex)
            {
                LogUtil.LogError(ex.ToString(), "");
                throw ex;
            }
        }

        /// <summary>
        /// Raised with null sender and arguments after each add to or removal from ItemAuctioning.
        /// </summary>
        public EventHandler OnItemAuctioning;

        /// <summary>
        /// Items currently being auctioned; the auction info handler locks on this list itself
        /// around every read and change.
        /// </summary>
        public List<AuctionInfoMessage> ItemAuctioning = new List<AuctionInfoMessage>();
    }
}
