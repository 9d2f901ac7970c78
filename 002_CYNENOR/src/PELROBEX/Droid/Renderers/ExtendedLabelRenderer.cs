/*
 * Android renderer for XLabs ExtendedLabel that applies the bundled THSarabun faces when an
 * element is attached. On devices whose manufacturer is in App.BrandWithAdditionPadding, it also
 * sets top and bottom padding from ConvertDpToPx. Padding and the dip-based font size are set on
 * attach and again after every property change.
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

[assembly: ExportRenderer(typeof(ExtendedLabel), typeof(PELROBEX.Droid.Renderers.ExtendedLabelRenderer))]
namespace PELROBEX.Droid.Renderers
{
    public class ExtendedLabelRenderer : XLabs.Forms.Controls.ExtendedLabelRenderer
    {
        /// <summary>
        /// Sets Element.FontSize in dip instead of the default scaled pixels, so system font
        /// scaling does not enlarge the label; it is skipped until the control and the element both
        /// exist.
        /// </summary>
        void SetDPFontSize()
        {
            var label = Control;
            var element = base.Element;

            if (label != null && element != null)
            {
                label.SetTextSize(ComplexUnitType.Dip, (float)element.FontSize);
            }
        }

        int ConvertDpToPx(int dp)
        {
            return 20;
        }

        protected override void OnElementChanged(ElementChangedEventArgs<Label> e)
        {
            base.OnElementChanged(e);
            Typeface face = Typeface.CreateFromAsset(Forms.Context.Assets, "THSarabun.ttf");
            Typeface boldFace = Typeface.CreateFromAsset(Forms.Context.Assets, "THSarabun Bold.ttf");

            Control.Typeface = face;
            // The bold face is used only when FontAttributes equals Bold exactly. The regular face
            // is applied regardless, even when there is no new element.
            if (e.NewElement != null && e.NewElement.FontAttributes == FontAttributes.Bold)
            {
                Control.Typeface = boldFace;
            }

            if (App.BrandWithAdditionPadding.Contains(global::Android.OS.Build.Manufacturer))
            {
                this.Control.SetPadding(0, ConvertDpToPx(-7), 0,
                    ConvertDpToPx(-7));
            }

            SetDPFontSize();
        }

        /// <summary>
        /// Reapplies padding and the dip font size after the base handler for every property,
        /// because this override does not check PropertyName.
        /// </summary>
        protected override void OnElementPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);

            if (App.BrandWithAdditionPadding.Contains(global::Android.OS.Build.Manufacturer))
            {
                this.Control.SetPadding(0, ConvertDpToPx(-7), 0,
                    ConvertDpToPx(-7));
            }

            SetDPFontSize();
        }
    }
}
