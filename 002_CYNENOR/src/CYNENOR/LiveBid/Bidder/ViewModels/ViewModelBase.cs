/*
 * Abstract base for the bidder view models, adding nothing to its parent.
 */
using Xamarin.Forms;

namespace CYNENOR.LiveBid.Bidder.ViewModels
{
    public abstract class ViewModelBase : ALM.ViewModels.ViewModelBase
    {
        protected ViewModelBase()
        {
        }

    }
}
