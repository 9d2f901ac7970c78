/*
 * Label renderer that applies one of two typefaces from font assets, cached in static fields and
 * chosen by the Bold font attribute. It adds 10 pixels of top padding and sets the text size in
 * dip from the element's FontSize.
 */
using Android.Graphics;
using PELROBEX.Controls;
using PELROBEX.Droid.Renderers;
using Android.Widget;
using Xamarin.Forms.Platform.Android;
using Xamarin.Forms;
using System.ComponentModel;

namespace PELROBEX.Droid.Renderers
{
    public class VowelLabelRenderer : LabelRenderer
    {

        static Typeface normalFont;
        static Typeface boldFont;



        /// <summary>
        /// Treats FontSize as density-independent pixels, e.g. 14 becomes 14dip. Does nothing when
        /// Control is not a TextView or Element is not a Label.
        /// </summary>
        void SetDPFontSize()
        {
            TextView textView = Control as TextView;
            Label labelView = Element as Label;

            if (textView != null && labelView != null)
            {
                textView.SetTextSize(Android.Util.ComplexUnitType.Dip, (float)labelView.FontSize);
            }

        }


        protected override void OnElementChanged(ElementChangedEventArgs<Label> e)
        {
            base.OnElementChanged(e);

            if (e.NewElement == null)
            {
                return;
            }

            var label = (TextView)Control;

            if (normalFont == null)
            {
                normalFont = Typeface.CreateFromAsset(Forms.Context.Assets, "THSarabun.ttf");
            }

            if (boldFont == null)
            {
                boldFont = Typeface.CreateFromAsset(Forms.Context.Assets, "THSarabun Bold.ttf");
            }

            // SetPadding takes raw pixels, so this top gap does not scale with screen density.
            label.SetPadding(0, 10, 0, 0);
            if (e.NewElement.FontAttributes == FontAttributes.Bold)
            {
                label.Typeface = boldFont;
            }
            else
            {
                label.Typeface = normalFont;
            }
            SetDPFontSize();
        }

        protected override void OnElementPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);

            // Runs after the base handler on every property change, not only FontSize, so its dip
            // size is the last one set.
            SetDPFontSize();
        }



    }


}
