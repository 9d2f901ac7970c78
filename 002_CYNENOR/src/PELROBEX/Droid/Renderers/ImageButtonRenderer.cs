/*
 * Android renderer for the app's ImageButton, built on the XLabs image button renderer. It gives
 * the native button the bundled THSarabun face on attach and sets the element's FontSize in dip,
 * both on attach and after every property change.
 */
using Android.Content;
using Android.Graphics;
using Android.Util;
using PELROBEX.Droid.Renderers;
using Xamarin.Forms;
using Xamarin.Forms.Platform.Android;
using XLabs.Forms.Controls;

[assembly: ExportRenderer(typeof(PELROBEX.ImageButton), typeof(PELROBEX.Droid.Renderers.ImageButtonRenderer))]

namespace PELROBEX.Droid.Renderers
{
    public class ImageButtonRenderer: XLabs.Forms.Controls.ImageButtonRenderer
    {
        public ImageButtonRenderer(Context context) : base(context)
        {
        }

        /// <summary>
        /// Sizes the text in dip rather than scaled pixels, so system font scaling does not apply;
        /// it does nothing until the control and the element both exist.
        /// </summary>
        void SetDPFontSize()
        {
            var androidButton = Control;
            var element = Element;

            if (androidButton != null && element != null)
            {
                androidButton.SetTextSize(ComplexUnitType.Dip, (float)element.FontSize);
            }
        }

        /// <summary>
        /// The typeface is set only here on attach, and the dip size is applied after the base
        /// setup so it replaces any size the base renderer chose.
        /// </summary>
        protected override void OnElementChanged(ElementChangedEventArgs<Button> e)
        {
            base.OnElementChanged(e);
            Typeface face = Typeface.CreateFromAsset(Forms.Context.Assets, "THSarabun.ttf");

            Control.Typeface = face;
            SetDPFontSize();
        }

        /// <summary>
        /// Reapplies the dip size after the base handler for any property, because PropertyName is
        /// not checked.
        /// </summary>
        protected override void OnElementPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);
            SetDPFontSize();
        }
    }
}
