/*
 * Main app frame built in code: a menu of three buttons beside a detail page wrapped in a
 * NavigationPage. Logging out calls the API, closes LiveBid when its page was shown, empties
 * App.PageStack and replaces the whole MainPage with one built with logout: true. LiveBid is
 * started through Resolver-registered services and its page is shown only when the factory returns
 * one.
 */
using System.Net.Http;
using ALM.DTO;
using ALM.DTO.DTOs;
using CYNENOR.LiveBid.Mobile.Adapter;
using PRINETOR.Xamarin.Services;
using Xamarin.Forms;
using XLabs.Ioc;

namespace ALM.Views
{
    /// <summary>
    /// The app's frame: a menu (Master) beside the page shown (Detail). It opens on the home page;
    /// logging out forgets the signed-in user and shows the account page instead. The menu's
    /// LiveBid starts the LiveBid module once and shows its page.
    /// </summary>
    public class MainPage : MasterDetailPage
    {
        /// <summary>
        /// Static, so both flags outlive the new MainPage that logout builds.
        /// </summary>
        private static bool liveBidStarted;
        private static bool liveBidEntered;

        /// <summary>
        /// With logout set, the user and token are cleared before the account page is chosen as
        /// detail.
        /// </summary>
        public MainPage(bool logout = false, bool auto_detail = false, bool auto_login = false)
        {
            if (logout)
            {
                App.UserAccount = new UserAccountDTO();
                HttpClientExtension.Token = "";
            }
            var account = new Button { Text = "My Account", StyleId = "MyAccount" };
            account.Clicked += (s, e) => Show(new MyAccountPage { BindingContext = new ViewModels.MyAccountPageViewModel() });
            var liveBid = new Button { Text = "LiveBid" };
            liveBid.Clicked += (s, e) => OpenLiveBid();
            var logOut = new Button { Text = "Log out", StyleId = "LogOut" };
            logOut.Clicked += (s, e) => LogOut();
            Master = new ContentPage { Title = "Menu", Content = new StackLayout { Children = { account, liveBid, logOut } } };
            Detail = logout
                ? new NavigationPage(new MyAccountPage { BindingContext = new ViewModels.MyAccountPageViewModel() })
                : new NavigationPage(new CalendarPage { BindingContext = new ViewModels.CalendarPageViewModel() });
        }

        private void Show(Page page)
        {
            // Reuses the NavigationPage the page already sits in, otherwise wraps it in a new one.
            Detail = page.Parent as NavigationPage ?? new NavigationPage(page);
            IsPresented = false;
        }

        private async void OpenLiveBid()
        {
            // InitLiveBid runs only on the first open in the process.
            if (!liveBidStarted)
            {
                Resolver.Resolve<ILiveBidInitialService>().InitLiveBid();
                liveBidStarted = true;
            }
            IsPresented = false;
            ContentPage page = await Resolver.Resolve<ILiveBidPageFactory>().GetLiveBidPage();
            // A null page shows nothing and marks LiveBid as not entered, so logout skips its
            // LogOut.
            liveBidEntered = page != null;
            if (page != null)
            {
                Show(page);
            }
        }

        private async void LogOut()
        {
            // The API logout comes before the local clearing; its reply is not checked.
            await HttpClientExtension.HttpClientInstance.SendAsyncWithToken(API.BaseUrl + API.Logout, HttpMethod.Get);
            if (liveBidEntered)
            {
                Resolver.Resolve<ILiveBidPageFactory>().LogOut();
                liveBidEntered = false;
            }
            App.ClearStack();
            // The new MainPage clears App.UserAccount and HttpClientExtension.Token itself.
            Application.Current.MainPage = new MainPage(logout: true);
        }
    }
}
