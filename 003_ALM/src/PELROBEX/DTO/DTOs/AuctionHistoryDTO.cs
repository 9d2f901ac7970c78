/*
 * Holds one auction-history row for binding in a Xamarin.Forms view: the event date, the item
 * count and a product list, plus layout and colour values the view binds to. The constructor fills
 * a static translator once, and DisplayDate uses it when present. Only ProductList,
 * DetailListHeight, DetailHeight, TxtColor and ActiveColor raise OnPropertyChanged. The
 * auto-properties, including the CountItem and AuctionEventDate values that DisplayDate reads, do
 * not notify bindings when they change.
 */
using PRINETOR.Xamarin.Controls;
using PRINETOR.Xamarin.Services;
using System;
using System.Collections.ObjectModel;
using Xamarin.Forms;
using XLabs.Ioc;
using TypeConverter = PRINETOR.Core.TypeConverter;

namespace PELROBEX.DTO.DTOs
{
    public class AuctionHistoryDTO : ObservableProperty
    {
        /// <summary>
        /// Static, so every AuctionHistoryDTO shares one translator. It stays null until an
        /// instance is built while the XLabs resolver is set.
        /// </summary>
        public static ITranslate Translate;
        public AuctionHistoryDTO()
        {
            // Resolution happens only once: later constructors skip it when Translate is already
            // filled. If no instance is created after the resolver is set, every formatted string
            // uses the untranslated branch.
            if (Resolver.IsSet)
            {
                if (Translate == null)
                    Translate = XLabs.Ioc.Resolver.Resolve<ITranslate>();
            }
        }

        public string UserCode { get; set; }
        public string BuyerCode { get; set; }
        public int Year { get; set; }

        public string displayDate;

        public DateTime AuctionEventDate { get; set; }
        public string DisplayDate
        {
            get
            {
                if (Translate != null)
                {
                    // The date is written as day, full month name and year. For CountItem 3 the
                    // result is "<date> (3 <LblItem text>)".
                    return String.Format("{0} ({1} {2})", TypeConverter.ToDateString(this.AuctionEventDate, "d MMMM yyyy"), this.CountItem, Translate.Get("LblItem"));
                }

                // Without a translator the label is dropped, giving "<date> (3)".
                return String.Format("{0} ({1})", TypeConverter.ToDateString(this.AuctionEventDate, "d MMMM yyyy"), this.CountItem);
            }
        }
        public string Status { get; set; }

        private ObservableCollection<ProductDTO> productList;
        public ObservableCollection<ProductDTO> ProductList
        {
            get
            {
                return this.productList;
            }
            set
            {
                this.productList = value;
                OnPropertyChanged("ProductList");
            }
        }


        private int detailListHeight;
        public int DetailListHeight
        {
            get
            {
                return detailListHeight;
            }
            set
            {
                this.detailListHeight = value;
                this.OnPropertyChanged("DetailListHeight");
            }
        }
        private int detailHeight;
        public int DetailHeight
        {
            get
            {
                return this.detailHeight;
            }
            set
            {
                this.detailHeight = value;
                this.OnPropertyChanged("DetailHeight");
            }
        }
        public bool IsSelected { get; set; }

        public Command SelectCommand { get; set; }

        private Color txtColor;
        public Color TxtColor
        {
            get
            {
                return txtColor;
            }
            set
            {
                this.txtColor = value;
                this.OnPropertyChanged("TxtColor");
            }
        }

        /// <summary>
        /// Starts as white, so views bound to ActiveColor show white before any assignment.
        /// </summary>
        private Color activeColor = Color.White;
        public Color ActiveColor
        {
            get
            {
                return activeColor;
            }
            set
            {
                this.activeColor = value;
                this.OnPropertyChanged("ActiveColor");
            }
        }

        public int CountItem { get; set; }
    }
}
