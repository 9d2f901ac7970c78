/*
 * Holds what one product card shows and tells the page when the card's checkbox state changes.
 * Most members are auto-properties that raise no change notification, so a bound view sees their
 * values only when it binds. Only IsShowSelect and IsSelected notify, and each also runs a command
 * so the owner can react. UnpaidAmountFormat and IsShowLotNo are computed on each read from the
 * stored values.
 */
using System.Windows.Input;
using PRINETOR.Xamarin.Controls;
using TypeConverter = PRINETOR.Core.TypeConverter;

namespace PELROBEX.DTO.DTOs
{
    /// <summary>
    /// One product card in a product list or thumbnail grid, and in a date group of the auction
    /// history. The card's view sets IsShowSelectChanged and IsSelectChanged to follow the checkbox.
    /// </summary>
    public class ProductDTO : ObservableProperty
    {
        public string SellerCode { get; set; }
        public string ThumbnailImage { get; set; }
        public string DisplayProductName { get; set; }
        public int? ManufactureYear { get; set; }
        public string GearName { get; set; }
        public string Color { get; set; }
        public string DisplayMiles { get; set; }
        public string LicensePlateNo { get; set; }
        public string Grade { get; set; }
        public bool IsShowGrade { get; set; }
        public decimal ProxyPrice { get; set; }
        public bool IsShowProxyPrice { get; set; }
        public decimal PaidAmount { get; set; }
        public bool IsShowPaid { get; set; }
        public decimal UnpaidAmount { get; set; }
        public bool IsShowUnpaid { get; set; }

        public string UnpaidAmountFormat
        {
            // Passes the pattern "{0:#,0}", which in .NET formatting groups thousands and shows no
            // decimal places (1234567 reads 1,234,567 in an English culture). A change to
            // UnpaidAmount raises no notification for this property.
            get { return TypeConverter.ToNumberString(this.UnpaidAmount, "{0:#,0}"); }
        }

        public bool IsMyItem { get; set; }
        public bool IsFavorite { get; set; }
        public bool IsMyProxyBidItem { get; set; }
        public bool IsLiveBidItem { get; set; }
        public bool IsProxyBidItem { get; set; }
        public bool IsWaitForAuction { get; set; }
        public bool CanViewOnWebPortal { get; set; }
        public string DisplayAuctionEventDate { get; set; }
        public string AuctionEventLaneTimeFormat { get; set; }
        public string AuctionSiteDesc { get; set; }
        public int? AuctionLaneNo { get; set; }
        public string LotNo { get; set; }

        public bool IsShowLotNo
        {
            // Null and empty both hide the lot number; a value made only of spaces still counts as
            // present.
            get { return !string.IsNullOrEmpty(this.LotNo); }
        }

        public ICommand TapCommand { get; set; }
        public ICommand IsShowSelectChanged { get; set; }
        public ICommand IsSelectChanged { get; set; }

        private bool isShowSelect;
        public bool IsShowSelect
        {
            get { return isShowSelect; }
            // The setter raises PropertyChanged and runs the command even when the value is
            // unchanged, so writing the same value again still reaches the handler.
            set
            {
                isShowSelect = value;
                OnPropertyChanged("IsShowSelect");
                // The command gets the new bool as its parameter, and a null command is skipped.
                IsShowSelectChanged?.Execute(value);
            }
        }

        private bool isSelected;
        public bool IsSelected
        {
            get { return isSelected; }
            set
            {
                // Same order as IsShowSelect: store, notify, then run IsSelectChanged, so the
                // handler already reads the updated IsSelected.
                isSelected = value;
                OnPropertyChanged("IsSelected");
                IsSelectChanged?.Execute(value);
            }
        }
    }
}
