/*
 * Renders a product list cell on Android by inflating a native layout, filling its labels, images
 * and badges from the cell's Product, and routing taps and checkbox changes to the product's
 * TapCommand. OnElementChanged builds and binds everything on first attach. When the Product
 * property is replaced, OnElementPropertyChanged clears the cached layout and replays that
 * first-attach path with a null old element, then refreshes the selection, favourite, proxy-bid
 * and seller state. The fromChecked field is shared by the checkbox handler and every place that
 * sets Checked in code, so only user-driven changes reach TapCommand. The two typefaces are
 * static, so all renderers share them, and each is loaded from assets on its first read.
 */
using System;
using System.Linq;

using Xamarin.Forms.Platform.Android;
using Xamarin.Forms;
using PELROBEX.Controls;
using PELROBEX.Droid.Renderers;
using Android.Content;
using FFImageLoading.Forms.Platform;
using FFImageLoading.Forms;
using System.ComponentModel;
using Android.Graphics;
using Android.Views;
using Android.Widget;
using PELROBEX.Droid;
using FFImageLoading.Views;
using FFImageLoading;
using PELROBEX.DTO;
using FFImageLoading.Work;
using ALM.Helpers;

namespace PELROBEX.Droid.Renderers
{
    public class ProductListItemRenderer : Xamarin.Forms.Platform.Android.AppCompat.ViewRenderer<ProductListItemCell, Android.Views.View>
    {
        /// <summary>
        /// Set to true only by code that is about to flip the checkbox, so the CheckedChange event
        /// that follows skips TapCommand. Each CheckedChange resets it to false, so the flag covers
        /// one event at most.
        /// </summary>
        private bool fromChecked = false;
        private int screenWidths;
        /// <summary>
        /// Backing cache for NativeView. OnElementPropertyChanged clears it before a fresh layout
        /// is inflated, so lookups do not reach the discarded one.
        /// </summary>
        private LinearLayout _nativeView;
        /// <summary>
        /// The lookup is deferred to first use, which must come after SetNativeControl, and the
        /// result is cached until the views are made again for another product.
        /// </summary>
        private LinearLayout NativeView => _nativeView ?? (_nativeView = InitializeNativeView());
        /// <summary>
        /// Shared by every renderer instance, and filled lazily by the AppFont getter.
        /// </summary>
        private static Android.Graphics.Typeface appFont;
        private static Android.Graphics.Typeface appFontBold;
        /// <summary>
        /// One translator shared by all cells, used to turn keys such as "Year" or "THB" into label
        /// text.
        /// </summary>
        private static TranslateLabel trans = new TranslateLabel();


        public ProductListItemRenderer(Context context) : base(context)
        {
            
        }

        /// <summary>
        /// Searches this renderer's view tree for the product_entry container, so it only finds it
        /// after SetNativeControl has attached the inflated layout.
        /// </summary>
        private LinearLayout InitializeNativeView()
        {
            var view = FindViewById<LinearLayout>(Resource.Id.product_entry);
            return view;
        }



        public static Android.Graphics.Typeface AppFont
        {
            get
            {
                // The asset is read once; every later read returns the same Typeface instance.
                if (appFont == null)
                {
                    appFont = Android.Graphics.Typeface.CreateFromAsset(Xamarin.Forms.Forms.Context.Assets, "THSarabun.ttf");
                }
                return appFont;
              
            }
        }

        public static Android.Graphics.Typeface AppFontBold
        {
            get
            {
                if (appFontBold == null)
                {
                    // The bold weight comes from its own font asset, not from synthetic bolding of
                    // the regular face.
                    appFontBold = Android.Graphics.Typeface.CreateFromAsset(Xamarin.Forms.Forms.Context.Assets, "THSarabun Bold.ttf");
                }
                return appFontBold;

            }
        }
        protected override Android.Views.View CreateNativeControl()
        {
            // A null root inflates the layout without attaching it; SetNativeControl in
            // OnElementChanged adds it to this renderer.
            return Android.Views.LayoutInflater.From(Context).Inflate(Resource.Layout.layout_product_item, null);
        }
        protected override void OnElementPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only a change of the Product property triggers this refresh, and only when the new
            // product is non-null. A recycled cell gets another product: its views are made,
            // filled and bound to that product as on the first attach.
            if (e.PropertyName == ProductListItemCell.ProductProperty.PropertyName && Element.Product != null)
            {
                // Without this reset, NativeView would keep returning the product_entry of the
                // layout that is about to be replaced.
                _nativeView = null;
                // A null old element sends OnElementChanged down its first-attach branch. That
                // branch inflates a new layout, wires new handlers and commands on the new
                // Product, and fills every field.
                OnElementChanged(new ElementChangedEventArgs<ProductListItemCell>(null, Element));
                var chkSelect = FindViewById<Android.Widget.CheckBox>(Resource.Id.chkSelect);
                if (Element.Product.IsShowSelect)
                {
                    chkSelect.Visibility = ViewStates.Visible; 
                }
                else
                {
                    chkSelect.Visibility = ViewStates.Gone;
                }
                // The flag is raised only when the assignment really flips the box. An unchanged
                // value raises no CheckedChange, and a leftover true would swallow the next real
                // user tap.
                fromChecked = chkSelect.Checked != Element.Product.IsSelected;
                chkSelect.Checked = Element.Product.IsSelected;

                var imgFavorite = FindViewById<ImageView>(Resource.Id.imgFavorite);
                if (Element.Product.IsFavorite)
                {
                    // Unlike the first-attach branch, this path sets Visible explicitly as well as
                    // setting the image.
                    imgFavorite.SetImageResource(Resource.Drawable.ic_favorite);
                    imgFavorite.Visibility = ViewStates.Visible;
                }
                else
                {
                    imgFavorite.Visibility = ViewStates.Gone;
                }

                var imgProxyBibItem = FindViewById<ImageView>(Resource.Id.imgProxyBidItem);
                if (Element.Product.IsMyProxyBidItem)
                {
                    imgProxyBibItem.SetImageResource(Resource.Drawable.ic_item_proxybid);
                    imgProxyBibItem.Visibility = ViewStates.Visible;
                }
                else
                {
                    imgProxyBibItem.Visibility = ViewStates.Gone;
                }
                var txtProxyBidPrice = FindViewById<TextView>(Resource.Id.txtProxyBidPrice);
                if(Element.Product.IsShowProxyPrice)
                {
                    // "#,0" adds group separators and drops decimals; under a culture that groups
                    // with commas, 1500000 becomes "1,500,000".
                    txtProxyBidPrice.Text = Element.Product.ProxyPrice.ToString("#,0");
                    txtProxyBidPrice.Visibility = ViewStates.Visible;
                }
                else
                {
                    txtProxyBidPrice.Visibility = ViewStates.Gone;
                }

                // Runs last so the seller badge reflects the new Product after the rebuild.
                SetMyItemSellerBackground();
            }

            // The base handler runs for every property change, including the Product changes
            // handled above.
            base.OnElementPropertyChanged(sender, e);
        }

        /// <summary>
        /// Runs the product's TapCommand with the product itself as the parameter, and does nothing
        /// if either is null.
        /// </summary>
        void OnProductEntryClick(object a, EventArgs b)
        {
            if (Element.Product != null && Element.Product.TapCommand != null)
            {
                Element.Product.TapCommand.Execute(Element.Product);
            }
        }

        /// <summary>
        /// Like the entry click, but it skips TapCommand while fromChecked marks the change as
        /// programmatic, then clears the flag so the next change counts as a user change.
        /// </summary>
        void OnSelectCheckedChange(object a, CompoundButton.CheckedChangeEventArgs b)
        {
            if (Element.Product != null && Element.Product.TapCommand != null && !fromChecked)
            {
                Element.Product.TapCommand.Execute(Element.Product);
            }
            fromChecked = false;
        }

        

        protected override void OnElementChanged(ElementChangedEventArgs<ProductListItemCell> e)
        {
            base.OnElementChanged(e);
            // Views are looked up, handlers wired and fields filled on the first attach, and again
            // when OnElementPropertyChanged sees the Product replaced.
            if (e.OldElement == null)
            {
                // The layout must be attached before any lookup, because every FindViewById below
                // searches this renderer's own tree.
                var viewMain = this.CreateNativeControl();
                SetNativeControl(viewMain);

                // The thumbnail is looked up inside product_entry through NativeView, while the
                // other views are searched from the renderer root.
                var image = NativeView.FindViewById<ImageViewAsync>(Resource.Id.imgThumbnail);
                var imgFavorite = FindViewById<ImageView>(Resource.Id.imgFavorite);
                var imgProxyBibItem = FindViewById<ImageView>(Resource.Id.imgProxyBidItem);
                var imgLayoutGrade = FindViewById<Android.Widget.AbsoluteLayout>(Resource.Id.imgLayoutGrade);
                var imgGrade = FindViewById<ImageView>(Resource.Id.imgGrade);
                var txtGrade = FindViewById<TextView>(Resource.Id.txtGrade);
                var txtModelName = FindViewById<TextView>(Resource.Id.txtModelName);
                var txtDetail = FindViewById<TextView>(Resource.Id.txtDetail);
                var txtPlate = FindViewById<TextView>(Resource.Id.txtPlate);
                var txtProxyBid = FindViewById<TextView>(Resource.Id.txtProxyBid);
                var txtNotAuction = FindViewById<TextView>(Resource.Id.txtNotAuction);
                var lblPaid = FindViewById<TextView>(Resource.Id.lblPaid);
                var lblUnpaid = FindViewById<TextView>(Resource.Id.lblUnpaid);
                var txtAuction = FindViewById<TextView>(Resource.Id.txtAuction);
                var lblPaidBaht = FindViewById<TextView>(Resource.Id.lblPaidBaht);
                var lblUnpaidBaht = FindViewById<TextView>(Resource.Id.lblUnpaidBaht);
                var lblTHB = FindViewById<TextView>(Resource.Id.lblTHB);
                var lblSiteAuction = FindViewById<TextView>(Resource.Id.lblSiteAuction);
                var chkSelect = FindViewById<Android.Widget.CheckBox>(Resource.Id.chkSelect);
                var lblLotNo = FindViewById<TextView>(Resource.Id.lblLotNo);
                var lblLiveBid = FindViewById<TextView>(Resource.Id.lblLiveBid);
                var lblProxyBid = FindViewById<TextView>(Resource.Id.lblProxyBid);
                var lblSeller = FindViewById<TextView>(Resource.Id.lblSeller);
                var txtDetailMile = FindViewById<TextView>(Resource.Id.txtDetailMile);
                var product_entry = FindViewById<LinearLayout>(Resource.Id.product_entry);
                var lblProxyBidBaht = FindViewById<TextView>(Resource.Id.lblProxyBidBaht);
                var txtProxyBidPrice = FindViewById<TextView>(Resource.Id.txtProxyBidPrice);

                var proxybidlayout = FindViewById<Android.Widget.AbsoluteLayout>(Resource.Id.proxybidlayout);


                // A tap anywhere on the entry passes the current Element's product to its
                // TapCommand. It reads Element at click time, not the product captured at wiring
                // time.
                product_entry.Click += (a, b) =>
                {

                    if (Element.Product != null && Element.Product.TapCommand != null)
                    {
                        Element.Product.TapCommand.Execute(Element.Product);
                    }
                };

                // The same tap command fires when the user toggles the box; changes made in code
                // are filtered out by fromChecked.
                chkSelect.CheckedChange += (a, b) =>
                {
                    if (Element.Product != null && Element.Product.TapCommand != null && !fromChecked)
                    {
                        
                        Element.Product.TapCommand.Execute(Element.Product);
                    }

                    
                    
                    fromChecked = false;

                };

                
                //Send signal from Product to renderer
                Element.Product.IsShowSelectChanged = new Command((isVisible) =>
                {
                    // Clearing the flag means a visibility change never leaves a stale guard that
                    // would swallow the next user toggle.
                    fromChecked = false;
                    // The command parameter is unboxed to bool, so it must be a boxed bool or the
                    // cast throws InvalidCastException.
                    chkSelect.Visibility = ((bool)isVisible) ? ViewStates.Visible : ViewStates.Gone;
                    
                });

                // Both commands are stored on the Product and capture this layout's checkbox. A
                // rebuild for another product therefore installs fresh commands bound to the new
                // views.
                Element.Product.IsSelectChanged = new Command((isSelected) =>
                {
                    // Setting this flag when the programmatic Checked assignment changes the box
                    // makes the CheckedChange handler skip TapCommand, so a selection pushed from
                    // the model is not echoed back as a user tap.
                    fromChecked = chkSelect.Checked != (bool)isSelected;
                    chkSelect.Checked = (bool)isSelected;
                    
                });
                
                // The model name, paid/unpaid amounts and proxy price use the bold face; all other
                // labels use the regular face.
                SetFontBold(txtModelName);
                SetFont(txtDetail);
                SetFont(txtPlate);
                SetFont(txtProxyBid);
                SetFont(txtNotAuction);
                SetFont(lblPaid);
                SetFontBold(lblPaidBaht);
                SetFontBold(lblUnpaidBaht);
                SetFont(lblUnpaid);
                SetFont(txtAuction);
                SetFont(lblSiteAuction);
                SetFont(txtDetailMile);
                SetFont(lblLotNo);
                SetFont(lblLiveBid);
                SetFont(lblProxyBid);
                SetFont(lblSeller);
                SetFont(txtGrade);
                SetFont(lblProxyBidBaht);
                SetFontBold(txtProxyBidPrice);
                SetFont(lblTHB);


                // The thumbnail loads from the product's URL. If that load fails, the Error
                // callback loads a placeholder from the API base URL into the same image view.
                FFImageLoading.ImageService.Instance.LoadUrl(Element.Product.ThumbnailImage)
                    .Error((exception) =>
                    {
                        
                        FFImageLoading.ImageService.Instance.LoadUrl(ALM.DTO.API.Url + "Web/PlaceholderImage").Into(image);
                        
                    })
                    .Into(image);

                if (Element.Product.IsFavorite)
                {
                    imgFavorite.SetImageResource(Resource.Drawable.ic_favorite);
                }
                else
                {
                    imgFavorite.Visibility = ViewStates.Gone;
                }

                // When the product is not the user's proxy-bid item, only hiding is done here; no
                // image is set.
                if (Element.Product.IsMyProxyBidItem)
                {
                    imgProxyBibItem.SetImageResource(Resource.Drawable.ic_item_proxybid);
                   
                }
                else
                {
                    imgProxyBibItem.Visibility = ViewStates.Gone;
                }

                if (Element.Product.IsShowGrade)
                {
                    imgGrade.SetImageResource(Resource.Drawable.ic_grade);
                    // A missing grade shows as "-" through SetDefaultTxt.
                    txtGrade.Text = SetDefaultTxt(Element.Product.Grade);
                    imgGrade.Visibility = ViewStates.Visible;
                    imgLayoutGrade.Visibility = ViewStates.Visible;
                    txtGrade.Visibility = ViewStates.Visible;
                }
                else
                {
                    imgGrade.Visibility = ViewStates.Gone;
                    imgLayoutGrade.Visibility = ViewStates.Gone;
                    txtGrade.Visibility = ViewStates.Gone;
                }

                txtModelName.Text = SetDefaultTxt(Element.Product.DisplayProductName);
                // Each value passes through a default helper. For example, ManufactureYear null,
                // GearName "Auto" and Color "" give the translated labels with "-", "Auto" and
                // "-", and a trailing space.
                txtDetail.Text = trans.Get("Year") + " " + SetDefaultInt(Element.Product.ManufactureYear) + " " + trans.Get("Gear") + " " + SetDefaultTxt(Element.Product.GearName) + " " + trans.Get("Color") + " " + SetDefaultTxt(Element.Product.Color) + " ";
                txtDetailMile.Text = trans.Get("Mile") + " " + SetDefaultTxt(Element.Product.DisplayMiles) + " ";
                txtPlate.Text = trans.Get("Plate") + " " + SetDefaultTxt(Element.Product.LicensePlateNo);

                if (Element.Product.IsShowProxyPrice)
                {
                    txtProxyBid.Visibility = ViewStates.Visible;
                    lblProxyBidBaht.Visibility = ViewStates.Visible;
                    txtProxyBidPrice.Visibility = ViewStates.Visible;
                    txtProxyBid.Text = trans.Get("ProxyBidLabel") + " ";
                    // A formatted number is never empty, so SetDefaultTxt returns it unchanged; 0
                    // is shown as "0".
                    txtProxyBidPrice.Text = SetDefaultTxt(Element.Product.ProxyPrice.ToString("#,0"));
                    lblProxyBidBaht.Text = " " + trans.Get("THB");

                }
                else
                {
                    txtProxyBid.Visibility = ViewStates.Gone;
                    lblProxyBidBaht.Visibility = ViewStates.Gone;
                    txtProxyBidPrice.Visibility = ViewStates.Gone;
                }
                if (Element.Product.IsWaitForAuction)
                {
                    txtNotAuction.Text = trans.Get("WaitForAuction");
                    txtNotAuction.Visibility = ViewStates.Visible;
                }
                else
                {
                    txtNotAuction.Visibility = ViewStates.Gone;
                }


                if (Element.Product.IsShowPaid && Element.Product.IsMyItem)
                {
                    lblPaid.Text = trans.Get("Paid");
                    // The paid amount is formatted like the proxy price; 25000 becomes "25,000"
                    // under comma grouping.
                    lblPaidBaht.Text = SetDefaultTxt(Element.Product.PaidAmount.ToString("#,0"));
                    lblTHB.Text = " " + trans.Get("THB");
                    lblPaid.Visibility = ViewStates.Visible;
                    lblPaidBaht.Visibility = ViewStates.Visible;
                    lblTHB.Visibility = ViewStates.Visible;
                }
                else
                {
                    lblPaid.Visibility = ViewStates.Gone;
                    lblPaidBaht.Visibility = ViewStates.Gone;
                    lblTHB.Visibility = ViewStates.Gone;
                }
                

                if (Element.Product.IsShowUnpaid && Element.Product.IsMyItem)
                {
                    lblUnpaid.Text = trans.Get("Unpaid");
                    // The unpaid amount comes already formatted from the product, and only blanks
                    // are replaced by "-".
                    lblUnpaidBaht.Text = SetDefaultTxt(Element.Product.UnpaidAmountFormat);
                    lblTHB.Text = " " + trans.Get("THB");
                    lblUnpaid.Visibility = ViewStates.Visible;
                    lblUnpaidBaht.Visibility = ViewStates.Visible;
                    lblTHB.Visibility = ViewStates.Visible;
                }
                else
                {
                    lblUnpaid.Visibility = ViewStates.Gone;
                    lblUnpaidBaht.Visibility = ViewStates.Gone;
                    lblTHB.Visibility = ViewStates.Gone;
                }


                // lblTHB is shared by the paid and unpaid rows, and the unpaid branch's else hides
                // it. For example, with IsMyItem and IsShowPaid true and IsShowUnpaid false, the
                // paid block shows it, the unpaid block hides it, and this check shows it again.
                if((Element.Product.IsShowPaid && Element.Product.IsMyItem)|| (Element.Product.IsShowUnpaid && Element.Product.IsMyItem))
                {
                    lblTHB.Text = " " + trans.Get("THB");
                    lblTHB.Visibility = ViewStates.Visible;
                }

                if (Element.Product.CanViewOnWebPortal)
                {
                    // The event date and lane time are joined after the translated "Auction"
                    // label, with "-" for either value that is blank.
                    txtAuction.Text = trans.Get("Auction") + " " + SetDefaultTxt(Element.Product.DisplayAuctionEventDate) + " " + SetDefaultTxt(Element.Product.AuctionEventLaneTimeFormat);
                    txtAuction.Visibility = ViewStates.Visible;
                }
                else
                {
                    txtAuction.Visibility = ViewStates.Gone;
                }

                

                // The same CanViewOnWebPortal condition controls both the auction line and the
                // site/lane line.
                if (Element.Product.CanViewOnWebPortal)
                {

                    // The lane number goes through SetDefaultInt, so lane 0 or null shows "-".
                    lblSiteAuction.Text = SetDefaultTxt(Element.Product.AuctionSiteDesc) + " " + trans.Get("Lane") + " " + SetDefaultInt(Element.Product.AuctionLaneNo);
                    lblSiteAuction.Visibility = ViewStates.Visible;
                }
                else
                {
                    lblSiteAuction.Visibility = ViewStates.Gone;
                }

                if (Element.Product.IsShowSelect)
                {
                    // At creation fromChecked is set when Checked will change, so CheckedChange
                    // does not run TapCommand during binding.
                    fromChecked = chkSelect.Checked != Element.Product.IsSelected;
                    chkSelect.Checked = Element.Product.IsSelected;
                    chkSelect.Visibility = ViewStates.Visible;
                }
                else
                {
                    chkSelect.Visibility = ViewStates.Gone;
                }

                
                if (Element.Product.IsShowLotNo)
                {

                    // The lot number is shown as given, without the "-" default used for other
                    // text.
                    lblLotNo.Text = Element.Product.LotNo;
                    lblLotNo.Visibility = ViewStates.Visible;
                    lblLotNo.SetBackgroundColor(Android.Graphics.Color.Rgb(224, 0, 26));
                }
                else
                {
                    lblLotNo.Visibility = ViewStates.Gone;
                }

                // The live-bid and proxy-bid badges only change visibility and background; their
                // text comes from the layout.
                if (Element.Product.IsLiveBidItem)
                {                    
                    lblLiveBid.Visibility = ViewStates.Visible;
                    lblLiveBid.SetBackgroundColor(Android.Graphics.Color.Rgb(42,132,42));
                }
                else
                {
                    lblLiveBid.Visibility = ViewStates.Gone;
                }


                if (Element.Product.IsProxyBidItem)
                {
                    lblProxyBid.Visibility = ViewStates.Visible;
                    lblProxyBid.SetBackgroundColor(Android.Graphics.Color.Rgb(221, 221, 42));
                }
                else
                {
                    lblProxyBid.Visibility = ViewStates.Gone;
                }

                // Shares the seller badge logic with the Product-change refresh.
                SetMyItemSellerBackground();

            }
        }

        /// <summary>
        /// Applies the shared regular typeface with Normal style to one label.
        /// </summary>
        private void SetFont(TextView tv)
        {
            tv.SetTypeface(AppFont, Android.Graphics.TypefaceStyle.Normal);
        }

        /// <summary>
        /// Pairs the bold asset with the Bold style flag.
        /// </summary>
        private void SetFontBold(TextView tv)
        {
            tv.SetTypeface(AppFontBold, Android.Graphics.TypefaceStyle.Bold);
        }

        

        /// <summary>
        /// Returns "-" for null, empty or whitespace-only text, so "   " gives "-". Any other value
        /// is returned as is, untrimmed, so " A " stays " A ".
        /// </summary>
        private string SetDefaultTxt(string value)
        {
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
                else
                {
                    return value;
                }
            }
        }

        /// <summary>
        /// Treats both null and 0 as missing and returns "-"; 2015 gives "2015". Negative numbers
        /// are returned as text.
        /// </summary>
        private string SetDefaultInt(System.Nullable<int> value)
        {
            if (value == null || value == 0)
            {
                return "-";
            }
            else
            {
                return value.ToString();
            }
        }

        /// <summary>
        /// Shows the seller badge only in seller view and only on the product sold by the logged-in
        /// account; otherwise the badge is hidden.
        /// </summary>
        private void SetMyItemSellerBackground()
        {
            var txtSeller = FindViewById<TextView>(Resource.Id.lblSeller);
            // Seller codes are compared with ordinal rules, ignoring case, so "abc" matches "ABC".
            if (Element.IsSellerView && Element.Product != null && string.Equals(Element.Product.SellerCode, ALM.App.UserAccount.SellerCode, StringComparison.OrdinalIgnoreCase))
            {                
                txtSeller.Visibility = ViewStates.Visible;
                txtSeller.SetBackgroundColor(Android.Graphics.Color.Argb(255,240,171,86));
            }
            else
            {
                if (txtSeller != null)
                {
                    txtSeller.Visibility = ViewStates.Gone;
                   
                }
            }
        }
    }   
}
