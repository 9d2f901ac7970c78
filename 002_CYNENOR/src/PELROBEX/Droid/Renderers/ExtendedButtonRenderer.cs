/*
 * Android renderer for XLabs ExtendedButton. When an element is attached, it applies the bundled
 * THSarabun typefaces and greys out the button if it is disabled. On devices whose manufacturer is
 * listed in App.BrandWithAdditionPadding, it also sets negative vertical padding. OnElementChanged
 * does all the setup once. OnElementPropertyChanged repeats the colour step only when IsEnabled
 * changes, but it reapplies padding and the dip-based font size after every property change, once
 * the base handler has run.
 */
using System;

using Android.Content;
using Android.Graphics;
using Android.Util;
using PELROBEX.Droid.Renderers;
using Xamarin.Forms;
using Xamarin.Forms.Platform.Android;
using XLabs.Forms.Controls;
using ALM;

[assembly: ExportRenderer(typeof(ExtendedButton), typeof(PELROBEX.Droid.Renderers.ExtendedButtonRenderer))]
namespace PELROBEX.Droid.Renderers
{
    public class ExtendedButtonRenderer : XLabs.Forms.Controls.ExtendedButtonRenderer
    {
        /// <summary>
        /// Applies Element.FontSize in device-independent pixels instead of Android's default
        /// scaled pixels, so the text does not follow the system font-scale setting; it does
        /// nothing until both the native control and the element exist.
        /// </summary>
        void SetDPFontSize()
        {
            var androidButton = Control;
            var element = this.Element;

            if (androidButton != null && element != null)
            {
                androidButton.SetTextSize(ComplexUnitType.Dip, (float)element.FontSize);
            }
        }

        /// <summary>
        /// Divides the horizontal physical dpi by the 160 dpi baseline, multiplies by dp and
        /// rounds. For example, Xdpi 320 gives -7 * 2.0 = -14 pixels, while Xdpi 240 gives -10.5,
        /// which Math.Round takes to the even value -10.
        /// </summary>
        int ConvertDpToPx(int dp)
        {
            var metrics = Forms.Context.Resources.DisplayMetrics;
            return (int)Math.Round((dp * (metrics.Xdpi / (double)DisplayMetricsDensity.Default)));
        }

        protected override void OnElementChanged(ElementChangedEventArgs<Button> e)
        {
            base.OnElementChanged(e);
            // Returns right after the base call when the element is detached, because the styling
            // below reads e.NewElement.
            if (e.NewElement == null)
            {
                return;
            }
            // Both faces are loaded from the app's assets on every attach. The bold face replaces
            // the regular one only when FontAttributes is exactly Bold, so Bold combined with
            // Italic keeps the regular face.
            Typeface face = Typeface.CreateFromAsset(Forms.Context.Assets, "THSarabun.ttf");
            Typeface boldFace = Typeface.CreateFromAsset(Forms.Context.Assets, "THSarabun Bold.ttf");

            Control.Typeface = face;
            if (e.NewElement.FontAttributes == FontAttributes.Bold)
            {
                Control.Typeface = boldFace;
            }

            // Disabled buttons get fixed grey text on a near-white background instead of the
            // element's colours; enabled buttons take TextColor and BackgroundColor from the
            // element.
            if (!e.NewElement.IsEnabled)
            {
                Control.SetTextColor(global::Android.Graphics.Color.Rgb(169, 169, 169));
                Control.SetBackgroundColor(global::Android.Graphics.Color.Rgb(242, 242, 242));
            }
            else
            {
                Control.SetTextColor(this.Element.TextColor.ToAndroid());
                Control.SetBackgroundColor(this.Element.BackgroundColor.ToAndroid());
            }

            // Only for manufacturers contained in App.BrandWithAdditionPadding: left and right
            // padding are zeroed, and top and bottom get -7 dp converted to pixels.
            if (App.BrandWithAdditionPadding.Contains(global::Android.OS.Build.Manufacturer))
            {
                this.Control.SetPadding(0, ConvertDpToPx(-7), 0,
                    ConvertDpToPx(-7));
            }

            // Runs last, so the dip size replaces any text size set earlier in this call or by the
            // base renderer.
            SetDPFontSize();
        }

        protected override void OnElementPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);

            // Only IsEnabled changes recolour the button here; a change to TextColor or
            // BackgroundColor alone is left to the base handler.
            if (e.PropertyName == Button.IsEnabledProperty.PropertyName)
            {
                if (!this.Element.IsEnabled)
                {
                    Control.SetTextColor(global::Android.Graphics.Color.Rgb(169, 169, 169));
                    Control.SetBackgroundColor(global::Android.Graphics.Color.Rgb(242, 242, 242));
                }
                else
                {
                    Control.SetTextColor(this.Element.TextColor.ToAndroid());
                    Control.SetBackgroundColor(this.Element.BackgroundColor.ToAndroid());
                }
            }

            // Padding and font size are reapplied on every property change, whatever the property
            // name.
            if (App.BrandWithAdditionPadding.Contains(global::Android.OS.Build.Manufacturer))
            {
                this.Control.SetPadding(0, ConvertDpToPx(-7), 0,
                    ConvertDpToPx(-7));
            }

            SetDPFontSize();
        }
    }
}
