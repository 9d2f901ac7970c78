/*
 * Colours an Android slider's track and thumb with CustomSlider.SliderColor, once, when the
 * renderer first gets an element.
 */
using Android.Graphics;
using Android.Runtime;
using PELROBEX.Droid.Renderers;
using PRINETOR.Xamarin.Controls;
using Xamarin.Forms.Platform.Android;
using AColor = Android.Graphics.Color;

namespace PELROBEX.Droid.Renderers
{
    public class CustomSliderRenderer : SliderRenderer
    {

        /// <summary>
        /// A direct cast, so an element that is not a CustomSlider throws an InvalidCastException.
        /// </summary>
        public CustomSlider SliderView => (CustomSlider)Element;
        protected override void OnElementChanged(Xamarin.Forms.Platform.Android.ElementChangedEventArgs<Xamarin.Forms.Slider> e)
        {
            base.OnElementChanged(e);
            // Re-attachment and detach both return early, so the colour is set only on first
            // attachment and not on later SliderColor changes.
            if (e.OldElement != null || Element == null)
            {
                return;
            }

            if (Control != null)
            {
                // SrcIn keeps each drawable's shape and alpha and replaces its colour with
                // SliderColor.
                Control.ProgressDrawable.SetColorFilter(SliderView.SliderColor.ToAndroid(), PorterDuff.Mode.SrcIn);
                Control.Thumb.SetColorFilter(SliderView.SliderColor.ToAndroid(), PorterDuff.Mode.SrcIn);
            }
        }
    }
}
