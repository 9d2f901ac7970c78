/*
 * Renders a product card on Android by inflating a native ProductThumbnail layout and filling its
 * views once from the element's Product. Text views get one of two typefaces loaded from font
 * assets and cached in static fields. Missing values show as a dash through SetDefaultTxt and
 * SetDefaultInt, and each optional badge or line is set to Gone when its Product flag is false.
 * Taps on the card and on the selection checkbox both run the product's TapCommand. The renderer
 * also installs commands on the Product so shared code can drive the checkbox, and the fromChecked
 * flag keeps those programmatic changes from running TapCommand again.
 */
using Xamarin.Forms.Platform.Android;
using PELROBEX.Controls;
using Android.Widget;
using System.ComponentModel;
using FFImageLoading.Forms;
using Android.Views;
using System;
using Xamarin.Forms;
using Android.Content;
using FFImageLoading.Work;
using FFImageLoading;
using Android.Graphics.Drawables;
using PELROBEX.Droid.Helpers;
using PELROBEX.Droid;
using ALM.DTO;
using FFImageLoading.Views;
using Android.Util;
using Android;
using ALM;
using ALM.Helpers;
using Android.Graphics;

namespace PELROBEX.Droid.Renderers
{
    public class ProductThumbnailRenderer : Xamarin.Forms.Platform.Android.AppCompat.ViewRenderer<ProductThumbnail, Android.Views.View>
    {
        public ProductThumbnailRenderer(Context context) : base(context)
        {
        }
        private LinearLayout _nativeView;
        /// <summary>
        /// Created on first read by finding the root layout with FindViewById, which only succeeds
        /// after SetNativeControl has attached the inflated layout; later reads return the cached
        /// view.
        /// </summary>
        private LinearLayout NativeView
        {
            get
            {
                if (_nativeView == null)
                {
                    _nativeView = InitializeNativeView();
                }
                return _nativeView;
            }
        }

        /// <summary>
        /// Set to true just before this code changes chkSelect.Checked itself, so the CheckedChange
        /// handler skips TapCommand once and then clears the flag.
        /// </summary>
        private bool fromChecked { get; set; }
        private LinearLayout InitializeNativeView()
        {
            return FindViewById<LinearLayout>(PELROBEX.Droid.Resource.Id.root);
        }

        /// <summary>
        /// These typefaces are static, so they are read from assets on first use and then shared by
        /// every instance; Forms.Context must already be set at that point.
        /// </summary>
        private static Typeface appFont;
        private static Typeface appFontBold;
        public static Typeface AppFont
        {
            get
            {
                if (appFont == null)
                {
                    appFont = Typeface.CreateFromAsset(Forms.Context.Assets, "THSarabun.ttf");

                }
                return appFont;
            }
        }
        public static Typeface AppFontBold
        {
            get
            {
                if (appFontBold == null)
                {
                    appFontBold = Typeface.CreateFromAsset(Forms.Context.Assets, "THSarabun Bold.ttf");
                }
                return appFontBold;
            }
        }

        protected override Android.Views.View CreateNativeControl()
        {
            // Because the parent passed to Inflate is null, the layout_ attributes on the XML root
            // are ignored.
            return global::Android.Views.LayoutInflater.From(this.Context).Inflate(PELROBEX.Droid.Resource.Layout.ProductThumbnail, null);
        }

        protected override void OnElementPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);
            
        }
        protected override void OnSizeChanged(int w, int h, int oldw, int oldh)
        {
            base.OnSizeChanged(w, h, oldw, oldh);
            
        }

        /// <summary>
        /// One instance, shared by every thumbnail, that looks up the display labels by key, such
        /// as Year, Gear and Mile.
        /// </summary>
        static TranslateLabel trans = new TranslateLabel();

        protected override void OnElementChanged(ElementChangedEventArgs<ProductThumbnail> e)
        {
            base.OnElementChanged(e);
            // Everything below runs only when the renderer gets its first element; when one
            // element replaces another, only the base call runs and these views keep their current
            // content.
            if (e.OldElement == null)
            {
                var viewMain = CreateNativeControl();
                SetNativeControl(viewMain);

                FFImageLoading.Views.ImageViewAsync image = NativeView.FindViewById<ImageViewAsync>(PELROBEX.Droid.Resource.Id.thumbnailImage);
                ImageView favorite = FindViewById<ImageView>(PELROBEX.Droid.Resource.Id.thumbnailImageFavorite);
                ImageView myBidItemIcon = FindViewById<ImageView>(PELROBEX.Droid.Resource.Id.productMyBidItemIcon);

                Android.Widget.AbsoluteLayout gradeDot = FindViewById<Android.Widget.AbsoluteLayout>(PELROBEX.Droid.Resource.Id.thumbnailGradeDot);
                ImageView thumbnailImageGrade = FindViewById<ImageView>(PELROBEX.Droid.Resource.Id.thumbnailImageGrade);
                TextView thumbnailLabelGradeNumber = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.thumbnailLabelGradeNumber);

                TextView txtProductName = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.productName);
                TextView txtManufactureYear = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.productManufactureYear);
                TextView txtMiles = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.productMiles);
                TextView txtPlate = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.productPlate);
                TextView txtProxyPrice = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.productProxyPrice);
                TextView txtWaitForAuction = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.productWaitForAuction);
                TextView txtAuction = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.productAuction);
                TextView txtLane = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.productLane);
                TextView txtLotNo = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.productLotNo);
                Android.Widget.CheckBox chkSelect = FindViewById<Android.Widget.CheckBox>(PELROBEX.Droid.Resource.Id.chkSelect);

                TextView txtLiveBidItem = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.productLblLiveItem);
                TextView txtProductThumbnailContainerLabel = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.productThumbnailContainerLabel);
                TextView txtProxyBidItemContainerLabel = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.productProxyBidCOntainerLabel);
                var productThumbnailContainer = FindViewById<LinearLayout>(PELROBEX.Droid.Resource.Id.root);
                var txtLblProxyBid = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.txtLblProxyBid);
                var txtLblBaht = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.txtLblBaht);
                // The thumbnailWidth application resource must be boxed as a double; it is unboxed
                // and then truncated to whole pixels, e.g. 160.7 gives 160.
                productThumbnailContainer.SetMinimumWidth((int)(double)Xamarin.Forms.Application.Current.Resources["thumbnailWidth"]);


                productThumbnailContainer.Click += (a, b) =>
                {

                    // Product and TapCommand are checked at tap time because this handler keeps
                    // running long after setup.
                    if (Element.Product != null && Element.Product.TapCommand != null)
                    {
                        Element.Product.TapCommand.Execute(Element.Product);
                    }
                };



                chkSelect.CheckedChange += (a, b) =>
                {
                    
                    // A user tap reaches this handler with fromChecked false and runs TapCommand.
                    // A change made by IsSelectChanged or by the setup code finds fromChecked true
                    // and is skipped. The flag is cleared on every change.
                    if (Element.Product != null && Element.Product.TapCommand != null && !this.fromChecked)
                    {
                        Element.Product.TapCommand.Execute(Element.Product);
                    }
                    this.fromChecked = false;
                };


                // The assignment replaces any command already on the Product, so only the renderer
                // that set it last responds.
                this.Element.Product.IsShowSelectChanged = new Command((isVisible) =>
                {
                    this.fromChecked = false;
                    chkSelect.Visibility = (bool)isVisible ? Android.Views.ViewStates.Visible : Android.Views.ViewStates.Gone;
                });

                this.Element.Product.IsSelectChanged = new Command((isSelected) =>
                {
                    // CheckedChange fires only when the value really changes, so the flag is set
                    // only then. For example, going from unchecked to true sets it, while true to
                    // true leaves it false so the next user tap is not swallowed.
                    this.fromChecked = chkSelect.Checked != (bool)isSelected;
                    chkSelect.Checked = (bool)isSelected;
                });

                SetFontBold(txtProductName);
                SetFont(txtManufactureYear);
                SetFont(txtMiles);
                SetFont(txtPlate);
                SetFont(txtProxyPrice);
                SetFont(txtWaitForAuction);
                SetFont(txtAuction);
                SetFont(txtLane);
                SetFont(txtLotNo);
                SetFont(thumbnailLabelGradeNumber);
                SetFont(txtLiveBidItem);
                SetFont(txtProductThumbnailContainerLabel);
                SetFont(txtProxyBidItemContainerLabel);
                SetFont(txtLblBaht);
                SetFontBold(txtLblProxyBid);

                // The image loads asynchronously. If the product URL fails, the Error callback
                // loads the placeholder at API.Url plus Web/PlaceholderImage into the same view.
                ImageService.Instance.LoadUrl(Element.Product.ThumbnailImage)
                    .Error((exception) => {
                        ImageService.Instance.LoadUrl(API.Url + "Web/PlaceholderImage")
                        .Into((ImageView)image);
                    })
                    .Into((ImageView)image);

                // Icons are hidden with Gone rather than Invisible, so they take no space in the
                // layout.
                if (Element.Product.IsFavorite)
                {
                    favorite.SetImageResource(PELROBEX.Droid.Resource.Drawable.star_gold);
                }
                else
                {
                    favorite.Visibility = Android.Views.ViewStates.Gone;
                }

                if (Element.Product.IsMyProxyBidItem)
                {
                    myBidItemIcon.SetImageResource(PELROBEX.Droid.Resource.Drawable.icon_my_bid_main_page);
                }
                else
                {
                    myBidItemIcon.Visibility = Android.Views.ViewStates.Gone;
                }
              

                // The grade background, dot and number are shown or hidden together; a missing
                // grade shows a dash.
                if (Element.Product.IsShowGrade)
                {
                    thumbnailImageGrade.SetImageResource(PELROBEX.Droid.Resource.Drawable.grade_bg);
                    thumbnailLabelGradeNumber.Text = SetDefaultTxt(Element.Product.Grade);

                    thumbnailImageGrade.Visibility = Android.Views.ViewStates.Visible;
                    gradeDot.Visibility = Android.Views.ViewStates.Visible;
                    thumbnailLabelGradeNumber.Visibility = Android.Views.ViewStates.Visible;
                }
                else
                {
                    thumbnailImageGrade.Visibility = Android.Views.ViewStates.Gone;
                    gradeDot.Visibility = Android.Views.ViewStates.Gone;
                    thumbnailLabelGradeNumber.Visibility = Android.Views.ViewStates.Gone;
                }

                txtProductName.Text = SetDefaultTxt(Element.Product.DisplayProductName);
                // Builds a single line of three translated labels, each followed by its value, and
                // ends it with a space. For example, a null year and an empty gear each become a
                // dash after their labels.
                txtManufactureYear.Text = trans.Get("Year") + " " + SetDefaultInt(Element.Product.ManufactureYear) + " " + trans.Get("Gear") + " " + SetDefaultTxt(Element.Product.GearName) + " " + trans.Get("Color") + " " + SetDefaultTxt(Element.Product.Color) + " ";
                txtMiles.Text = trans.Get("Mile") + " " + SetDefaultTxt(Element.Product.DisplayMiles);
                txtPlate.Text = trans.Get("Plate") + " " + SetDefaultTxt(Element.Product.LicensePlateNo);




                if (Element.Product.IsShowProxyPrice)
                {
                    txtProxyPrice.Visibility = Android.Views.ViewStates.Visible;
                    txtLblProxyBid.Visibility = Android.Views.ViewStates.Visible;
                    txtLblBaht.Visibility = Android.Views.ViewStates.Visible;
                    txtLblProxyBid.Visibility = Android.Views.ViewStates.Visible;
                    txtProxyPrice.Text = trans.Get("ProxyBidLabel") + " ";
                    // txtProxyPrice carries the label and txtLblProxyBid the amount. The "#,0"
                    // format groups thousands with no decimals, e.g. 1500000 becomes 1,500,000 in
                    // en-US, and never yields an empty string, so SetDefaultTxt returns it
                    // unchanged.
                    txtLblProxyBid.Text = SetDefaultTxt(Element.Product.ProxyPrice.ToString("#,0"));
                    txtLblBaht.Text = " " + trans.Get("THB");
                }
                else
                {
                    txtProxyPrice.Visibility = Android.Views.ViewStates.Gone;
                    txtLblProxyBid.Visibility = Android.Views.ViewStates.Gone;
                    txtLblBaht.Visibility = Android.Views.ViewStates.Gone;
                }


                if (Element.Product.IsWaitForAuction)
                {
                    txtWaitForAuction.Text = trans.Get("WaitForAuction");
                    txtWaitForAuction.Visibility = Android.Views.ViewStates.Visible;
                }
                else
                {
                    txtWaitForAuction.Visibility = Android.Views.ViewStates.Gone;
                }

                // The auction line and the lane line below test the same CanViewOnWebPortal flag,
                // so they always appear or disappear together.
                if (Element.Product.CanViewOnWebPortal)
                {
                    txtAuction.Text = trans.Get("Auction") + " " + SetDefaultTxt(Element.Product.DisplayAuctionEventDate) + " " + SetDefaultTxt(Element.Product.AuctionEventLaneTimeFormat);
                    txtAuction.Visibility = Android.Views.ViewStates.Visible;
                }
                else
                {
                    txtAuction.Visibility = Android.Views.ViewStates.Gone;
                }

                

                if (Element.Product.CanViewOnWebPortal)
                {
                    txtLane.Text = SetDefaultTxt(Element.Product.AuctionSiteDesc) + " " + trans.Get("Lane") + " "  + SetDefaultInt(Element.Product.AuctionLaneNo);
                    txtLane.Visibility = Android.Views.ViewStates.Visible;
                }
                else
                {
                    txtLane.Visibility = Android.Views.ViewStates.Gone;
                }

                if (Element.Product.IsShowSelect)
                {
                    // Uses the same rule as IsSelectChanged so that applying the initial selection
                    // does not run TapCommand.
                    this.fromChecked = chkSelect.Checked != Element.Product.IsSelected;
                    chkSelect.Checked = Element.Product.IsSelected;
                    chkSelect.Visibility = Android.Views.ViewStates.Visible;
                }
                else
                {
                    chkSelect.Visibility = Android.Views.ViewStates.Gone;
                }

                if (Element.Product.IsShowLotNo)
                {
                    // LotNo is shown as is, without the dash default, so an empty value gives an
                    // empty badge.
                    txtLotNo.Text = Element.Product.LotNo;
                    txtLotNo.Visibility = Android.Views.ViewStates.Visible;
                    txtLotNo.SetBackgroundColor(Android.Graphics.Color.Rgb(224, 0, 26));
                }
                else
                {
                    txtLotNo.Visibility = Android.Views.ViewStates.Gone;
                }

                if (Element.Product.IsLiveBidItem)
                {
                    txtLiveBidItem.Visibility = Android.Views.ViewStates.Visible;
                    txtLiveBidItem.SetBackgroundColor(Android.Graphics.Color.Rgb(42, 132, 42));
                }
                else
                {
                    txtLiveBidItem.Visibility = Android.Views.ViewStates.Gone;
                }

                if (Element.Product.IsProxyBidItem)
                {
                    txtProxyBidItemContainerLabel.Visibility = Android.Views.ViewStates.Visible;
                   txtProxyBidItemContainerLabel.SetBackgroundColor(Android.Graphics.Color.Rgb(221, 221, 42));
                }
                else
                {
                    txtProxyBidItemContainerLabel.Visibility = Android.Views.ViewStates.Gone;
                }

                SetMyItemSellerBackground();
            }
        }
        private void SetFont(TextView tv)
        {
            tv.SetTypeface(ProductThumbnailRenderer.AppFont, TypefaceStyle.Normal);
        }
        private void SetFontBold(TextView tv)
        {
            tv.SetTypeface(ProductThumbnailRenderer.AppFontBold, TypefaceStyle.Bold);
        }
        /// <summary>
        /// Returns a dash for null, empty or whitespace-only text, e.g. "  " gives "-"; any other
        /// text comes back unchanged.
        /// </summary>
        private string SetDefaultTxt(string value) {
            if (string.IsNullOrEmpty(value))
            {
                return "-";
            }
            else
            {
                if (value.Trim() == string.Empty)
                {
                    return "-";
                }
                else {
                    return value;
                }
            }
        }
        /// <summary>
        /// Treats null and zero alike as missing: null or 0 gives "-", while 2015 gives "2015".
        /// </summary>
        private string SetDefaultInt(Nullable<int> value)
        {
            if ((value ?? 0) == 0)
            {
                return "-";
            }
            else {
                return value.ToString();
            }
        }

        /// <summary>
        /// Shows the card's container label when the element is in seller view and the product's
        /// SellerCode equals the signed-in account's SellerCode, ignoring case (so "ab12" matches
        /// "AB12"); otherwise it hides the label.
        /// </summary>
        private void SetMyItemSellerBackground()
        {
            var txtProductThumbnailContainerLabel = FindViewById<TextView>(PELROBEX.Droid.Resource.Id.productThumbnailContainerLabel);
            if (Element.IsSellerView && Element.Product != null && string.Equals(Element.Product.SellerCode, App.UserAccount.SellerCode, StringComparison.OrdinalIgnoreCase))
            {
                txtProductThumbnailContainerLabel.Visibility = Android.Views.ViewStates.Visible;
                txtProductThumbnailContainerLabel.SetBackgroundColor(Android.Graphics.Color.Argb(255, 240, 171, 86));
            }
            else
            {
                if (txtProductThumbnailContainerLabel != null)
                {
                    txtProductThumbnailContainerLabel.Visibility = Android.Views.ViewStates.Gone;
                }
            }
        }
    }
}
