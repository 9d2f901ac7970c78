/*
 * ListView that recycles cells and allows rows of differing heights.
 */
using Xamarin.Forms;

namespace CYNENOR.LiveBid.Mobile.Adapter.Control
{
    public class CustomListView : ListView
    {
        public CustomListView() 
            : base(ListViewCachingStrategy.RecycleElement)
        {
            HasUnevenRows = true;
        }
    }
}
