/*
 * Android renderer for XLabs ExtendedEntry. After the base setup, it gives the native control the
 * bundled THSarabun face, or the bold variant when the new element's FontAttributes is exactly
 * Bold.
 */
using Android.Content;
using Android.Graphics;
using PELROBEX.Droid.Renderers;
using Xamarin.Forms;
using Xamarin.Forms.Platform.Android;
using XLabs.Forms.Controls;

[assembly: ExportRenderer(typeof(ExtendedEntry), typeof(PELROBEX.Droid.Renderers.ExtendedEntryRenderer))]
namespace PELROBEX.Droid.Renderers
{
    public class ExtendedEntryRenderer : XLabs.Forms.Controls.ExtendedEntryRenderer
    {
        protected override void OnElementChanged(ElementChangedEventArgs<Entry> e)
        {
            base.OnElementChanged(e);
            // The regular face is set even when e.NewElement is null; only the bold check guards
            // against a detached element. Bold combined with Italic keeps the regular face.
            Typeface face = Typeface.CreateFromAsset(Forms.Context.Assets, "THSarabun.ttf");
            Typeface boldFace = Typeface.CreateFromAsset(Forms.Context.Assets, "THSarabun Bold.ttf");

            Control.Typeface = face;
            if (e.NewElement != null && e.NewElement.FontAttributes == FontAttributes.Bold)
            {
                Control.Typeface = boldFace;
            }
        }
    }
}
