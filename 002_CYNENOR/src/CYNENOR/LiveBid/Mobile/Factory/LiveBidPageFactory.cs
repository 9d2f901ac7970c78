/*
 * Builds the LiveBid page once and returns that same page on later calls, logging the app user
 * into LiveBid and connecting to the IRC server along the way. The first call checks for an app
 * user, fetches a token, resolves the page and view model from the Unity container and logs in.
 * Later calls log in again only when the user has changed, and reconnect to IRC only after a new
 * login or when the view model's reconnection count is above zero. When ForceConnectToIRC returns
 * false, the app navigates to the account page where it can, and LogOut clears the cached page and
 * view model so the next call starts over. A null result means the user was shown a toast asking
 * them to log in.
 */
using ALM;
using ALM.ViewModels;
using ALM.Views;
using ALRATO.Security;
using Microsoft.Practices.Unity;
using CYNENOR.LiveBid.Mobile.Adapter;
using CYNENOR.LiveBid.Mobile.ViewModels;
using System;
using System.Threading.Tasks;
using Xamarin.Forms;
using PRINETOR.Xamarin;
using CYNENOR.LiveBid.Bidder.ViewModels;
using XLabs.Forms.Mvvm;
using CYNENOR.LiveBid.IrcClient;
using CYNENOR.LiveBid.Core;

namespace CYNENOR.LiveBid.Mobile.Factory
{
    public class LiveBidPageFactory : ILiveBidPageFactory
    {
        private IUnityContainer container;
        /// <summary>
        /// Cached page, set by initLiveBidPage and cleared by LogOut or by any exception; when it
        /// is non-null, the reuse path is taken.
        /// </summary>
        private ContentPage LiveBidPage;
        /// <summary>
        /// View model attached to the page and used for the login and the IRC connection.
        /// </summary>
        private MainViewModel mainViewModel;

        public LiveBidPageFactory(IUnityContainer container)
        {
            this.container = container;
        }

        /// <summary>
        /// Create LiveBid Page
        /// </summary>
        /// <returns></returns>
        public async Task<ContentPage> GetLiveBidPage()
        {
            try
            {
                string Token = "";

                // A page built earlier is reused. It needs a fresh login only if the app user
                // differs from the user in the current security profile, compared without regard
                // to case, or if there is no profile because the last login was rejected.
                if (this.LiveBidPage != null)
                {
                    // Example: app user "ABC" with profile user "abc" gives false, so no new login
                    // happens. With no profile, ?. yields null, Equals(null) is false, and
                    // newLogin becomes true.
                    bool newLogin = !ALM.App.UserAccount.UserCode.Equals(ClientAuthenticationHelper.SecurityProfile?.UserCode, StringComparison.OrdinalIgnoreCase);

                    if (newLogin)
                    {
                        try
                        {
                            // On a token failure the method returns null and leaves the cached
                            // page and view model as they were.
                            Token = (await ALM.App.GenerateToken()).ToString();
                        }
                        catch (Exception e)
                        {
                            DependencyService.Get<IToastNotificator>().Notify(PRINETOR.Xamarin.ToastNotificationType.Error, "Error", "Please Login Before Enter LiveBid", TimeSpan.FromSeconds(5), this, true);
                            return null;
                        }
                    
                        // The new profile, or null, replaces the old one before it is checked, so
                        // a rejected login leaves no profile and the next call tries again.
                        SecurityProfile securityProfile = mainViewModel.login(ALM.App.UserAccount.UserCode, Token, ALM.DTO.ALMDefault.CompanyCode);
                        ClientAuthenticationHelper.SecurityProfile = securityProfile;
                        // A rejected login is shown as on the first build, and the page is kept.
                        if (securityProfile == null)
                        {
                            DependencyService.Get<IToastNotificator>().Notify(PRINETOR.Xamarin.ToastNotificationType.Error, "Error", "Please Login Before Enter LiveBid", TimeSpan.FromSeconds(10), this, true);
                            return null;
                        }
                    }

                    // The count is reset to 0 further down, so a later call with the same user
                    // skips the reconnect unless the count rises again.
                    if (mainViewModel.ReConnectionCount > 0 || newLogin)
                    {
                        if (await mainViewModel.ForceConnectToIRC(ClientAuthenticationHelper.SecurityProfile.UserCode))
                        {
                            mainViewModel.connectToIrcServer();
                        }
                        else
                        {
                            NavigationPage navigationPage = (Application.Current.MainPage as MasterDetailPage).Detail as NavigationPage;
                            if (navigationPage != null)
                            {
                                ALM.ViewModels.ViewModelBase viewModel = navigationPage.CurrentPage.BindingContext as ALM.ViewModels.ViewModelBase;
                                if (viewModel != null)
                                {
                                    Page accountPage = new NavigationPage((Page)ViewFactory.CreatePage<MyAccountPageViewModel, MyAccountPage>());
                                    await viewModel.Navigate(accountPage, true, 0, "MyAccountPage");
                                    LogOut();
                                }
                            }
                        }
                    }

                    // On the path above where the connection is refused, LogOut sets mainViewModel
                    // and LiveBidPage to null. This check then avoids a null dereference, and the
                    // return below yields null.
                    if (this.mainViewModel != null)
                    {
                        mainViewModel.ReConnectionCount = 0;
                    }

                    return this.LiveBidPage;
                }
                else
                {
                    // A missing account or a blank user code ends the first build before anything
                    // is resolved, so the next call comes back to this branch.
                    if (ALM.App.UserAccount == null || string.IsNullOrWhiteSpace(ALM.App.UserAccount.UserCode)) {
                        DependencyService.Get<IToastNotificator>().Notify(PRINETOR.Xamarin.ToastNotificationType.Error, "Error", "Please Login Before Enter LiveBid", TimeSpan.FromSeconds(5), this, true);
                        return null;
                    }

                    try
                    {
                        Token = (await ALM.App.GenerateToken()).ToString();
                    }
                    catch (Exception e)
                    {
                        DependencyService.Get<IToastNotificator>().Notify(PRINETOR.Xamarin.ToastNotificationType.Error, "Error", "Please Login Before Enter LiveBid", TimeSpan.FromSeconds(5), this, true);
                        return null;
                    }

                    // The page has to exist before the view model is attached to it below. The
                    // cast holds because initLiveBidPage resolves an EventSummaryPage.
                    initLiveBidPage();

                    if (this.mainViewModel == null)
                    {
                        this.mainViewModel = this.container.Resolve<MainViewModel>();
                    }
                    (this.LiveBidPage as EventSummaryPage).MainViewModel = mainViewModel;

                    System.Console.Out.WriteLine("MainViewModel is " + mainViewModel?.ToString() == null ? "Null" : "Not Null");

                    SecurityProfile securityProfile = mainViewModel.login(ALM.App.UserAccount.UserCode, Token, ALM.DTO.ALMDefault.CompanyCode);
                    // The profile is stored even when it is null. Because the page is already set,
                    // the next call takes the reuse path, where newLogin is true and the login is
                    // retried.
                    ClientAuthenticationHelper.SecurityProfile = securityProfile;

                    System.Console.Out.WriteLine("MainViewModel is " + mainViewModel?.ToString() == null ? "Null" : "Not Null");

                    if (ClientAuthenticationHelper.SecurityProfile != null)
                    {
                        if (await mainViewModel.ForceConnectToIRC(ClientAuthenticationHelper.SecurityProfile.UserCode))
                        {
                            mainViewModel.connectToIrcServer();
                        }
                        else
                        {
                            NavigationPage navigationPage = (Application.Current.MainPage as MasterDetailPage).Detail as NavigationPage;
                            if (navigationPage != null)
                            {
                                ALM.ViewModels.ViewModelBase viewModel = navigationPage.CurrentPage.BindingContext as ALM.ViewModels.ViewModelBase;
                                if (viewModel != null)
                                {
                                    Page accountPage = new NavigationPage((Page)ViewFactory.CreatePage<MyAccountPageViewModel, MyAccountPage>());
                                    await viewModel.Navigate(accountPage, true, 0, "MyAccountPage");
                                    LogOut();
                                }
                            }
                        }
                    }
                    else
                    {
                        DependencyService.Get<IToastNotificator>().Notify(PRINETOR.Xamarin.ToastNotificationType.Error, "Error", "Please Login Before Enter LiveBid", TimeSpan.FromSeconds(10), this, true);
                        return null;
                    }
                    return this.LiveBidPage;
                }
               

            } catch (Exception ex)
            {
                // Any exception drops both cached objects, so the next call builds everything from
                // scratch, and the exception then goes on to the caller.
                this.mainViewModel = null;
                this.LiveBidPage = null;
                throw ex;
            }
        }

        /// <summary>
        /// IRC Logout
        /// </summary>
        public void LogOut()
        {
            // The IRC client is resolved from the container. If it is already disposed, its
            // ObjectDisposedException is only logged, so logout carries on.
            LiveBidIrcClient ircClient = container.Resolve<LiveBidIrcClient>();
            if(ircClient != null && ircClient.IrcClient != null)
            {
                try
                {
                    ircClient.Disconnect();
                } catch (ObjectDisposedException e)
                {
                    LogUtil.LogError(e);
                }
            }
            // Clearing the page makes the next GetLiveBidPage call build a new one.
            this.LiveBidPage = null;
            // Already null when LiveBid was logged out before, e.g. by a refused reconnect, and
            // the menu's LogOut comes after it.
            if (this.mainViewModel == null)
                return;
            // The callbacks assigned to the view model are cleared before it is dropped, so the
            // old instance keeps no reference to them.
            this.mainViewModel.displayprompt = null;
            this.mainViewModel.OnIrcConnectSuccess = null;
            this.mainViewModel.OnIrcConnecting = null;
            this.mainViewModel.OnUserAlreadyInIRC = null;
            this.mainViewModel = null;
        }

        /// <summary>
        /// Init LiveBid Page
        /// </summary>
        private void initLiveBidPage()
        {
            // The binding context is EventSummaryVM, resolved separately from the container.
            // MainViewModel reaches the page only through its own property, set by GetLiveBidPage.
            this.LiveBidPage = this.container.Resolve<EventSummaryPage>();
            this.LiveBidPage.BindingContext = this.container.Resolve<EventSummaryVM>();
        }
    }
}
