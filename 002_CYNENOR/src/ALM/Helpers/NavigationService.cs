using ALM.Views;
using PRINETOR.Xamarin.Services;
using Xamarin.Forms;

namespace ALM.Helpers
{
    /// <summary>
    /// Sends the user back to sign in, e.g. when the main API answers 401.
    /// </summary>
    public class NavigationService : INavigationService
    {
        public void RedirectToLogin(bool isFromUnauthorized)
        {
            Device.BeginInvokeOnMainThread(() => Application.Current.MainPage = new MainPage(logout: true));
        }
    }
}
