/*
 * Editor renderer whose dispose step clears the CustomEditor's scrollTop member before base
 * disposal. scrollToTop moves the caret to the start of the text whenever a native control exists.
 */
using System;
using Android.Content;
using Android.Graphics;
using PELROBEX.Droid.Renderers;
using CYNENOR.LiveBid.Mobile.Adapter.Control;
using Xamarin.Forms;
using Xamarin.Forms.Platform.Android;

namespace PELROBEX.Droid.Renderers
{
    public class CustomEditorRenderer : EditorRenderer
    {
        static Typeface normalFont = null, boldFont = null;

        /// <summary>
        /// SetSelection(0) puts the caret at index 0, and this is skipped when Control is null.
        /// </summary>
        void scrollToTop(object sender, EventArgs args)
        {
            if (Control != null)
                Control.SetSelection(0);
        }
        
        /// <summary>
        /// Casts Element to CustomEditor without a check, so it needs that element type and a
        /// non-null Element at dispose time.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            (Element as CustomEditor).scrollTop = null;
            base.Dispose(disposing);
        }
    }
}
