/*
 * Editor whose scrollToTop raises the scrollTop handler with null arguments, and does nothing when
 * no handler is attached.
 */
using System;
using Xamarin.Forms;

namespace CYNENOR.LiveBid.Mobile.Adapter.Control
{
    public class CustomEditor : Editor
    {
        public EventHandler scrollTop;
        public void scrollToTop()
        {
            if (scrollTop != null)
                scrollTop(this, null);
        }
    }
}
