/*
 * Holds the lanes the user has joined twice: as a list bound by the summary page, newest first,
 * and as a dictionary keyed by IRC channel name. Adding a lane joins its channel on a background
 * task and raises OnJoiningChannel and OnJoiningChannelFinish around that work. Removing one
 * leaves the channel on a background worker and drops the lane from both collections at once.
 * initIRCConnection logs in through the resolved MainViewModel before it connects.
 */
using Microsoft.Practices.Unity;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Collections.ObjectModel;
using CYNENOR.LiveBid.Bidder.ViewModels;
using Xamarin.Forms;

namespace CYNENOR.LiveBid.Mobile.ViewModels
{
    public class EventSummaryVM : ViewModelBase
    {
        public int CountJoiningChannelLoading = 0;
        public EventHandler OnJoiningChannel;
        public EventHandler OnJoiningChannelFinish;

        IUnityContainer container;
        private ObservableCollection<LaneEventVM> laneEventVMs;

        public Dictionary<string, LaneEventVM> JoinedLaneEvents { get; set; }

        public EventSummaryVM(IUnityContainer container)
        {
            this.container = container;

            JoinedLaneEvents = new Dictionary<string, LaneEventVM>();
            NavBarDetail.Title = "LIVE BID";
            NavBarDetail.IsShowNavbarTitle = false;
            NavBarDetail.IsShowNavbarSubTitle = false;
            NavBarDetail.IsShowTitle = true;
            NavBarDetail.IsShowBack = false;
            NavBarDetail.IsShowBurger = true;
            NavBarDetail.IsShowIcon = false;
        }

        public ObservableCollection<LaneEventVM> LaneEventVMs
        {
            get => laneEventVMs;
            set
            {
                laneEventVMs = value;
                OnPropertyChanged("LaneEventVMs");
            }
        }

        /// <summary>
        /// Returns at once, and the join and list update finish later on a pool thread. A
        /// LiveBidIrcException becomes a five-second error toast, and the property change and
        /// finish event are raised both after a success and after that exception.
        /// </summary>
        public void addLaneEventVM(string channelName, LaneEventVM laneEventVM)
        {
            Task.Run(() => {

                if (OnJoiningChannel != null)
                    OnJoiningChannel(this, null);

                try
                {
                    if (laneEventVMs == null)
                    {
                        // The field is set without notifying; the LaneEventVMs change raised after
                        // the join tells the page about the new list.
                        laneEventVMs = new ObservableCollection<LaneEventVM>();
                    }

                    var ircClient = container.Resolve<IrcClient.LiveBidIrcClient>();

                    ircClient.Join(channelName);



                    // The page binds the list, so both lists change on the main thread, one call at
                    // a time. A lane that another call has listed meanwhile, e.g. after a second tap,
                    // is not listed again.
                    Device.InvokeOnMainThreadAsync(() =>
                    {
                        if (JoinedLaneEvents.ContainsKey(channelName))
                            return;
                        JoinedLaneEvents.Add(channelName, laneEventVM);



                        laneEventVMs.Insert(0, laneEventVM);
                    }).Wait();

                }
                catch (IrcClient.LiveBidIrcException ex)
                {
                    DependencyService.Get<PRINETOR.Xamarin.IToastNotificator>().Notify(PRINETOR.Xamarin.ToastNotificationType.Error, "Error", ex.Message, System.TimeSpan.FromSeconds(5.0), this, true);
                    
                }
               
                OnPropertyChanged("LaneEventVMs");

                if (OnJoiningChannelFinish != null)
                    OnJoiningChannelFinish(this, null);
            });
            
        }

        public void removeLaneEventVM(LaneEventVM laneEventVM)
        {
            if (laneEventVMs == null)
            {
                laneEventVMs = new ObservableCollection<LaneEventVM>();
            }

            try
            {
                laneEventVM.DeIntilized();
                // The key is rebuilt as event ID, underscore, lane code, so 15 and "A" give
                // "15_A". The dictionary entry is removed only if addLaneEventVM was given a
                // channel name of the same form.
                string channelName = laneEventVM.AuctionEventID.ToString() + "_" + laneEventVM.AuctionEventLaneCode;

                var ircClient = container.Resolve<IrcClient.LiveBidIrcClient>();

                // Leaving runs on a background worker and its errors are ignored, so the lane
                // leaves both collections without waiting for the server.
                var leaveSiteWorker = new Core.FSBackgroundWorker();
                leaveSiteWorker.DoWork += (sender, e) =>
                {
                    try
                    {
                        ircClient.Leave(channelName, string.Empty);
                    }
                    catch
                    {

                    }

                };

                leaveSiteWorker.RunWorkerAsync();

                JoinedLaneEvents.Remove(channelName);

                laneEventVMs.Remove(laneEventVM);

                OnPropertyChanged("LaneEventVMs");
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// login runs first with the user code, a freshly generated token and the company code,
        /// then ForceConnectToIRC, and the IRC server connection starts only when that returns
        /// true.
        /// </summary>
        public async Task initIRCConnection()
        {
            var mainViewModel = container.Resolve<MainViewModel>();

            var userAccount = ALM.App.UserAccount;

            mainViewModel.login(userAccount.UserCode, await ALM.App.GenerateToken(), userAccount.CompanyCode);

            bool isForceSuccess = false;
            isForceSuccess = await mainViewModel.ForceConnectToIRC(userAccount.UserCode);

            if (isForceSuccess == true)
                mainViewModel.connectToIrcServer();
        }

        /// <summary>
        /// Empties only the local collections and leaves no channels. Both are null-checked because
        /// LaneEventVMs stays null until the first add.
        /// </summary>
        public void clearLaneEvent()
        {
            if (JoinedLaneEvents != null)
                JoinedLaneEvents.Clear();
            if (LaneEventVMs != null)
                LaneEventVMs.Clear();
        }
    }
}
