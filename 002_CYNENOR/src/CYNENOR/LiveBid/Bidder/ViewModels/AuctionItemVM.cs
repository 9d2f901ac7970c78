/*
 * Holds one auction lot as bindable state for the bidder screens. Initialize copies an AuctionItem
 * model field by field, DummyItem fills the same fields with zeros and "-" placeholders, and
 * SetIsProxyBidChk derives IsProxyBid by comparing a current price with the stored ProxyPrice. The
 * lot's goods live in Good, which neither Initialize nor DummyItem sets, so Good must be assigned
 * before prepareImage turns its images into the ProductDetailImages collection. Every setter
 * stores its value and calls OnPropertyChanged with the property name without an equality check,
 * so assigning an equal value still notifies.
 */
using CYNENOR.LiveBid.Models;
using Microsoft.Practices.Unity;
using System;
using System.Collections.ObjectModel;
using Xamarin.Forms;

namespace CYNENOR.LiveBid.Bidder.ViewModels
{
    public class AuctionItemVM : ViewModelBase
    {
        /// <summary>
        /// Written together with IsFavoriteToggle by Initialize and DummyItem, so after either call
        /// the two flags hold the same value.
        /// </summary>
        private bool isFavorite;

        /// <summary>
        /// Initialize does not copy this from the model; only DummyItem and SetIsProxyBidChk write
        /// it here, so it keeps its last value across Initialize calls.
        /// </summary>
        private bool isProxyBid;

        /// <summary>
        /// Null until prepareImage or the public setter assigns it.
        /// </summary>
        private ObservableCollection<PELROBEX.DTO.DTOs.ProductDetailImageDTO> productDetailImages;

        public bool IsFavorite
        {
            get { return isFavorite; }
            set
            {

                isFavorite = value;
                OnPropertyChanged("IsFavorite");
            }
        }

        public bool IsProxyBid
        {
            get { return isProxyBid; }
            set
            {

                isProxyBid = value;
                OnPropertyChanged("IsProxyBid");
            }
        }

        /// <summary>
        /// The setter raises a change notification, so a binding sees a swapped collection;
        /// prepareImage keeps one instance alive once it has been
        /// created.
        /// </summary>
        public ObservableCollection<PELROBEX.DTO.DTOs.ProductDetailImageDTO> ProductDetailImages
        {
            get { return productDetailImages; }
            set
            {
                productDetailImages = value;
                OnPropertyChanged("ProductDetailImages");
            }
        }

        /// <summary>
        /// Rebuilds ProductDetailImages from Good.Images, reusing the existing collection when
        /// there is one so bound views receive Clear and Add notifications instead of a new
        /// instance. Each image path is passed to the Uri constructor, so a path that is not an
        /// absolute URI throws and leaves only the images added before it.
        /// </summary>
        public void prepareImage()
        {
            if (ProductDetailImages == null)
            {
                ProductDetailImages = new ObservableCollection<PELROBEX.DTO.DTOs.ProductDetailImageDTO>();
            }
            else
            {
                ProductDetailImages.Clear();
            }

            // Both null checks let the method run before Good is assigned; in that case the
            // collection is simply left empty instead of throwing.
            if (Good != null && Good.Images != null)
            {
                foreach (var item in Good.Images)
                {
                    // Each image becomes a UriImageSource with caching on and a one-hour validity,
                    // so the same image requested again within an hour can come from the
                    // Xamarin.Forms image cache.
                    ProductDetailImages.Add(new PELROBEX.DTO.DTOs.ProductDetailImageDTO { ProductImage = new UriImageSource { Uri = new Uri(item.FullPath), CachingEnabled = true, CacheValidity = TimeSpan.FromHours(1) } });
                }
            }
        }

        private IUnityContainer container;

        /// <summary>
        /// Only stores the container; all lot fields keep their default values until Initialize or
        /// DummyItem runs.
        /// </summary>
        public AuctionItemVM(IUnityContainer container)
        {
            this.container = container;
        }

        private long auctionItemID;
        public long AuctionItemID
        {
            get { return auctionItemID; }
            set
            {
                auctionItemID = value;
                OnPropertyChanged("AuctionItemID");
            }
        }

        private long auctionEventLaneID;
        public long AuctionEventLaneID
        {
            get { return auctionEventLaneID; }
            set
            {
                auctionEventLaneID = value;
                OnPropertyChanged("AuctionEventLaneID");
            }
        }

        private int lotNo;
        public int LotNo
        {
            get { return lotNo; }
            set
            {
                lotNo = value;
                OnPropertyChanged("LotNo");
            }
        }

        private string itemCode;
        public string ItemCode
        {
            get { return itemCode; }
            set
            {
                itemCode = value;
                OnPropertyChanged("ItemCode");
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

        private string itemAuctionStatus;
        public string ItemAuctionStatus
        {
            get { return itemAuctionStatus; }
            set
            {
                itemAuctionStatus = value;
                OnPropertyChanged("ItemAuctionStatus");
            }
        }

        private double openingPrice;
        public double OpeningPrice
        {
            get { return openingPrice; }
            set
            {
                openingPrice = value;
                OnPropertyChanged("OpeningPrice");
            }
        }

        private double minimunPrice;
        public double MinimunPrice
        {
            get { return minimunPrice; }
            set
            {
                minimunPrice = value;
                OnPropertyChanged("MinimunPrice");
            }
        }

        private double buyerPrice;

        private double soldPrice;
        public double SoldPrice
        {
            get { return soldPrice; }
            set
            {
                soldPrice = value;
                OnPropertyChanged("SoldPrice");
            }
        }

        private string soldToBuyerCode;
        public string SoldToBuyerCode
        {
            get { return soldToBuyerCode; }
            set
            {
                soldToBuyerCode = value;
                OnPropertyChanged("SoldToBuyerCode");
            }
        }

        private string soldToUserCode;
        public string SoldToUserCode
        {
            get { return soldToUserCode; }
            set
            {
                soldToUserCode = value;
                OnPropertyChanged("SoldToUserCode");
            }
        }

        private bool isLiveBidItem;
        public bool IsLiveBidItem
        {
            get { return isLiveBidItem; }
            set
            {
                isLiveBidItem = value;
                OnPropertyChanged("IsLiveBidItem");
            }
        }

        private bool isProxyBidItem;
        public bool IsProxyBidItem
        {
            get { return isProxyBidItem; }
            set
            {
                isProxyBidItem = value;
                OnPropertyChanged("IsProxyBidItem");
            }
        }

        private bool isReservedItem;
        public bool IsReservedItem
        {
            get { return isReservedItem; }
            set
            {
                isReservedItem = value;
                OnPropertyChanged("IsReservedItem");
            }
        }

        private string reservedItemDesc;
        public string ReservedItemDesc
        {
            get { return reservedItemDesc; }
            set
            {
                reservedItemDesc = value;
                OnPropertyChanged("ReservedItemDesc");
            }
        }

        private string reservedItemRemark;
        public string ReservedItemRemark
        {
            get { return reservedItemRemark; }
            set
            {
                reservedItemRemark = value;
                OnPropertyChanged("ReservedItemRemark");
            }
        }

        private string reservedSellerCode;
        public string ReservedSellerCode
        {
            get { return reservedSellerCode; }
            set
            {
                reservedSellerCode = value;
                OnPropertyChanged("ReservedSellerCode");
            }
        }

        private bool isApprovedFromSeller;
        public bool IsApprovedFromSeller
        {
            get { return isApprovedFromSeller; }
            set
            {
                isApprovedFromSeller = value;
                OnPropertyChanged("IsApprovedFromSeller");
            }
        }

        private bool isInAuctionCatalog;
        public bool IsInAuctionCatalog
        {
            get { return isInAuctionCatalog; }
            set
            {
                isInAuctionCatalog = value;
                OnPropertyChanged("IsInAuctionCatalog");
            }
        }

        private long auctionCatalogID;
        public long AuctionCatalogID
        {
            get { return auctionCatalogID; }
            set
            {
                auctionCatalogID = value;
                OnPropertyChanged("AuctionCatalogID");
            }
        }

        private bool isLockedLotNo;
        public bool IsLockedLotNo
        {
            get { return isLockedLotNo; }
            set
            {
                isLockedLotNo = value;
                OnPropertyChanged("IsLockedLotNo");
            }
        }

        private bool isFavoriteToggle;
        public bool IsFavoriteToggle
        {
            get { return isFavoriteToggle; }
            set
            {
                isFavoriteToggle = value;
                OnPropertyChanged("IsFavoriteToggle");
            }
        }

        /// <summary>
        /// Initialize copies this only for favourite lots and DummyItem resets it to 0.
        /// </summary>
        private long favouriteItemID;
        public long FavouriteItemID
        {
            get { return favouriteItemID; }
            set
            {
                favouriteItemID = value;
                OnPropertyChanged("FavouriteItemID");
            }
        }

        private long proxyItemId;
        public long ProxyItemId
        {
            get { return proxyItemId; }
            set
            {
                proxyItemId = value;
                OnPropertyChanged("ProxyItemId");
            }
        }

        /// <summary>
        /// Threshold read by SetIsProxyBidChk; Initialize sets it to 0 for a lot without a proxy
        /// bid.
        /// </summary>
        private double proxyPrice;
        public double ProxyPrice
        {
            get { return proxyPrice; }
            set
            {
                proxyPrice = value;
                OnPropertyChanged("ProxyPrice");
            }
        }

        /// <summary>
        /// Source of the images for prepareImage; callers set it separately from Initialize.
        /// </summary>
        private GoodsVM good;
        public GoodsVM Good
        {
            get { return good; }
            set
            {
                good = value;
                OnPropertyChanged("Good");
            }
        }

        /// <summary>
        /// Copies the lot fields from the model through the setters, so each assignment raises its
        /// own change notification. Favourite and proxy fields depend on the model's flags,
        /// IsProxyBid is left as it was, and Good and ProductDetailImages are not touched. A null
        /// item throws a NullReferenceException on the first read.
        /// </summary>
        public void Initialize(AuctionItem item)
        {
            AuctionCatalogID = item.AuctionCatalogID;
            AuctionEventLaneID = item.AuctionEventLaneID;
            AuctionItemID = item.AuctionItemID;
            CompanyCode = item.CompanyCode;
            IsApprovedFromSeller = item.IsApprovedFromSeller;
            if (item.IsFavorite)
            {
                IsFavorite = true;
                IsFavoriteToggle = true;
                FavouriteItemID = item.FavouriteItemID;
            }
            else
            {
                // Only the two flags are cleared here; FavouriteItemID keeps whatever it held
                // before, for example an id from a previously loaded lot.
                IsFavoriteToggle = false;
                IsFavorite = false;
            }

            // Likewise, the proxy id and price are copied only when the lot has a proxy bid, and
            // are reset to zero when it has none.
            if (item.IsProxyBid)
            {
                ProxyItemId = item.ProxyItemId;
                ProxyPrice = item.ProxyPrice;
            }
            else
            {
                ProxyItemId = 0;
                ProxyPrice = 0;
            }

            // The remaining fields are copied as they are, with no checks on their values.
            IsInAuctionCatalog = item.IsInAuctionCatalog;
            IsLiveBidItem = item.IsLiveBidItem;
            IsLockedLotNo = item.IsLockedLotNo;
            IsProxyBidItem = item.IsProxyBidItem;
            IsReservedItem = item.IsReservedItem;
            ItemAuctionStatus = item.ItemAuctionStatus;
            ItemCode = item.ItemCode;
            LotNo = item.LotNo;
            MinimunPrice = item.MinimunPrice;
            OpeningPrice = item.OpeningPrice;
            ReservedItemDesc = item.ReservedItemDesc;
            ReservedItemRemark = item.ReservedItemRemark;
            ReservedSellerCode = item.ReservedSellerCode;
            SoldPrice = item.SoldPrice;
            SoldToBuyerCode = item.SoldToBuyerCode;
            SoldToUserCode = item.SoldToUserCode;
        }

        /// <summary>
        /// Puts the view model into a placeholder state: numbers become 0, booleans false and text
        /// fields "-", so text bindings show a dash. Unlike Initialize it also clears IsProxyBid,
        /// while Good and ProductDetailImages keep their current values.
        /// </summary>
        public void DummyItem()
        {
            AuctionCatalogID = 0;
            AuctionEventLaneID = 0;
            AuctionItemID = 0;
            CompanyCode = "-";
            IsApprovedFromSeller = false;
            IsFavorite = false;
            IsFavoriteToggle = false;
            FavouriteItemID = 0;
            ProxyItemId = 0;
            ProxyPrice = 0;
            IsInAuctionCatalog = false;
            IsLiveBidItem = false;
            IsLockedLotNo = false;
            IsProxyBidItem = false;
            IsReservedItem = false;
            ItemAuctionStatus = "-";
            ItemCode = "-";
            LotNo = 0;
            MinimunPrice = 0;
            OpeningPrice = 0;
            ReservedItemDesc = "-";
            ReservedItemRemark = "-";
            ReservedSellerCode = "-";
            SoldPrice = 0;
            SoldToBuyerCode = "-";
            SoldToUserCode = "-";
            IsProxyBid = false;
        }

        /// <summary>
        /// Sets IsProxyBid to true only when currentPrice is non-zero and not above ProxyPrice.
        /// With ProxyPrice 500, a current price of 450 or 500 gives true, 550 gives false, and 0
        /// gives false whatever ProxyPrice holds. After Initialize of a lot with no proxy bid
        /// ProxyPrice is 0, so any positive current price gives false.
        /// </summary>
        public void SetIsProxyBidChk(double currentPrice)
        {
            // Without this branch a zero price against a ProxyPrice of 0 would pass the 0 <= 0
            // comparison and set the flag to true.
            if (currentPrice != 0)
            {
                if (currentPrice <= ProxyPrice)
                {
                    IsProxyBid = true;
                }
                else
                {
                    IsProxyBid = false;
                }
            }
            else
            {
                IsProxyBid = false;
            }
        }
    }
}
