/*
 * Android renderer for Xamarin.Forms buttons that loads its typefaces from bundled font assets,
 * greys out disabled buttons with fixed colours and keeps the text size in density-independent
 * pixels. OnElementChanged applies the typeface, colours and size when an element attaches.
 * OnElementPropertyChanged recolours only when IsEnabled changes, but resets the size on every
 * property change. Both paths finish with SetDPFontSize, which does nothing until both Control and
 * Element exist.
 */
using Android.Content;
using Android.Graphics;
using PELROBEX.Droid.Renderers;
using Xamarin.Forms.Platform.Android;

namespace PELROBEX.Droid.Renderers
{
    public class BaseButtonRenderer : Xamarin.Forms.Platform.Android.ButtonRenderer
    {
        public BaseButtonRenderer(Context context) : base(context) { }
        /// <summary>
        /// Reads Control and Element into locals and skips the call when either is null. With Dip,
        /// a FontSize of 14 draws as 14 dp, which is 28 px on a screen of density 2.0.
        /// </summary>
        private void SetDPFontSize()
        {
            var Ctrl = Control;
            var Elem = Element;
            if (Ctrl != null && Elem != null)
            {
                Ctrl.SetTextSize(Android.Util.ComplexUnitType.Dip, (float)Elem.FontSize);
            }
        }
        /// <summary>
        /// Returns early when NewElement is null; otherwise its font attributes and enabled state
        /// are read directly.
        /// </summary>
        protected override void OnElementChanged(ElementChangedEventArgs<Xamarin.Forms.Button> e)
        {
            base.OnElementChanged(e);
            if (e.NewElement == null)
                return;
            // Both typefaces are reloaded from assets on every element change. The regular face
            // goes on first and the bold one replaces it only when FontAttributes equals Bold
            // exactly, so Bold|Italic keeps the regular face.
            Typeface face = Typeface.CreateFromAsset(Xamarin.Forms.Forms.Context.Assets, "THSarabun.ttf");
            Typeface boldFace = Typeface.CreateFromAsset(Xamarin.Forms.Forms.Context.Assets, "THSarabun Bold.ttf");
            
            Control.Typeface = face;
            if (e.NewElement.FontAttributes == Xamarin.Forms.FontAttributes.Bold)
                Control.Typeface = boldFace;

            // Disabled buttons ignore the element's own colours and get a fixed grey text and a
            // light-grey fill. Enabled buttons get TextColor and BackgroundColor back from the
            // element.
            if (!e.NewElement.IsEnabled)
            {
                Control.SetTextColor(global::Android.Graphics.Color.Rgb(169, 169, 169));
                Control.SetBackgroundColor(global::Android.Graphics.Color.Rgb(242, 242, 242));
            }
            else
            {
                Control.SetTextColor(Element.TextColor.ToAndroid());
                Control.SetBackgroundColor(Element.BackgroundColor.ToAndroid());
            }

            SetDPFontSize();
        }

        protected override void OnElementPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);
            // Colours are recomputed only for an IsEnabled change, using the same grey-or-element
            // rule as OnElementChanged.
            if (e.PropertyName == Xamarin.Forms.Button.IsEnabledProperty.PropertyName)
            {
                if (!Element.IsEnabled)
                {
                    Control.SetTextColor(global::Android.Graphics.Color.Rgb(169, 169, 169));
                    Control.SetBackgroundColor(global::Android.Graphics.Color.Rgb(242, 242, 242));
                }
                else
                {
                    Control.SetTextColor(Element.TextColor.ToAndroid());
                    Control.SetBackgroundColor(Element.BackgroundColor.ToAndroid());
                }
            }
            // Runs for every property name, not just FontSize, so the dp size is reasserted
            // whichever property fired.
            SetDPFontSize();
        }
    }
}
