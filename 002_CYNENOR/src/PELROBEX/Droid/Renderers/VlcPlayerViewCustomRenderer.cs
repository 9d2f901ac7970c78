/*
 * Shows a live stream by hosting a player web page in a WebView. The page comes from the
 * configured WebRTCPlayerURL. When it finishes loading, the web view client calls back into the
 * renderer, which subscribes to the element's OnPlay and OnStop and resumes PlayingUrl if one is
 * set. OnPlay passes the stream name to the page's start JavaScript function, and OnStop reloads
 * the page. The renderer and the client share the element's LoadFailed flag: a load error sets it
 * and shows ErrorView, and the next play request then becomes a stop and reload.
 */
using System;
using Android.Content;
using Android.Graphics;
using Android.Views;
using Android.Widget;
using Xamarin.Forms;
using Xamarin.Forms.Platform.Android;
using CYNENOR.LiveBid.Mobile.Adapter.Control;
using Android.Content.PM;
using Android.App;
using Android.Runtime;
using CYNENOR.LiveBid.Bidder.Utils;
using CYNENOR.LiveBid.Mobile.Adapter.Args;
using Android.Webkit;
using View = Android.Views.View;
using WebView = Android.Webkit.WebView;

[assembly: ExportRenderer(typeof(VlcPlayerView), typeof(PELROBEX.Droid.Renderers.VlcPlayerViewCustomRenderer))]

namespace PELROBEX.Droid.Renderers
{
    public class VlcPlayerViewCustomRenderer : ViewRenderer<VlcPlayerView, View>
    {
        Android.Content.Context _context;
        private LinearLayout ErrorView;

        private WebView _nativeView;
        /// <summary>
        /// Created on first read. It must not be read before SetNativeControl, because it finds the
        /// WebView and ErrorView in the inflated layout.
        /// </summary>
        private WebView NativeView
        {
            get
            {
                if (_nativeView == null)
                {
                    _nativeView = InitializeNativeView();
                }
                return _nativeView;
            }
        }

        public VlcPlayerViewCustomRenderer(Android.Content.Context context) : base(context)
        {
            _context = context;
        }

        private VlcPlayerWebViewClient vlcPlayerWebViewClient;
        private WebView InitializeNativeView()
        {
            // Detaches the previous client's callback, so a page finish on the old client no
            // longer reaches this renderer.
            if (vlcPlayerWebViewClient != null)
            {
                vlcPlayerWebViewClient.OnLoadFinished = null;
            }
            ErrorView = FindViewById<LinearLayout>(PELROBEX.Droid.Resource.Id.ErrorView);
            vlcPlayerWebViewClient = new VlcPlayerWebViewClient(Element,ErrorView);
            vlcPlayerWebViewClient.OnLoadFinished += OnLoadFinished;
            var nativeView = FindViewById<WebView>(PELROBEX.Droid.Resource.Id.webview);
            nativeView.Settings.JavaScriptEnabled = true;
            nativeView.Settings.DomStorageEnabled = true;
            nativeView.Settings.LoadWithOverviewMode = true;
            nativeView.Settings.UseWideViewPort = true;
            // Caching is off, so every load and reload fetches the player page again.
            nativeView.Settings.CacheMode = CacheModes.NoCache;
            nativeView.SetWebViewClient(vlcPlayerWebViewClient);
            // Loading starts here; OnPageFinished later triggers the event registration.
            nativeView.LoadUrl(LiveBidConfigurationCacheHolder.Configuration.WebRTCPlayerURL);
            return nativeView;
        }


        protected override View CreateNativeControl()
        {
            return global::Android.Views.LayoutInflater.From(Context).Inflate(PELROBEX.Droid.Resource.Layout.VlcPlayerView, null);
        }

        protected override void OnElementChanged(ElementChangedEventArgs<VlcPlayerView> e)
        {
            base.OnElementChanged(e);
            if (e.OldElement == null)
            {
                var viewMain = CreateNativeControl();
                SetNativeControl(viewMain);
                // The property is read only to run the lazy setup now that the layout is attached.
                _ = NativeView;
            }
            else
            {
                // When the element is replaced, the old element loses its handlers, and a new
                // client and page load are set up for the new element within the same layout.
                UnRegisterEvent(e.OldElement);
                if (e.NewElement != null)
                    _nativeView = InitializeNativeView();
            }
        }

        private void RegisterEvent(VlcPlayerView vlcPlayerView)
        {
            // Removing handlers first keeps them from piling up, since every page load and reload
            // registers them again.
            UnRegisterEvent(vlcPlayerView);

            vlcPlayerView.OnPlay += OnPlay;
            vlcPlayerView.OnStop += OnStop;
        }

        private void UnRegisterEvent(VlcPlayerView vlcPlayerView)
        {
            vlcPlayerView.OnPlay -= OnPlay;
            vlcPlayerView.OnStop -= OnStop;
            // Setting the delegates to null also drops handlers that any other code added.
            vlcPlayerView.OnPlay = null;
            vlcPlayerView.OnStop = null;
        }



        /// <summary>
        /// LoadFailed is cleared before the reload so the reloaded page hides ErrorView and the
        /// next OnPlay can start the stream. Handlers stay off until that reload finishes.
        /// </summary>
        private void OnStop(object obj, EventArgs e)
        {
            try
            {
                var vlcPlayerView = (VlcPlayerView)obj;
                vlcPlayerView.LoadFailed = false;
                UnRegisterEvent(vlcPlayerView);
                NativeView.Reload();
            }
            catch (Exception) { }
        }

        private void OnPlay(object obj, EventArgs e)
        {
            try
            {
                var vlcPlayerView = (VlcPlayerView)obj;
                // After a load error, a play request becomes a stop, which reloads the page
                // instead of calling into it.
                if (vlcPlayerView.LoadFailed)
                {
                    vlcPlayerView.OnStop(vlcPlayerView, e);
                    return;
                }
                var url = (e as VlcPlayArgs).URL;
                var arrURL = url.Split('/');
                var streamName = arrURL[arrURL.Length - 1];
                streamName = streamName.Replace(".stream", "");
                NativeView.EvaluateJavascript(string.Format("start(\"{0}\");", streamName),null);
            }
            catch (Exception) { }
        }

        private void OnLoadFinished(object obj, EventArgs e)
        {
            try
            {
                var vlcPlayerView = Element;
                if (vlcPlayerView != null)
                {
                    RegisterEvent(vlcPlayerView);
                    // Resumes the current stream after the page loads or reloads without error.
                    if (!string.IsNullOrEmpty(vlcPlayerView.PlayingUrl) && !vlcPlayerView.LoadFailed)
                        vlcPlayerView.OnPlay(vlcPlayerView, new VlcPlayArgs(vlcPlayerView.PlayingUrl));
                }
                else
                {
                    // With no element, obj is the view the client was built with, and its handlers
                    // are removed.
                    var control = (VlcPlayerView)obj;
                    UnRegisterEvent(control);
                }
            }
            catch (Exception) { }
        }


    }

    /// <summary>
    /// Reports page results to the renderer: an error marks the element as failed and shows
    /// ErrorView, and a finished page hides ErrorView unless the load failed, then raises
    /// OnLoadFinished.
    /// </summary>
    public class VlcPlayerWebViewClient : WebViewClient
    {
        public EventHandler OnLoadFinished;
        private VlcPlayerView vlcPlayerView;
        private LinearLayout errorView;
        public VlcPlayerWebViewClient(VlcPlayerView vlcPlayerView, LinearLayout errorView)
        {
            this.vlcPlayerView = vlcPlayerView;
            this.errorView = errorView;
        }

        public override void OnPageFinished(WebView view, string url)
        {
            if (!this.vlcPlayerView.LoadFailed) {
                errorView.Visibility = ViewStates.Gone;
            }
            // Raised even when LoadFailed is set; the renderer's handler then registers events but
            // skips resuming playback.
            OnLoadFinished(vlcPlayerView, null);
            base.OnPageFinished(view, url);
        }
        public override void OnReceivedError(WebView view, IWebResourceRequest request, WebResourceError error)
        {
            vlcPlayerView.LoadFailed = true;
            this.errorView.Visibility = ViewStates.Visible;
            base.OnReceivedError(view, request, error);
        }
    }
}
