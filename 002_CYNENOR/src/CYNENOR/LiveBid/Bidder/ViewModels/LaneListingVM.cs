/*
 * Backs the lane selection screen: it builds a dropdown of today's auction events and fills
 * LaneEvents with one LaneVM per lane of the chosen event. prepareLaneList puts an empty-valued
 * placeholder first, and loadLaneEvent treats an empty event id as a request to clear the lanes,
 * so picking the placeholder empties the list. Lane data is fetched on a background worker and
 * swapped in as a whole new collection. The rest are thin wrappers that resolve event, lane-event
 * and IRC services from the Unity container on each call.
 */
using Microsoft.Practices.Unity;
using CYNENOR.LiveBid.Bidder.Contract;
using CYNENOR.LiveBid.Bidder.Utils;
using CYNENOR.LiveBid.Core;
using CYNENOR.LiveBid.Criteria;
using CYNENOR.LiveBid.IrcClient;
using CYNENOR.LiveBid.Models;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using CYNENOR.LiveBid.Mobile.Constants;
using PRINETOR.Xamarin.DTOs;
using Xamarin.Forms;

namespace CYNENOR.LiveBid.Bidder.ViewModels
{
    public class LaneListingVM : ViewModelBase
    {
        private IUnityContainer container;
        private Event eventSelectedItem;
        public Event EventSelectedItem
        {
            get { return eventSelectedItem; }
            set { eventSelectedItem = value; }
        }

        private ObservableCollection<LaneVM> laneEvents;
        /// <summary>
        /// The getter creates an empty collection on first read, so callers never get null through
        /// it; the setter raises a change notification.
        /// </summary>
        public ObservableCollection<LaneVM> LaneEvents
        {
            get
            {
                if (laneEvents == null)
                {
                    laneEvents = new ObservableCollection<LaneVM>();
                }
                return laneEvents;
            }
            set
            {
                laneEvents = value;
                OnPropertyChanged("LaneEvents");
            }
        }

        /// <summary>
        /// Sets a nav bar that shows only the title and back button, with the burger, icon and
        /// navbar title/subtitle hidden.
        /// </summary>
        public LaneListingVM(IUnityContainer container)
        {
            this.container = container;
            this.NavBarDetail.Title = "เลือกเลนประมูล";
            this.NavBarDetail.IsShowNavbarTitle = false;
            this.NavBarDetail.IsShowNavbarSubTitle = false;
            this.NavBarDetail.IsShowTitle = true;
            this.NavBarDetail.IsShowBack = true;
            this.NavBarDetail.IsShowBurger = false;
            this.NavBarDetail.IsShowIcon = false;
        }

        public List<Event> FindToDayEvent()
        {
            IEventService service = container.Resolve<IEventService>();
            return service.FindTodayEventMobile(string.Empty);
        }

        private List<LaneEvent> FindLaneEvent(string siteId)
        {
            ILaneEventService service = container.Resolve<ILaneEventService>();
            return service.FindLaneEvent(siteId);
        }

        private string[] monthList = new string[]{"","มกราคม","กุมภาพันธ์","มีนาคม","เมษายน","พฤษภาคม"
                        ,"มิถุนายน","กรกฎาคม","สิงหาคม","กันยายน","ตุลาคม","พฤศจิกายน","ธันวาคม"};

        /// <summary>
        /// A null id is not equal to string.Empty, so it takes the fetch branch and is passed to
        /// FindLaneEventMobile.
        /// </summary>
        public void loadLaneEvent(string auctionEventId, ContentPage view)
        {

            if (auctionEventId != string.Empty)
            {
                var worker = new FSBackgroundWorker(view);
                // The lanes are built in a fresh collection and assigned in one step, so the bound
                // view gets one LaneEvents change rather than one per added lane.
                worker.DoWork += (s, e) =>
                {
                    List<LaneEventMobile> laneEvents = container.Resolve<ILaneEventService>().FindLaneEventMobile(auctionEventId);
                    ObservableCollection<LaneVM> laneEventsVM = new ObservableCollection<LaneVM>();
                    laneEventsVM.Clear();
                    foreach (var lane in laneEvents)
                    {
                        laneEventsVM.Add(new LaneVM { LaneEvent = lane });
                    }
                    LaneEvents = laneEventsVM;
                    
                };
                worker.RunWorkerAsync();
            } else {
                if (LaneEvents == null)
                {
                    LaneEvents = new ObservableCollection<LaneVM>();
                }
                // An empty id clears the current lanes in place and raises the change explicitly.
                LaneEvents.Clear();
                OnPropertyChanged("LaneEvents");
            }

        }

        /// <summary>
        /// Rebuilt on every read from the current clock, formatted as two-digit day, full month
        /// name and four-digit year in the current culture, e.g. day 5 gives "05" followed by the
        /// month name.
        /// </summary>
        public string HeaderText
        {
            get
            {
                var date = DateTime.Now;
                return TranslationUtils.getTranslation("LBLaneListingHeader") + " " + date.ToString("dd MMMM yyyy", CultureInfo.CurrentCulture);
            }
        }

        private IList<ListItem> todayEventList;
        public IList<ListItem> TodayEventList
        {
            get
            {
                return todayEventList;
            }
            set
            {
                todayEventList = value;
            }
        }

        /// <summary>
        /// Returns the raw event list while also rebuilding TodayEventList: a placeholder with an
        /// empty Value first, then one item per event with the site description as Text and the
        /// event id as Value.
        /// </summary>
        public List<Event> prepareLaneList()
        {
            List<Event> EventList = FindToDayEvent();

            /* prepare event - lane dropdown list */
            TodayEventList = new List<ListItem>();
            ListItem listItem = new ListItem();
            listItem.Text = TranslationUtils.getTranslation("LBPleaseSelectLane");
            listItem.Value = string.Empty;
            TodayEventList.Add(listItem);
            foreach (Event evt in EventList)
            {
                ListItem item = new ListItem();
                item.Text = evt.AuctionSiteDesc;
                item.Value = evt.AuctionEventId.ToString();
                TodayEventList.Add(item);
            }
            // The TodayEventList setter raises no notification, so the change is raised once here
            // after the list is fully filled.
            OnPropertyChanged("TodayEventList");

            return EventList;
        }

        /// <summary>
        /// Resolves whatever LiveBidIrcClient the container holds at call time;
        /// MainViewModel.connectToIrcServer registers a new instance on each connect.
        /// </summary>
        public bool isIRCConnected()
        {
            return container.Resolve<LiveBidIrcClient>().IsConnected();
        }

        public void joinIRCChannel(string channelName)
        {
            container.Resolve<LiveBidIrcClient>().Join(channelName);
        }

        public Event getEvent(LaneEventCriteria laneEventCriteria)
        {
            IEventService service = container.Resolve<IEventService>();
            return service.GetEvent(laneEventCriteria);
        }

        /// <summary>
        /// Reads the user code from the static security profile, so a profile must already be set
        /// or this throws.
        /// </summary>
        public string GetBidNoByEventId(long auctionEventId)
        {
            IEventService service = container.Resolve<IEventService>();
            return service.GetBidNoByEventId(auctionEventId, ALRATO.Security.ClientAuthenticationHelper.SecurityProfile.UserCode);
        }
        public LaneEvent GetLaneEvent(LaneEventCriteria laneEventCriteria)
        {
            ILaneEventService service = container.Resolve<ILaneEventService>();
            return service.GetLaneEvent(laneEventCriteria);
        }

    }
}
