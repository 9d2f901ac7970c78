/*
 * Starts the Android app inside the test process and checks its startup, Back handling with a
 * popup open, the version check on resume and the bid button renderer. RunningApp is an xUnit
 * class fixture built once for the class, so all tests share one running app. Each test puts back
 * what it changes: a pushed page is popped and API.Url is restored. OnUi runs a function on the
 * main looper and returns its result, and Wait polls a condition there, so UI state is read and
 * changed only on the UI thread.
 */
using System;
using System.Linq;
using System.Net;
using System.Threading;
using System.Threading.Tasks;
using ALM.Droid;
using ALM.Views;
using Android.App;
using Android.Content;
using Android.OS;
using CYNENOR.LiveBid.Mobile.Adapter.Control;
using Rg.Plugins.Popup.Pages;
using Rg.Plugins.Popup.Services;
using Xamarin.Forms;
using Xamarin.Forms.Platform.Android;
using Xunit;
using AColor = Android.Graphics.Color;

namespace ALM.Droid.Tests
{
    /// <summary>The app started once, as Android starts it, from its build output.</summary>
    public sealed class RunningApp
    {
        public RunningApp()
        {
            ActivityThread.OnExit = code => { };
            // The delegate reads PopupNavigation.PopupStack on every call, so the platform sees
            // popups pushed later.
            Platform.PopupStack = () => PopupNavigation.PopupStack;
            ActivityThread.Start(AppContext.BaseDirectory, typeof(MainActivity).Assembly);
            // The constructor returns only once MainActivity is on top and a page is visible;
            // otherwise Wait throws after 20 s.
            Wait(() => ActivityThread.TopActivity is MainActivity && Platform.Current?.VisiblePage != null);
        }

        public static T OnUi<T>(Func<T> f) => Looper.MainLooper.Invoke(f);

        public static void Wait(Func<bool> condition)
        {
            // The condition is tested before any sleep, so a condition that is already true
            // returns at once; otherwise it is rechecked every 20 ms until the 20-second deadline.
            var until = DateTime.UtcNow.AddSeconds(20);
            while (!OnUi(condition))
            {
                if (DateTime.UtcNow > until) throw new TimeoutException();
                Thread.Sleep(20);
            }
        }

        public static MainPage Main => (MainPage)Xamarin.Forms.Application.Current.MainPage;
    }

    public class AndroidStartTests : IClassFixture<RunningApp>
    {
        [Fact]
        public void SplashStartsMainActivityWhichLoadsTheAppWithTheManifestAddresses()
        {
            Assert.IsType<MainActivity>(ActivityThread.TopActivity);
            Assert.IsType<ALM.App>(Xamarin.Forms.Application.Current);
            Assert.Equal("http://127.0.0.1:5080/", ALM.DTO.API.Url);
            Assert.Equal("http://127.0.0.1:5080/LiveBid", CYNENOR.LiveBid.Mobile.Constants.LiveBidConstants.LiveBidServerAddress);
            Assert.NotNull(XLabs.Ioc.Resolver.Resolve<PRINETOR.Xamarin.Services.ILiveBidInitialService>());
        }

        [Fact]
        public void BackClosesAnOpenPopupBeforeLeavingThePage()
        {
            // The top page is recorded first so the test can show that Back closed the popup
            // instead of navigating away.
            var page = RunningApp.OnUi(() => RunningApp.Main.Detail.Navigation.NavigationStack.Last());
            RunningApp.OnUi(() =>
            {
                ConfirmAccountPage.Popup = new PopupPage();
                return PopupNavigation.PushAsync((PopupPage)ConfirmAccountPage.Popup);
            });

            ActivityThread.Back();
            RunningApp.Wait(() => PopupNavigation.PopupStack.Count == 0);

            // Back must also clear the static Popup reference, not only remove the popup from the
            // stack.
            Assert.Null(ConfirmAccountPage.Popup);
            Assert.Same(page, RunningApp.OnUi(() => RunningApp.Main.Detail.Navigation.NavigationStack.Last()));
        }

        [Fact]
        public async Task ResumeOffersTheUpdateUrlThatTheVersionCheckReturns()
        {
            using (var listener = new HttpListener())
            {
                var port = FreePort();
                var webApi = "http://127.0.0.1:" + port + "/";
                listener.Prefixes.Add(webApi);
                listener.Start();
                string query = null;
                // Serves exactly one request, records its path and query, and answers with a JSON
                // string literal holding the update URL.
                var served = Task.Run(async () =>
                {
                    var ctx = await listener.GetContextAsync();
                    query = ctx.Request.Url.PathAndQuery;
                    var body = System.Text.Encoding.UTF8.GetBytes("\"" + webApi + "update.apk\"");
                    ctx.Response.OutputStream.Write(body, 0, body.Length);
                    ctx.Response.Close();
                });
                var manifestUrl = ALM.DTO.API.Url;
                // API.Url is global state shared with the other tests, so it points at the
                // listener only until the finally block restores it.
                ALM.DTO.API.Url = webApi;
                try
                {
                    ActivityThread.PauseAndResume();
                    RunningApp.Wait(() => Platform.Current.Alerts.Count > 0);
                    // Awaiting the server task makes sure query has been written before it is
                    // compared.
                    await served;
                    Assert.Equal("/api/Parameter/GetLastestVersion?currentVersion=1&device=Android", query);

                    // Accepts the first alert; the lambda returns 0 because OnUi needs a value.
                    RunningApp.OnUi(() => { Platform.Current.Answer(Platform.Current.Alerts[0], true); return 0; });
                    // Accepting must send an ACTION_VIEW intent outside the app for exactly the
                    // URL the server returned.
                    RunningApp.Wait(() => ActivityThread.ExternalIntents.Any(i => i.Action == Intent.ActionView && i.Data.ToString() == webApi + "update.apk"));
                }
                finally
                {
                    ALM.DTO.API.Url = manifestUrl;
                }
            }
        }

        [Fact]
        public void BidButtonsRendererGreysTheButtonWhileBiddingIsDisabled()
        {
            var bid = new BidButton { Text = "+500", TextColor = Color.White, BackgroundColor = Color.Red };
            RunningApp.OnUi(() => RunningApp.Main.Detail.Navigation.PushAsync(new ContentPage { Content = bid }));
            // The renderer exists only after the page holding the button has been pushed and
            // shown.
            RunningApp.Wait(() => Platform.GetRenderer(bid) != null);
            var renderer = Assert.IsType<PELROBEX.Droid.Renderers.ExtendedButtonRenderer>(Platform.GetRenderer(bid));
            Assert.Equal((int)AColor.White, renderer.Control.TextColors.DefaultColor);

            RunningApp.OnUi(() => bid.IsEnabled = false);
            // While the button is disabled, the renderer shows grey text (169,169,169) on a light
            // grey (242,242,242) background. Enabling it again restores the white text and the red
            // BackgroundColor.
            Assert.Equal((int)AColor.Rgb(169, 169, 169), renderer.Control.TextColors.DefaultColor);
            Assert.Equal(AColor.Rgb(242, 242, 242), ((Android.Graphics.Drawables.ColorDrawable)renderer.Control.Background).Color);

            RunningApp.OnUi(() => bid.IsEnabled = true);
            Assert.Equal((int)AColor.White, renderer.Control.TextColors.DefaultColor);
            Assert.Equal(AColor.Rgb(255, 0, 0), ((Android.Graphics.Drawables.ColorDrawable)renderer.Control.Background).Color);
            // Popping the page leaves the navigation stack as the other tests expect it.
            RunningApp.OnUi(() => RunningApp.Main.Detail.Navigation.PopAsync());
        }

        static int FreePort()
        {
            // Port 0 lets the system pick a free loopback port, which is read and then released
            // for the HTTP listener to bind.
            var l = new System.Net.Sockets.TcpListener(IPAddress.Loopback, 0);
            l.Start();
            var port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }
    }
}
