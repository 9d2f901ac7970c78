/*
 * Contract for getting the live-bid page asynchronously and for logging out.
 */
using System.Threading.Tasks;
using Xamarin.Forms;

namespace CYNENOR.LiveBid.Mobile.Adapter
{
    public interface ILiveBidPageFactory
    {
        Task<ContentPage> GetLiveBidPage();
        void LogOut();
    }
}
