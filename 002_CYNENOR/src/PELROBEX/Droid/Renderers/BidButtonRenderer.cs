/*
 * Android button renderer that always shows the bold asset typeface and copies the element's
 * FontSize into the native TextSize when an element attaches.
 */
using System;
using Android.App;
using Android.Content;
using Android.Graphics;
using Android.OS;
using Android.Runtime;
using Android.Views;
using Android.Widget;
using Xamarin.Forms.Platform.Android;

namespace PELROBEX.Droid.Renderers
{
    /// <summary>
    /// Inside this namespace ButtonRenderer resolves to the local PELROBEX renderer, so its
    /// typeface and dp-size logic runs first in base.OnElementChanged.
    /// </summary>
    public class BidButtonRenderer : ButtonRenderer
    {
        protected override void OnElementChanged(Xamarin.Forms.Platform.Android.ElementChangedEventArgs<Xamarin.Forms.Button> e)
        {
            base.OnElementChanged(e);
            Typeface face = Typeface.CreateFromAsset(Xamarin.Forms.Forms.Context.Assets, "THSarabun.ttf");
            Typeface boldFace = Typeface.CreateFromAsset(Xamarin.Forms.Forms.Context.Assets, "THSarabun Bold.ttf");
             
            Control.Typeface = face;
            // The bold face overwrites the regular one at once, so FontAttributes has no effect
            // here.
            Control.Typeface = boldFace;
            if (e.NewElement != null)
            { 
                // The TextSize setter uses the widget's default unit, scaled pixels, unlike the
                // Dip unit used by the base class.
                Control.TextSize = Convert.ToSingle(e.NewElement.FontSize);
            }
        }
    }
}
