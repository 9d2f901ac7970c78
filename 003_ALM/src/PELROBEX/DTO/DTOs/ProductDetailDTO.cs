/*
 * Carries one auction item's details and turns them into labelled display strings for a
 * Xamarin.Forms view. It resolves a static ITranslate on first construction. Display properties
 * use it to build "label: value" text with a NoData fallback, and without it most return the raw
 * value. Several setters ignore the assigned value and rebuild the field from other properties, so
 * those inputs must be set first. The proxy-price setters clamp the value to MaxProxyLength digits
 * and notify UserProxyPrice. Members marked JsonIgnore are computed for display and left out of
 * JSON.
 */
using Newtonsoft.Json;
using PRINETOR.Xamarin.Controls;
using PRINETOR.Xamarin.Helpers;
using PRINETOR.Xamarin.Services;
using PRINETOR.Xamarin.Utilities;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using Xamarin.Forms;
using XLabs;
using XLabs.Ioc;
using TypeConverter = PRINETOR.Core.TypeConverter;

namespace PELROBEX.DTO.DTOs
{
    public class ProductDetailDTO : ObservableProperty
    {
        /// <summary>
        /// Static and separate from AuctionHistoryDTO's translator. Every display property checks
        /// it for null, because it stays null when the resolver was not set at construction.
        /// </summary>
        public static ITranslate Translate;
        public ProductDetailDTO()
        {
            if (Resolver.IsSet)
            {
                if (Translate == null)
                {
                    Translate = XLabs.Ioc.Resolver.Resolve<ITranslate>();
                }
            }
        }
        [JsonIgnore]
        public NotifyCascadeChange OnCascade;
        public string UserCode { get; set; }

        private ObservableCollection<ProductDetailImageDTO> productDetailImages;
        public ObservableCollection<ProductDetailImageDTO> ProductDetailImages
        {
            get
            {
                // The getter never returns null: a null backing field, including one assigned
                // through the setter, is replaced by a new empty collection on the next read.
                productDetailImages = productDetailImages ?? new ObservableCollection<ProductDetailImageDTO>();
                return productDetailImages;
            }
            set { productDetailImages = value; }
        }
        public List<InImageOptimalDTO> Images { get; set; }

        public List<string> SeqNotShow { get; set; }
        public int AuctionItemID { get; set; }

        public string CompanyCode { get; set; }
        public int CountProxyUser { get; set; }
        public string LimitTimeProxy { get; set; }
        public string LotNo { get; set; }

        /// <summary>
        /// True for any non-empty LotNo. Null and empty strings both hide it.
        /// </summary>
        public bool IsShowLotNo
        {
            get
            {
                if (String.IsNullOrEmpty(this.LotNo))
                    return false;
                else
                    return true;
            }
        }

        public string ItemCode { get; set; }
        public string CatalogStatus { get; set; }
        public string CatalogConfirmStatus { get; set; }
        public string ProductCategoryName { get; set; }
        public string ProductCategoryCode { get; set; }
        public string ProductSubCategoryCode { get; set; }
        public string ProductSubCategoryName { get; set; }
        public string BrandCode { get; set; }
        public string BrandNameEng { get; set; }
        public string ModelCode { get; set; }
        public string ModelName { get; set; }
        public string SubModelCode { get; set; }
        public string SubModelName { get; set; }
        public string ColorCode { get; set; }
        public string Color { get; set; }
        public string ManufactureYear { get; set; }
        public string GearCode { get; set; }
        public string GearName { get; set; }
        public int? CcID { get; set; }
        public string CcName { get; set; }
        public string LicensePlateNo { get; set; }
        public string AuctionLaneCode { get; set; }
        public string AuctionLaneNo { get; set; }
        public int AuctionEventLaneID { get; set; }
        public string AuctionLaneDesc { get; set; }
        public string AuctionSiteDesc { get; set; }
        public string EngineCode { get; set; }
        public string DisplayEngineCode
        {
            get
            {
                // With a translator the result is "<Engine label>: <code>", or the NoData text
                // when the code is empty. Without one, the raw EngineCode is returned and may be
                // null.
                if (!string.IsNullOrEmpty(EngineCode) && Translate != null)
                {
                    return string.Format("{0}: {1}", Translate.Get("Engine"), EngineCode);
                }
                else if (Translate != null)
                {
                    return string.Format("{0}: {1}", Translate.Get("Engine"), Translate.Get("NoData"));
                }
                else
                {
                    return EngineCode;
                }

            }
        }
        public string VinNo { get; set; }
        public string DisplayVinNo
        {
            get
            {
                // Follows the same three-way pattern as DisplayEngineCode, using the VinNo label.
                if (!string.IsNullOrEmpty(VinNo) && Translate != null)
                {
                    return string.Format("{0}: {1}", Translate.Get("VinNo"), VinNo);
                }
                else if (Translate != null)
                {
                    return string.Format("{0}: {1}", Translate.Get("VinNo"), Translate.Get("NoData"));
                }
                else
                {
                    return VinNo;
                }
            }
        }
        public string AuctionEventLaneCode { get; set; }
        private string auctionEventLaneDesc;
        public string AuctionEventLaneDesc
        {
            get { return auctionEventLaneDesc; }
            // The assigned value is ignored: the text is rebuilt from AuctionSiteDesc,
            // AuctionLaneNo and LotNo. Those must already be set when this runs. For site "A",
            // lane "3" and lot "12" it gives "A <lane text> 3 Lot# 12". If all three are empty it
            // stores "-".
            set
            {
                if (!string.IsNullOrEmpty(AuctionSiteDesc) || !string.IsNullOrEmpty(AuctionLaneNo) || !string.IsNullOrEmpty(LotNo))
                    auctionEventLaneDesc = string.Format("{0} เลนที่ {1} Lot# {2}", AuctionSiteDesc, AuctionLaneNo, LotNo);
                else
                    auctionEventLaneDesc = "-";
            }
        }
        public DateTime? AuctionEventDate { get; set; }
        public string AuctionEventLaneTime { get; set; }

        [JsonIgnore]
        public string AuctionEventLaneTimeFormat
        {
            get
            {
                // Any time-format setting other than "FD" converts to a 12-hour clock. This getter
                // splits on a comma, so a value like "14:30" comes back unchanged here.
                if (Settings.CurrentUserTimeFormat != "FD")
                {
                    if (!string.IsNullOrEmpty(this.AuctionEventLaneTime))
                    {
                        string[] Items = AuctionEventLaneTime.Split(',');
                        if (Items != null && Items.Count() == 2)
                        {
                            // The hour modulo 12 is the clock hour. Integer division by 12 gives 0
                            // for hours 0–11 and 1 for hours 12–23, and only 1 selects P.M. An
                            // unparsable hour counts as 0.
                            int hrs = (TypeConverter.ToInteger(Items[0], 0) % 12);
                            double isPM = (TypeConverter.ToInteger(Items[0], 0) / 12);
                            string timeSlot = "A.M.";
                            if (Math.Floor(isPM) == 1)
                            {
                                timeSlot = "P.M.";
                            }
                            // "14,30" becomes "02:30 P.M." An hour of 0 or 12 prints as "12", so
                            // "0,05" becomes "12:05 A.M." Any input without exactly two parts is
                            // returned as-is.
                            return (hrs == 0 ? 12.ToString() : hrs.ToString().PadLeft(2, '0')) + ":" + Items[1] + " " + timeSlot;
                        }
                    }
                }
                return this.AuctionEventLaneTime;
            }
        }


        public DateTime limitTimeAution;
        public DateTime LimitTimeAution
        {
            get { return limitTimeAution; }
            // The assigned value is ignored. The time is rebuilt from AuctionEventDate,
            // AuctionEventLaneTime and LimitTimeProxy, so all three must be set before this setter
            // is called.
            set
            {
                if (!string.IsNullOrEmpty(this.AuctionEventLaneTime))
                {
                    string[] item = this.AuctionEventLaneTime.Split(':');
                    // Takes the event day at midnight, adds the lane hour minus the whole-hour
                    // part of LimitTimeProxy, then adds the lane minutes. Lane time "14:30" with
                    // LimitTimeProxy "2.5" gives 12:30 on the event day. A null date uses
                    // DateTime's default, and a null number counts as 0.
                    if (item.Length == 2)
                        this.limitTimeAution = this.AuctionEventDate.GetValueOrDefault().Date.AddHours((TypeConverter.ToDouble(item[0]) ?? 0) - Math.Floor(TypeConverter.ToDouble(LimitTimeProxy) ?? 0)).AddMinutes(TypeConverter.ToDouble(item[1]) ?? 0);
                }
            }
        }


        private string displayAuctionEventDate;
        public string DisplayAuctionEventDate
        {
            get
            {
                // Formats as day, abbreviated month and year. The month name follows the current
                // culture, because no format provider is passed.
                if (this.AuctionEventDate.HasValue)
                {
                    return this.AuctionEventDate.Value.ToString("d MMM yyyy");
                }
                else
                {
                    if (Translate != null)
                        return Translate.Get("NoData");

                    // Reached only when there is no date and no translator. It returns the backing
                    // field, which this class never assigns, so the result is null.
                    return this.displayAuctionEventDate;
                }
            }
        }


        [JsonIgnore]
        public string DisplayLaneDetail
        {
            get
            {
                // Without a translator the raw lane and lot values are returned.
                if (Translate == null)
                    return AuctionLaneNo + " " + LotNo;
                return Translate.Get("LaneNo") + " " + AuctionLaneNo + " " + Translate.Get("Seq") + " " + LotNo;
            }
        }



        [JsonIgnore]
        public string DisplayAuctionEventLaneTime
        {
            get
            {
                if (Settings.CurrentUserTimeFormat != "FD")
                {
                    if (!string.IsNullOrEmpty(this.AuctionEventLaneTime))
                    {
                        // Same 12-hour conversion as AuctionEventLaneTimeFormat, but splitting on
                        // a colon. "09:05" gives "09:05 A.M." and "12:00" gives "12:00 P.M.".
                        string[] Items = AuctionEventLaneTime.Split(':');
                        if (Items != null && Items.Count() == 2)
                        {
                            int hrs = (TypeConverter.ToInteger(Items[0], 0) % 12);
                            double isPM = (TypeConverter.ToInteger(Items[0], 0) / 12);
                            string timeSlot = "A.M.";
                            if (Math.Floor(isPM) == 1)
                            {
                                timeSlot = "P.M.";
                            }
                            return (hrs == 0 ? 12.ToString() : hrs.ToString().PadLeft(2, '0')) + ":" + Items[1] + " " + timeSlot;
                        }
                    }
                }
                return this.AuctionEventLaneTime;
            }
        }

        public string StatusDescription { get; set; }
        public string StatusCode { get; set; }
        public string Grade { get; set; }
        public string DisplayGrade
        {
            get
            {
                // With a translator the result is "<Grade label>: <grade>" or NoData. Without one
                // it is the raw Grade.
                if (!string.IsNullOrEmpty(Grade) && Translate != null)
                {
                    return string.Format("{0}: {1}", Translate.Get("Grade"), Grade);
                }
                else if (Translate != null)
                {
                    return string.Format("{0}: {1}", Translate.Get("Grade"), Translate.Get("NoData"));
                }
                else
                {
                    return Grade;
                }

            }
        }
        public double? OpeningPrice { get; set; }
        public double? Pay { get; set; }
        public double? EstimatedPrice { get; set; }
        public int? AuctionCatalogID { get; set; }
        public bool IsAuction { get; set; }
        private bool isLiveBidItem;
        public bool IsLiveBidItem
        {
            get { return isLiveBidItem; }
            set { isLiveBidItem = value; }
        }
        private bool isProxyBidItem;
        public bool IsProxyBidItem
        {
            get { return isProxyBidItem; }
            set { isProxyBidItem = value; }
        }

        public bool IsProxyBidItemForUser
        {
            get
            {
                // All five conditions must hold: a proxy item, a non-empty user code, an auction
                // item, proxy permission, and a catalog confirm status of exactly "02".
                if (IsProxyBidItem && !string.IsNullOrEmpty(this.UserCode) && IsAuction && HaveProxyPermission && this.CatalogConfirmStatus == "02")
                {
                    return true;
                }

                return false;
            }

        }
        public string Remark { get; set; }

        public string DisplayRemark
        {
            get
            {
                // Follows the same labelled-or-NoData pattern, returning the raw Remark when there
                // is no translator.
                if (!string.IsNullOrEmpty(Remark) && Translate != null)
                {
                    return string.Format("{0}: {1}", Translate.Get("Remark"), Remark);
                }
                else if (Translate != null)
                {
                    return string.Format("{0}: {1}", Translate.Get("Remark"), Translate.Get("NoData"));
                }
                else
                {
                    return Remark;
                }

            }
        }


        public string StockMiles { get; set; }
        public string ReviseNo { get; set; }
        private bool isFavorite;
        public bool IsFavorite
        {
            get { return isFavorite; }
            set { isFavorite = value; }
        }
        public int? MaxProxyLength { get; set; }
        private decimal? proxyPrice;
        public decimal? ProxyPrice
        {
            get
            {
                return proxyPrice;
            }
            set
            {
                // The check counts the characters of the value's string form, so a decimal point
                // and fraction digits count too. With MaxProxyLength 7, the value 12345678 has 8
                // characters and is stored as 9999999. A null value has an empty string form and
                // always passes.
                if (MaxProxyLength != null && value.ToString().Length > MaxProxyLength)
                {
                    proxyPrice = TypeConverter.ToDecimal(string.Empty.PadLeft(MaxProxyLength ?? 0, '9')); // Example  9999999
                }
                else
                {
                    proxyPrice = value;
                }

                // Only UserProxyPrice is notified, so views must bind to the formatted string
                // rather than to ProxyPrice.
                OnPropertyChanged("UserProxyPrice");
            }
        }
        public string UserProxyPrice
        {
            get
            {
                // Null and 0 both show as an empty string. Other values use group separators, so
                // 1500 shows as "1,500".
                return ProxyPrice == null || ProxyPrice == 0 ? string.Empty : ProxyPrice.Value.ToString("#,0");
            }

            set
            {
                // Parsing goes through the ProxyPrice setter, so typed input is clamped by
                // MaxProxyLength like any other assignment.
                ProxyPrice = TypeConverter.ToDecimal(value);
                OnPropertyChanged("UserProxyPrice");
            }
        }

        public string UserProxyPriceTypeBath
        {
            get
            {
                if (ProxyPrice == null || ProxyPrice == 0)
                    return string.Empty;

                else
                {
                    if (Translate != null)
                        return String.Format("{0}{1}", ProxyPrice.Value.ToString("#,0"), ",000");
                    else
                        return ProxyPrice.Value.ToString("#,0");
                }
            }
        }

        public int FavouriteItemID { get; set; }
        private bool isMyProxyBidItem;
        public bool IsMyProxyBidItem
        {
            get { return isMyProxyBidItem; }
            set
            {
                isMyProxyBidItem = value;
                // Clearing the flag resets ProxyPrice to 0. That makes UserProxyPrice and
                // UserProxyPriceTypeBath empty and raises the UserProxyPrice notification.
                if (!value)
                    ProxyPrice = default(decimal);
            }
        }


        public int ProxyItemID { get; set; }


        private string displayProductName;
        public string DisplayProductName
        {
            get { return displayProductName; }
            // The assigned value is ignored and replaced by brand, model and sub-model joined with
            // spaces, such as "A B C". Those three must be set before this setter runs.
            set { displayProductName = string.Format("{0} {1} {2}", this.BrandNameEng, this.ModelName, this.SubModelName); }
        }
        public string ColorAndYear
        {
            get
            {
                if (Translate != null)
                {

                    string lblColor = Translate.Get("Color");
                    string lblYear = Translate.Get("Year");
                    string lblGear = Translate.Get("Gear");
                    string lblNotData = Translate.Get("NoData");

                    StringBuilder sb = new StringBuilder();
                    // The text is built in a fixed order: year label and year, gear label and gear
                    // name, then colour label and colour. Each missing value is replaced by the
                    // NoData text.
                    sb.Append(lblYear);
                    sb.Append(" ");
                    sb.Append(string.IsNullOrEmpty(this.ManufactureYear) ? lblNotData : this.ManufactureYear);
                    sb.Append(" ");
                    sb.Append(lblGear);
                    sb.Append(" ");
                    sb.Append(string.IsNullOrEmpty(this.GearName) ? lblNotData : this.GearName);
                    sb.Append(" ");
                    sb.Append(lblColor);
                    sb.Append(string.IsNullOrEmpty(this.Color) ? " " + lblNotData : this.Color);
                    return sb.ToString();
                }
                else
                {
                    // Without a translator only colour and year are joined, and the gear is left
                    // out.
                    return this.Color + " " + this.ManufactureYear;
                }

            }
        }

        private string displayLicensePlateNo;
        public string DisplayLicensePlateNo
        {
            get
            {
                // The formatted text is also stored in the backing field, but the getter rebuilds
                // it on every read.
                if (Translate != null)
                {
                    if (!string.IsNullOrEmpty(this.LicensePlateNo))
                    {
                        displayLicensePlateNo = string.Format("{0}: {1}", Translate.Get("Plate"), this.LicensePlateNo);
                    }
                    else
                    {
                        displayLicensePlateNo = string.Format("{0}: {1}", Translate.Get("Plate"), Translate.Get("NoData"));
                    }
                    return displayLicensePlateNo;
                }
                else
                {
                    return this.LicensePlateNo;
                }

            }
        }

        private string displayMiles;
        public string DisplayMiles
        {
            get
            {
                if (Translate != null)
                {
                    if (!string.IsNullOrEmpty(this.StockMiles))
                    {
                        // The raw StockMiles string goes through TypeConverter.ToNumberString with
                        // a thousands-grouping pattern before it is labelled.
                        displayMiles = string.Format("{0}: {1}", Translate.Get("Mile"), TypeConverter.ToNumberString(this.StockMiles, "{0:#,0}"));
                    }
                    else
                    {
                        displayMiles = string.Format("{0}: {1}", Translate.Get("Mile"), Translate.Get("NoData"));
                    }
                    return displayMiles;
                }
                else
                {
                    return this.StockMiles;
                }
            }
        }
        public bool HaveProxyPermission { get; set; }
        public string CostsRemark { get; set; }
        private string displayCostsRemark;
        public string DisplayCostsRemark
        {
            get
            {
                if (Translate != null)
                {
                    // The "OtherExpense" label is paired with CostsRemark, or with NoData when
                    // CostsRemark is empty.
                    if (!string.IsNullOrEmpty(this.CostsRemark))
                    {
                        displayCostsRemark = string.Format("{0}: {1}", Translate.Get("OtherExpense"), this.CostsRemark);
                    }
                    else
                    {
                        displayCostsRemark = string.Format("{0}: {1}", Translate.Get("OtherExpense"), Translate.Get("NoData"));
                    }
                    return displayCostsRemark;
                }
                else
                {
                    return this.Remark;
                }

            }
        }
        public decimal PaidAmount { get; set; }
        /// <summary>
        /// Computed from PaidAmount on each read and left out of JSON. UnpaidAmountFormat follows
        /// the same pattern.
        /// </summary>
        [JsonIgnore]
        public string PaidAmountFormat
        {
            get
            {
                return TypeConverter.ToNumberString(this.PaidAmount, "{0:#,0}");
            }
        }
        public decimal UnpaidAmount { get; set; }
        [JsonIgnore]
        public string UnpaidAmountFormat
        {
            get
            {
                return TypeConverter.ToNumberString(this.UnpaidAmount, "{0:#,0}");
            }
        }



        public List<JobCostDTO> PriceInfos { get; set; }

        [JsonIgnore]
        public decimal OverallPrice
        {
            get
            {
                // Adds the NetAmount of every price line. A null list gives 0, and so does an
                // empty list. It is computed on every read and never serialized.
                return PriceInfos != null ? PriceInfos.Sum(x => x.NetAmount) : 0;
            }
        }
        [JsonIgnore]
        public string OverallPriceFormat
        {
            get
            {
                return TypeConverter.ToNumberString(this.OverallPrice, "{0:#,0}");
            }
        }

        public DateTime? TaxdiscExpireDate { get; set; }

        [JsonIgnore]
        public string DisplayTaxdiscExpireDate
        {
            get
            {
                // Unlike most display properties here, this one returns an empty string rather
                // than the raw value when there is no translator.
                if (Translate != null)
                {
                    if (TaxdiscExpireDate.HasValue)
                        return string.Format("{0}: {1}", Translate.Get("TaxdiscExpiryDate"),
                            this.TaxdiscExpireDate.Value.ToString("d MMM yyyy"));
                    else
                        return string.Format("{0}: {1}", Translate.Get("TaxdiscExpiryDate"), Translate.Get("NoData"));
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// ชนิดเชื้อเพลิง
        /// </summary>
        public string FuelKindName { get; set; }

        [JsonIgnore]
        public string DisplayFuelKindName
        {
            get
            {
                // With a translator the result is "<Fuel label>: <name>" or NoData. Without one it
                // is an empty string, as in DisplayTaxdiscExpireDate.
                if (Translate != null)
                {
                    if (!string.IsNullOrEmpty(FuelKindName))
                    {
                        return string.Format("{0}: {1}", Translate.Get("Fuel"), this.FuelKindName);
                    }
                    return string.Format("{0}: {1}", Translate.Get("Fuel"), Translate.Get("NoData"));
                }
                return string.Empty;
            }
        }

        public DateTime TimeServer { get; set; }
    }
}
