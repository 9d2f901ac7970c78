/*
 * Holds plain data records for auction lots, catalog entries and auction events. Every property
 * just reads or writes its backing field, with no validation, conversion or change notification,
 * so callers keep related values consistent themselves. AuctionItem and CatalogItem share several
 * property names, such as LotNo, ItemCode, AuctionEventLaneID, IsFavorite, TotalItem and
 * ItemAuctionStatus, but nothing here copies values between them. Event is the only type with
 * behavior: it overrides Equals and GetHashCode so that instances naming the same event, site and
 * company compare equal, which lets it serve as a key in dictionaries or hash sets.
 */
using System;

namespace CYNENOR.LiveBid.Models
{
    /// <summary>
    /// Mutable record of one lot: its identifiers, lot number, status, prices, sale outcome,
    /// reservation, catalog, favorite and proxy details. Strings start as null, and numbers and
    /// flags start at zero or false, so an ID or price that was never set cannot be told apart from
    /// a real zero.
    /// </summary>
    public class AuctionItem
    {


        /// <summary>
        /// Setters accept any value, including null or empty strings, so code that reads UserCode
        /// or the other string properties must handle null.
        /// </summary>
        private string userCode;
        public string UserCode
        {
            get { return userCode; }
            set
            {
                userCode = value;
            }
        }

        #region
        private string auctionEventID;

        public string AuctionEventID
        {
            get { return auctionEventID; }
            set
            {
                auctionEventID = value;
            }
        }


        private string auctionEventLaneCode;
        public string AuctionEventLaneCode
        {
            get { return auctionEventLaneCode; }
            set
            {
                auctionEventLaneCode = value;
            }
        }

        private long auctionItemID;
        public long AuctionItemID
        {
            get { return auctionItemID; }
            set
            {
                auctionItemID = value;
            }
        }

        private long auctionEventLaneID;
        public long AuctionEventLaneID
        {
            get { return auctionEventLaneID; }
            set
            {
                auctionEventLaneID = value;
            }
        }
        private int lotNo;
        public int LotNo
        {
            get { return lotNo; }
            set
            {
                lotNo = value;
            }
        }

        private string itemCode;

        public string ItemCode
        {
            get { return itemCode; }
            set
            {
                itemCode = value;
            }
        }

        private string companyCode;

        public string CompanyCode
        {
            get { return companyCode; }
            set
            {
                companyCode = value;
            }
        }

        /// <summary>
        /// Status is a free-form string and no set of allowed values is enforced here, so
        /// comparisons against it rely on callers using the exact same spelling and case.
        /// </summary>
        private string itemAuctionStatus;
        public string ItemAuctionStatus
        {
            get { return itemAuctionStatus; }
            set
            {
                itemAuctionStatus = value;
            }
        }

        /// <summary>
        /// Prices are stored as doubles with no range check, so negative values or NaN are kept
        /// exactly as given.
        /// </summary>
        private double openingPrice;
        public double OpeningPrice
        {
            get { return openingPrice; }
            set
            {
                openingPrice = value;
            }
        }

        private double minimunPrice;
        public double MinimunPrice
        {
            get { return minimunPrice; }
            set
            {
                minimunPrice = value;
            }
        }

        private double soldPrice;
        public double SoldPrice
        {
            get { return soldPrice; }
            set
            {
                soldPrice = value;
            }
        }

        /// <summary>
        /// SoldToBuyerCode, SoldToUserCode and SoldPrice are independent fields, and setting one
        /// never updates the others.
        /// </summary>
        private string soldToBuyerCode;
        public string SoldToBuyerCode
        {
            get { return soldToBuyerCode; }
            set
            {
                soldToBuyerCode = value;
            }
        }

        private string soldToUserCode;
        public string SoldToUserCode
        {
            get { return soldToUserCode; }
            set
            {
                soldToUserCode = value;
            }
        }

        /// <summary>
        /// The live-bid, proxy-bid and reserved flags are separate booleans with no exclusivity
        /// enforced, so any combination of them can be true at once.
        /// </summary>
        private bool isLiveBidItem;
        public bool IsLiveBidItem
        {
            get { return isLiveBidItem; }
            set
            {
                isLiveBidItem = value;
            }
        }

        private bool isProxyBidItem;
        public bool IsProxyBidItem
        {
            get { return isProxyBidItem; }
            set
            {
                isProxyBidItem = value;
            }
        }

        private bool isReservedItem;
        public bool IsReservedItem
        {
            get { return isReservedItem; }
            set
            {
                isReservedItem = value;
            }
        }

        private string reservedItemDesc;
        public string ReservedItemDesc
        {
            get { return reservedItemDesc; }
            set
            {
                reservedItemDesc = value;
            }
        }

        private string reservedItemRemark;
        public string ReservedItemRemark
        {
            get { return reservedItemRemark; }
            set
            {
                reservedItemRemark = value;
            }
        }

        private string reservedSellerCode;
        public string ReservedSellerCode
        {
            get { return reservedSellerCode; }
            set
            {
                reservedSellerCode = value;
            }
        }

        private bool isApprovedFromSeller;
        public bool IsApprovedFromSeller
        {
            get { return isApprovedFromSeller; }
            set
            {
                isApprovedFromSeller = value;
            }
        }

        private bool isInAuctionCatalog;
        public bool IsInAuctionCatalog
        {
            get { return isInAuctionCatalog; }
            set
            {
                isInAuctionCatalog = value;
            }
        }

        private long auctionCatalogID;
        public long AuctionCatalogID
        {
            get { return auctionCatalogID; }
            set
            {
                auctionCatalogID = value;
            }
        }

        private bool isLockedLotNo;
        public bool IsLockedLotNo
        {
            get { return isLockedLotNo; }
            set
            {
                isLockedLotNo = value;
            }
        }

        private bool isFavorite;
        public bool IsFavorite
        {
            get { return isFavorite; }
            set
            {
                isFavorite = value;
            }
        }

        private long favouriteItemID;
        public long FavouriteItemID
        {
            get { return favouriteItemID; }
            set
            {
                favouriteItemID = value;
            }
        }



        /// <summary>
        /// IsProxyBid and ProxyItemId are stored separately from IsProxyBidItem above, and no
        /// setter touches any other field.
        /// </summary>
        private bool isProxyBid;
        public bool IsProxyBid
        {
            get { return isProxyBid; }
            set
            {
                isProxyBid = value;
            }
        }

        private long proxyItemId;
        public long ProxyItemId
        {
            get { return proxyItemId; }
            set
            {
                proxyItemId = value;
            }
        }
        private string auctionLaneDesc;
        public string AuctionLaneDesc
        {
            get { return auctionLaneDesc; }
            set
            {
                auctionLaneDesc = value;
            }
        }
        private string auctionSiteDesc;
        public string AuctionSiteDesc
        {
            get { return auctionSiteDesc; }
            set
            {
                auctionSiteDesc = value;
            }
        }

        private double proxyPrice;
        public double ProxyPrice
        {
            get { return proxyPrice; }
            set
            {
                proxyPrice = value;
            }
        }

        /// <summary>
        /// TotalItem is a stored value, not a computed one, and nothing here keeps it in step with
        /// the size of any collection.
        /// </summary>
        private int totalItem;
        public int TotalItem
        {
            get { return totalItem; }
            set
            {
                totalItem = value;
            }
        }
        #endregion
    }


    /// <summary>
    /// Lighter record for one catalog row: lot number, brand, model and year text, favorite state
    /// and seller. Year is a string, so it sorts as text rather than as a number (for example,
    /// "999" comes after "2020").
    /// </summary>
    public class CatalogItem
    {
        private int lotNo;
        private string brandName;
        private string modelName;
        private string year;
        private long favoriteItemId;
        private string itemCode;
        private long auctionEventLaneID;
        private bool isFavorite;
        private int totalItem;
        private string itemAuctionStatus;
        private string sellerCode;

        public string ItemAuctionStatus
        {
            get { return itemAuctionStatus; }
            set
            {
                itemAuctionStatus = value;
            }
        }
        public int TotalItem
        {
            get { return totalItem; }
            set
            {
                totalItem = value;
            }
        }

        public int LotNo
        {
            get { return lotNo; }
            set
            {
                lotNo = value;
            }
        }

        public string BrandName
        {
            get { return brandName; }
            set
            {
                brandName = value;
            }
        }

        public string ModelName
        {
            get { return modelName; }
            set
            {
                modelName = value;
            }
        }

        public string Year
        {
            get { return year; }
            set
            {
                year = value;
            }
        }

        public long FavoriteItemId
        {
            get { return favoriteItemId; }
            set
            {
                favoriteItemId = value;
            }
        }

        public string ItemCode
        {
            get { return itemCode; }
            set
            {
                itemCode = value;
            }
        }

        public long AuctionEventLaneID
        {
            get { return auctionEventLaneID; }
            set
            {
                auctionEventLaneID = value;
            }
        }

        public bool IsFavorite
        {
            get { return isFavorite; }
            set
            {
                isFavorite = value;
            }
        }

        public string SellerCode
        {
            get { return sellerCode; }
            set
            {
                sellerCode = value;
            }
        }
    }

    /// <summary>
    /// Identifies one auction event at a site for a company. Equality depends only on
    /// AuctionEventId, AuctionSiteCode and CompanyCode, so two equal instances may still differ in
    /// AuctionSiteDesc and AuctionEventDate.
    /// </summary>
    public class Event
    {
        private long auctionEventId;

        public long AuctionEventId
        {
            get { return auctionEventId; }
            set
            {
                auctionEventId = value;
            }
        }

        private string auctionSiteDesc;

        public string AuctionSiteDesc
        {
            get { return auctionSiteDesc; }
            set
            {
                auctionSiteDesc = value;
            }
        }

        private string auctionSiteCode;

        public string AuctionSiteCode
        {
            get { return auctionSiteCode; }
            set
            {
                auctionSiteCode = value;
            }
        }

        private string companyCode;

        public string CompanyCode
        {
            get { return companyCode; }
            set
            {
                companyCode = value;
            }
        }

        private DateTime auctionEventDate;

        public DateTime AuctionEventDate
        {
            get { return auctionEventDate; }
            set
            {
                auctionEventDate = value;
            }
        }


        public override bool Equals(object obj)
        {
            // Event does not overload ==, so this is a reference comparison. The same instance
            // therefore always equals itself, even when its codes are null or empty.
            if (this == obj)
            {
                return true;
            }
            if (obj == null)
            {
                return false;
            }
            // This check requires the exact same runtime type, so an Event never equals an
            // instance of a subclass, in either direction.
            if (this.GetType() != obj.GetType())
            {
                return false;
            }
            bool isValid = false;
            Event param = (Event)obj;
            // Both codes must be non-empty on the argument, and they must also match this
            // instance's codes. As a result, an event whose site or company code is null or empty
            // equals only itself. String.Equals here is ordinal and case-sensitive, so "ab" and
            // "AB" differ. Example: Id 7, site "S1" and company "C1" on both sides gives true;
            // changing either side's company to "" gives false.
            if (param.AuctionEventId == this.AuctionEventId && !String.IsNullOrEmpty(param.AuctionSiteCode) && !String.IsNullOrEmpty(param.CompanyCode) && String.Equals(this.AuctionSiteCode, param.AuctionSiteCode) && String.Equals(this.CompanyCode, param.CompanyCode))
            {
                isValid = true;
            }
            return isValid;
        }

        public override int GetHashCode()
        {
            // The hash uses only AuctionEventId and CompanyCode. Equals requires both of these to
            // match, so equal events always get the same hash. AuctionSiteCode is left out, which
            // only means that events differing just by site share a hash.
            long hashCode = AuctionEventId;
            if (CompanyCode != null)
            {
                // string.GetHashCode can be negative, so the sum can end up below AuctionEventId.
                hashCode += CompanyCode.GetHashCode();

            }
            // In C# the remainder keeps the sign of the dividend, so the result lies between
            // -99999 and 99999 and Convert.ToInt32 cannot overflow. Example: Id 1234567 with a
            // null CompanyCode gives 1234567 % 100000 = 34567. Ids 5 and 100005 with the same
            // company produce the same hash.
            return Convert.ToInt32(hashCode % 100000);
        }
    }
}
