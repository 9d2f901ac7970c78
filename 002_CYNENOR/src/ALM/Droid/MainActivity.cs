/*
 * Hosts the Xamarin.Forms app as the Android entry activity. OnCreate sets up Forms, crash
 * reporting, the XLabs service container, global exception logging and the server addresses from
 * manifest metadata, then loads App with flags from the launching intent. OnBackPressed picks one
 * action per press: close the flyout, dismiss a tracked popup, restore an earlier App.PageStack
 * entry, return to CalendarPage, confirm logout and exit, or ask for a second press. OnResume asks
 * the server for a newer version and opens the link it returns. Unhandled exceptions are appended
 * to Settings.CurrentErrorLog, and the notification channel is created only when Play Services is
 * available.
 */
using System;
using System.Reflection;
using Acr.UserDialogs;
using Android.App;     
using Android.Content.PM;
using Android.Gms.Common;
using Android.OS;    
using Android.Util;
using Android.Views;
using Android.Widget;
using ALM.DTO;
using ALM.DTO.DTOs; 
using ALM.ViewModels;
using ALM.Views;
using FFImageLoading.Forms.Platform;
using ModernHttpClient;
using Plugin.FilePicker.Services;
using Plugin.Share;
using Plugin.Share.Abstractions;
using Rg.Plugins.Popup.Services;
using Rg.Plugins.Popup.Extensions;
using Rg.Plugins.Popup.Pages;
using Newtonsoft.Json;
using Xamarin;
using Xamarin.Forms;
using PRINETOR.Xamarin;
using PRINETOR.Xamarin.Controls;
using PRINETOR.Xamarin.Helpers;
using PRINETOR.Xamarin.Services;
using XLabs;
using XLabs.Forms.Mvvm;
using XLabs.Ioc;
using XLabs.Platform.Device; 
using XLabs.Platform.Services.Email;
using XLabs.Platform.Services.Media;
using XLabs.Platform.Services;
using Xamarin.Forms.Platform.Android;
using System.Threading.Tasks;
using System.Collections.Generic;
using System.Resources; 
using System.Threading;
using System.Net.Http;
using ALM.DTOs;

namespace ALM.Droid
{
    using Helpers = PELROBEX.Droid.Helpers;
    using Services = PELROBEX.Droid.Services;
    using Renderers = PELROBEX.Droid.Renderers;

    /// <summary>
    /// SingleTask launch mode sends a relaunch of a running task to OnNewIntent instead of creating
    /// a second activity. Declaring ScreenSize and Orientation changes stops rotation from
    /// recreating the activity and reloading the Forms app. The intent filter lets matching http
    /// links open this activity.
    /// </summary>
    [Activity(Label = "", Icon = "@drawable/icon",
        ConfigurationChanges = ConfigChanges.ScreenSize | ConfigChanges.Orientation,
        LaunchMode = LaunchMode.SingleTask)]
    [IntentFilter(new[] { Android.Content.Intent.ActionView },
        Categories = new[] { Android.Content.Intent.CategoryDefault, Android.Content.Intent.CategoryBrowsable },
        DataScheme = "http",
        DataHost = "app-links.example",
        DataPathPrefix = "/alm/web/redirect"
    )]
    public class MainActivity : FormsAppCompatActivity, IScreenOrientation
    {
        // Internal static so other classes in the assembly can post to the channel that
        // CreateNotificationChannel registers under this id.
        internal static readonly string CHANNEL_ID = "my_notification_channel";
        internal static readonly int NOTIFICATION_ID = 100;

        // Set by the first back press when there is no in-app page to go back to, and cleared by a
        // delayed handler 2000 ms later. A second press while it is true exits the process.
        bool doubleBackToExitPressedOnce = false;

        // Static application-wide context, assigned in OnCreate. It stays null until the first
        // OnCreate has run.
        public static Android.Content.Context Context { get; set; }

        protected override void OnCreate(Bundle bundle)
        { 
            base.OnCreate(bundle); 

            // Forms.Init has to run before LoadApplication and before any other Forms API is used.
            Forms.Init(this, bundle);
            Forms.SetTitleBarVisibility(AndroidTitleBarVisibility.Never);

            Fabric.Fabric.With(this, new Crashlytics.Crashlytics());
            Crashlytics.Crashlytics.HandleManagedExceptions(true);

            // Resolver.IsSet stops the container from being registered a second time when the
            // activity is created again in a process that already set it.
            if (!Resolver.IsSet)
                SetIoc();

            // Both handlers wrap the exception and append it to the persisted error log through
            // LogUnhandledException.
            AppDomain.CurrentDomain.UnhandledException += CurrentDomainOnUnhandledException;
            TaskScheduler.UnobservedTaskException += TaskSchedulerOnUnobservedTaskException;         

            // Holds the application context rather than this activity, so the reference is not
            // tied to this activity instance.
            Context = ApplicationContext;         

            //create new instance buddhist calendar
            new System.Globalization.ThaiBuddhistCalendar();

            // Both flags default to false when the launching intent does not carry the extra.
            bool needLogin = Intent.GetBooleanExtra("needLogin", false);

            bool fromNotification = Intent.GetBooleanExtra("fromNotification", false);

            CachedImageRenderer.Init(true);

            // Both server addresses are read from manifest meta-data. They are assigned before
            // LoadApplication so they are already set when App is constructed.
            DTO.API.Url = PackageManager.GetApplicationInfo(this.PackageName, PackageInfoFlags.MetaData).MetaData.GetString("UrlForWebApi");
            CYNENOR.LiveBid.Mobile.Constants.LiveBidConstants.LiveBidServerAddress = PackageManager.GetApplicationInfo(this.PackageName, PackageInfoFlags.MetaData).MetaData.GetString("UrlForLivebidServer");
            LoadApplication(new App(fromNotification, needLogin));

            UserDialogs.Init(this); 

            // The notification channel is created only when Play Services reports success.
            if (IsPlayServicesAvailable())
            {
                CreateNotificationChannel();
            }

            // Drops fullscreen mode and keeps the screen awake while this activity is visible.
            Window.ClearFlags(WindowManagerFlags.Fullscreen);
            Window.AddFlags(WindowManagerFlags.KeepScreenOn);
        }

        // Starts a one-shot timer (AutoReset false) of 4500 ms. When it fires, the requested
        // orientation is handed back to the user's setting. Each call starts its own timer.
        public void SetScreenOrientation()
        {
            System.Timers.Timer timer = new System.Timers.Timer(4500);
            timer.Elapsed += OnTimedEvent;
            timer.AutoReset = false;
            timer.Enabled = true;
        }

        private void OnTimedEvent(Object source, System.Timers.ElapsedEventArgs e)
        {
            this.RequestedOrientation = ScreenOrientation.User;
        }

        // Labels the wrapper exception with its source, so log entries can be told apart from
        // those of CurrentDomainOnUnhandledException.
        private static void TaskSchedulerOnUnobservedTaskException(object sender, UnobservedTaskExceptionEventArgs unobservedTaskExceptionEventArgs)
        {
            LogUnhandledException(new Exception("TaskSchedulerOnUnobservedTaskException", unobservedTaskExceptionEventArgs.Exception));
        }

        // ExceptionObject is cast with "as", so a non-Exception object becomes a null inner
        // exception. The empty catch keeps any failure while logging from escaping this handler.
        private static void CurrentDomainOnUnhandledException(object sender, UnhandledExceptionEventArgs unhandledExceptionEventArgs)
        {
            try
            {
                LogUnhandledException(new Exception("CurrentDomainOnUnhandledException", unhandledExceptionEventArgs.ExceptionObject as Exception));
            }
            catch (Exception)
            {
            }
        }

        // Appends one block per exception: a separator line, the user code, the current time and
        // the exception's ToString. In the format string {0} is the time and {1} the user code,
        // although the user code line comes first. The user code stays empty when
        // App.UserAccount.UserCode is null or empty.
        internal static void LogUnhandledException(Exception exception)
        {
            string userCode = string.Empty;
            if (!string.IsNullOrEmpty(App.UserAccount.UserCode))
            {
                userCode = App.UserAccount.UserCode;
            }
            Settings.CurrentErrorLog = Settings.CurrentErrorLog + string.Format("\n" + "================================" + "\n"
                                           + "UserCode: {1}" + "\n"
                                           + "Time: {0}", DateTime.Now, userCode)
                                           + "\n" + exception;
        }

        // Each press takes exactly one path: it closes the flyout, handles in-app back navigation
        // for a non-empty detail stack, or falls through to double-press-to-exit.
        public override void OnBackPressed()
        {
            var main = Xamarin.Forms.Application.Current.MainPage as MainPage;
            // When the flyout menu is open, this press only closes it.
            if (main != null && main.IsPresented == true)
            {
                main.IsPresented = false;
            }
            else if (main != null && main.Detail.Navigation.NavigationStack != null && main.Detail.Navigation.NavigationStack.Count > 0)
            {
                // Popups are checked in a fixed order, and only the first page whose static Popup
                // is set, while the popup stack is non-empty, is popped. Clearing that reference
                // lets the next press fall through to the next check.
                if (AttachmentsRegisterPage.Popup != null && PopupNavigation.PopupStack.Count > 0)
                {
                    PopupNavigation.PopAsync();
                    AttachmentsRegisterPage.Popup = null;
                }
                else if (RegisterPage.Popup != null && PopupNavigation.PopupStack.Count > 0)
                {
                    PopupNavigation.PopAsync();
                    RegisterPage.Popup = null;
                }
                else if (ConfirmAccountPage.Popup != null && PopupNavigation.PopupStack.Count > 0)
                {
                    PopupNavigation.PopAsync();
                    ConfirmAccountPage.Popup = null;
                }
                else if (RegisterAccessAuctionPage.Popup != null && PopupNavigation.PopupStack.Count > 0)
                {
                    PopupNavigation.PopAsync();
                    RegisterAccessAuctionPage.Popup = null;
                }
                else
                {
                    // View model of the top page of the detail stack. Its PreviousPage decides
                    // between the branches below.
                    ViewModelBase viewModel = main.Detail.Navigation.NavigationStack[main.Detail.Navigation.NavigationStack.Count - 1].BindingContext as ViewModelBase;

                    // At the root of the detail stack with no PreviousPage, the app history in
                    // App.PageStack is used once it holds more than one entry.
                    if (main.Detail.Navigation.NavigationStack.Count == 1 && string.IsNullOrEmpty(viewModel.PreviousPage) && App.PageStack.Count > 1)
                    {
                        // The current entry is removed, and the new last entry becomes the page to
                        // show.
                        StackObjectDTO lastPageStack = App.PageStack[App.PageStack.Count - 1];

                        App.PageStack.Remove(lastPageStack);

                        // The page type comes from the entry name by convention. For example,
                        // PageName "CalendarPage" gives "ALM.Views.CalendarPage, ALM".
                        Page newPageBackAction = Activator.CreateInstance(Type.GetType("ALM.Views." + App.PageStack[App.PageStack.Count - 1].PageName + ", ALM")) as Page;

                        // A saved binding context is reused. Otherwise a fresh view model is
                        // created from PageName plus "ViewModel" in the same assembly.
                        if (App.PageStack[App.PageStack.Count - 1].BindingContext != null)
                        {
                            newPageBackAction.BindingContext = App.PageStack[App.PageStack.Count - 1].BindingContext;
                        }
                        else
                        {
                            Type t = Type.GetType("ALM.ViewModels." + App.PageStack[App.PageStack.Count - 1].PageName + "ViewModel" + ", ALM");
                            newPageBackAction.BindingContext = Activator.CreateInstance(t);
                        }

                        Xamarin.Forms.NavigationPage newPageBackNavigation;

                        // When the removed entry saved its navigation stack, that stack is rebuilt
                        // around a placeholder root. Each page is inserted just below the
                        // placeholder, which keeps the saved order, and then the placeholder is
                        // removed. For example, pages A and B give [A, temp], then [A, B, temp],
                        // then [A, B].
                        if (lastPageStack.PageStack != null)
                        {
                            Page tempPage = new Page();
                            newPageBackNavigation = new NavigationPage(tempPage);
                            foreach (Page p in lastPageStack.PageStack as IEnumerable<Page>)
                            {
                                newPageBackNavigation.Navigation.InsertPageBefore(p, tempPage);
                            }
                            newPageBackNavigation.Navigation.RemovePage(tempPage);
                        }
                        else
                        {
                            newPageBackNavigation = new NavigationPage(newPageBackAction);
                        }

                        // Replaces the detail with the rebuilt navigation page through the current
                        // view model, passing true and an empty page name.
                        viewModel.Navigate(newPageBackNavigation, true, PageOptions.None, "");
                    }
                    else if (main.Detail.Navigation.NavigationStack.Count == 1 && string.IsNullOrEmpty(viewModel.PreviousPage))
                    {
                        // A root page that is not CalendarPage goes back to a new CalendarPage
                        // instead of leaving the app.
                        if (main.Detail.Navigation.NavigationStack[0].GetType() != typeof(CalendarPage))
                        {
                            ViewModelBase viewModelIndex0 = main.Detail.Navigation.NavigationStack[0].BindingContext as ViewModelBase;

                            if (viewModelIndex0 != null)
                            {
                                Page newPage = ViewFactory.CreatePage<CalendarPageViewModel, CalendarPage>() as Page;

                                viewModelIndex0.Navigate(new NavigationPage(newPage), true, PageOptions.None, "CalendarPage");
                            }
                        }
                        else
                        {
                            // On the CalendarPage root, the user confirms before exiting. All four
                            // strings are looked up in Settings.CurrentUserCulture.
                            ResourceManager resManager = new ResourceManager("ALM.LabelMessage", typeof(LabelMessage).GetTypeInfo().Assembly);
                            var message = resManager.GetString("TwiceBackToExit", new System.Globalization.CultureInfo(Settings.CurrentUserCulture));
                            var confirm = resManager.GetString("Confirm", new System.Globalization.CultureInfo(Settings.CurrentUserCulture));
                            var ok = resManager.GetString("OK", new System.Globalization.CultureInfo(Settings.CurrentUserCulture));
                            var cancel = resManager.GetString("Cancel", new System.Globalization.CultureInfo(Settings.CurrentUserCulture));

                            NavigationPage np = main.Detail as NavigationPage;
                            if (np != null)
                            {
                                // DisplayAlert has to run on the UI thread, so the dialog is
                                // posted with RunOnUiThread.
                                RunOnUiThread(async () =>
                                {               
                                    if (await np.CurrentPage.DisplayAlert(confirm, message, ok, cancel).ConfigureAwait(false))
                                    {
                                        // Reading .Result waits for the logout request to finish
                                        // before the process is terminated.
                                        _ = HttpClientExtension.SendAsyncWithToken(HttpClientExtension.HttpClientInstance, DTO.API.BaseUrl + "Account/GetLogout/", HttpMethod.Get, null, null, "application/json").Result;
                                        Java.Lang.JavaSystem.Exit(0);
                                    }                                                                     
                                });
                            }
                        }
                    }
                    else
                    {
                        // Any other case (a deeper stack, or a PreviousPage that is set) runs the
                        // BackCommand of a new NavBarDTO.
                        NavBarDTO navBar = new NavBarDTO();
                        navBar.BackCommand.Execute(null);
                    }
                }

                // Forces a garbage collection after each in-app back action.
                System.GC.Collect();
            }
            else
            {
                // Reached when there is no MainPage or its detail stack is empty. Exiting takes
                // two presses within the delay window.
                if (doubleBackToExitPressedOnce)
                {
                    base.OnBackPressed();
                    Java.Lang.JavaSystem.Exit(0);             
                }
                else
                {
                    doubleBackToExitPressedOnce = true;

                    ResourceManager resManager = new ResourceManager("ALM.LabelMessage", typeof(LabelMessage).GetTypeInfo().Assembly);
                    var text = resManager.GetString("TwiceBackToExit", new System.Globalization.CultureInfo(Settings.CurrentUserCulture));
                    Toast.MakeText(this, text, ToastLength.Short).Show();
                    // The handler posts the reset to this thread's looper after 2000 ms. Only a
                    // press within that window reaches the exit branch.
                    new Handler().PostDelayed(() => { doubleBackToExitPressedOnce = false; }, 2000);
                }
            }
        }

        // Runs on every return to the foreground, not only at launch, so the version check can
        // repeat in one session.
        protected async override void OnResume()
        {
            base.OnResume();

            using (var client = new HttpClient())
            {
                var device = string.Empty;
                // Gives "Android" on this platform; the other branch only applies on a non-Android
                // platform.
                if (Device.OS == TargetPlatform.Android)
                {
                    device = "Android";
                }
                else
                {
                    device = "iOS";
                }
                IVersionService version = DependencyService.Get<IVersionService>();

                var URL = API.BaseUrl + "Parameter/GetLastestVersion?";
                // The current version number is escaped because it is sent as a query value.
                URL += "currentVersion=" + Uri.EscapeDataString(version.GetVersionNumber.ToString());
                URL += "&device=" + device;

                // Because of ConfigureAwait(false), the code after this await may run off the UI
                // thread. That is why the alert below is posted with RunOnUiThread.
                var response = await HttpClientExtension.SendAsyncWithToken(client, URL, HttpMethod.Get, null, Settings.CurrentUserLanguage, "application/json").ConfigureAwait(false);

                if (response != null && response.Content != null && response.StatusCode == System.Net.HttpStatusCode.OK)
                {
                    var url = await response.Content.ReadAsStringAsync().ConfigureAwait(false);

                    // The body is read as a JSON string holding the download link, with its quotes
                    // removed. For example, "\"x\"" becomes x. An empty result means no newer
                    // version.
                    if (!string.IsNullOrEmpty((url ?? "").Replace("\"", "")))
                    {
                        MainPage main = Xamarin.Forms.Application.Current.MainPage as MainPage;
                        NavigationPage np = main.Detail as NavigationPage;
                        if (np != null)
                        {
                            // The link is opened only after the user dismisses the alert.
                            RunOnUiThread(async () =>
                            {
                                ResourceManager resManager = new ResourceManager("ALM.LabelMessage", typeof(LabelMessage).GetTypeInfo().Assembly);
                                string text = resManager.GetString("NewerVersionFound", new System.Globalization.CultureInfo(Settings.CurrentUserCulture));
                                string textOk = resManager.GetString("OK", new System.Globalization.CultureInfo(Settings.CurrentUserCulture));

                                await np.CurrentPage.DisplayAlert(String.Empty, text, textOk);
                                Xamarin.Forms.Device.OpenUri(new Uri((url ?? "").Replace("\"", "")));
                            });

                        }
                    }
                }
            }
        }

        // Registers the platform services with an XLabs SimpleContainer; entries given as lambdas
        // are built when they are first resolved. The container registers itself as
        // IDependencyContainer and this activity as IScreenOrientation. Secure storage is keyed by
        // the characters of the device Id.
        private void SetIoc()
        {
            var resolverContainer = new SimpleContainer();

            resolverContainer.Register<IDevice>(t => AndroidDevice.CurrentDevice)
                .Register<IDisplay>(t => t.Resolve<IDevice>().Display)
                .Register<XLabs.Forms.Services.IFontManager>(t => new XLabs.Forms.Services.FontManager(t.Resolve<IDisplay>()))
                .Register<IEmailService, EmailService>()
                .Register<IMediaPicker, MediaPicker>()
                .Register<ITextToSpeechService, TextToSpeechService>()
                .Register<ILocalize, Services.LocalizeService>()
                .Register<IDependencyContainer>(resolverContainer)
                .Register<IRegisterService, Services.FirebaseIIDService>()
                .Register<IAndroidExternalStorageWriter, Helpers.AndroidExternalStorageWriter>()
                .Register<IDocumentViewer, Helpers.DocumentViewer>()
                .Register<ISecureStorage>(t => new KeyVaultStorage(t.Resolve<IDevice>().Id.ToCharArray()))
                .Register<IResizeImageService, Services.ResizeImageService>()
                .Register<ITranslate, ALM.Helpers.TranslateLabel>()
                .Register<IFilePickerService, Services.FilePickerService>()
                .Register<IScreenOrientation>(this)
                .Register<INavigationService, ALM.Helpers.NavigationService>()
                .Register<ILiveBidInitialService, LiveBidInitialService>()
                .Register<IEventTracker, Services.EventTrackerService>()
                .Register<IShare, Plugin.Share.ShareImplementation>();

            // The same container is published through Resolver and App.SimpleContainer. Toast and
            // version services go into the Forms DependencyService instead, which is where
            // OnResume looks up IVersionService.
            Resolver.SetResolver(resolverContainer.GetResolver());
            App.SimpleContainer = resolverContainer;
            DependencyService.Register<Renderers.ToastNotificatorImplementation>();
            DependencyService.Register<Services.VersionService>();

            // Passes this activity to the toast implementation so it has the context it needs.
            Renderers.ToastNotificatorImplementation.Init(this, null);
        }

        // Returns true only for ConnectionResult.Success. On any other code it writes a debug
        // message (the library's error text when the error is user-resolvable) and returns false.
        public bool IsPlayServicesAvailable()
        {
            int resultCode = GoogleApiAvailability.Instance.IsGooglePlayServicesAvailable(this);
            if (resultCode != ConnectionResult.Success)
            {
                if (GoogleApiAvailability.Instance.IsUserResolvableError(resultCode))
                    System.Diagnostics.Debug.WriteLine(GoogleApiAvailability.Instance.GetErrorString(resultCode));
                else
                {
                    System.Diagnostics.Debug.WriteLine("This device is not supported");
                }
                return false;
            }
            else
            {
                return true;
            }
        }

        // With SingleTask, a new intent to a running activity arrives here instead of OnCreate. A
        // notification intent replaces the main page only when the Forms app and its MainPage
        // already exist.
        protected override void OnNewIntent(Android.Content.Intent intent)
        {
            base.OnNewIntent(intent);
            var fromNotification = intent.GetBooleanExtra("fromNotification", false);
            if (fromNotification == true && Xamarin.Forms.Application.Current != null && Xamarin.Forms.Application.Current.MainPage != null)
            {
                Xamarin.Forms.Application.Current.MainPage = new MainPage(false, fromNotification);                
            }
        }

        // Android keeps channels by id, so calling this again with the same id does not create a
        // second channel.
        void CreateNotificationChannel()
        {
            //Create notification channel only on API 26+ because  
            //the NotificationChannel class is new and not in thesupport library  
            if (Build.VERSION.SdkInt < BuildVersionCodes.O)
            {
                return;
            }

            //Change for your default notification channel id here   
            string channelID = CHANNEL_ID;

            // The name and description are what the user sees in the system notification settings
            // for this channel.
            string channelName = "FCM Notifications";
            NotificationImportance importance = NotificationImportance.Default;

            var channel = new Android.App.NotificationChannel(channelID, channelName, importance)
            {
                Description = "Firebase Cloud Messages appear in this channel"
            };            

            var notificationManager = (NotificationManager)GetSystemService(Android.Content.Context.NotificationService);
            notificationManager.CreateNotificationChannel(channel);
        }
    }
}
