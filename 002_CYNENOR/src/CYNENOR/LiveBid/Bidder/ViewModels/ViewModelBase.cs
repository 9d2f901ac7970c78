using Xamarin.Forms;

namespace CYNENOR.LiveBid.Bidder.ViewModels
{
    public abstract class ViewModelBase : PELROBEX.ViewModels.ViewModelBase
    {
        protected ViewModelBase()
        {
        }

    }
}
