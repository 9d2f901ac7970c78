/*
 * Bindable copy of an auction event: Initialize copies the event id, site code, site description
 * and company code from a Models.Event, and each setter calls OnPropertyChanged with its property
 * name.
 */
using Microsoft.Practices.Unity;

namespace CYNENOR.LiveBid.Bidder.ViewModels
{
    public class EventVM : ViewModelBase
    {
        /// <summary>
        /// Only stores the Unity container; the four fields stay at their defaults until Initialize
        /// runs.
        /// </summary>
        public EventVM(IUnityContainer container)
        {
            this.container = container;
            
        }

        private IUnityContainer container;

        private long auctionEventId;
        public long AuctionEventId
        {
            get { return auctionEventId; }
            set
            {
                auctionEventId = value;
                OnPropertyChanged("AuctionEventId");
            }
        }
        

        private string auctionSiteDesc;
        public string AuctionSiteDesc
        {
            get { return auctionSiteDesc; }
            set
            {
                auctionSiteDesc = value;
                OnPropertyChanged("AuctionSiteDesc");
            }
        }
        

        private string auctionSiteCode;
        public string AuctionSiteCode
        {
            get { return auctionSiteCode; }
            set
            {
                auctionSiteCode = value;
                OnPropertyChanged("AuctionSiteCode");
            }
        }

        private string companyCode;
        public string CompanyCode
        {
            get { return companyCode; }
            set
            {
                companyCode = value;
                OnPropertyChanged("CompanyCode");
            }
        }

        /// <summary>
        /// Assigns through the setters, so each of the four fields raises its own change
        /// notification; a null item throws on the first read.
        /// </summary>
        public void Initialize(CYNENOR.LiveBid.Models.Event item)
        {
            AuctionEventId = item.AuctionEventId;
            AuctionSiteCode = item.AuctionSiteCode;
            AuctionSiteDesc = item.AuctionSiteDesc;
            CompanyCode = item.CompanyCode;
        }

        
    }
}
