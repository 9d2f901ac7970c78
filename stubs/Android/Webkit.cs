// Stand-in for Mono.Android's Android.Webkit: a WebView that really fetches its page over HTTP and
// reports the load to its WebViewClient on the main thread. It runs no script: the scripts the app
// evaluates are kept in order, as a page would receive them.
using System;
using System.Collections.Generic;
using System.Net.Http;
using Android.Content;
using Android.OS;
using Android.Views;

namespace Android.Webkit
{
    public enum CacheModes { Default = -1, NoCache = 2 }

    public class WebSettings : Java.Lang.Object
    {
        public bool JavaScriptEnabled { get; set; }
        public bool DomStorageEnabled { get; set; }
        public bool LoadWithOverviewMode { get; set; }
        public bool UseWideViewPort { get; set; }
        public CacheModes CacheMode { get; set; } = CacheModes.Default;
    }

    public interface IWebResourceRequest { Android.Net.Uri Url { get; } }

    public class WebResourceError : Java.Lang.Object
    {
        public WebResourceError(string description) { Description = description; }
        public string Description { get; }
    }

    public class WebViewClient : Java.Lang.Object
    {
        public virtual void OnPageFinished(WebView view, string url) { }
        public virtual void OnReceivedError(WebView view, IWebResourceRequest request, WebResourceError error) { }
    }

    public class WebView : ViewGroup
    {
        static readonly HttpClient http = new HttpClient();
        WebViewClient client = new WebViewClient();

        public WebView(Context context) : base(context) { }

        public WebSettings Settings { get; } = new WebSettings();
        public string Url { get; private set; }
        public string PageContent { get; private set; }
        public List<string> EvaluatedScripts { get; } = new List<string>();

        public void SetWebViewClient(WebViewClient webViewClient) => client = webViewClient;

        public void LoadUrl(string url)
        {
            Url = url;
            EvaluatedScripts.Clear();
            var handler = new Handler(Looper.MainLooper);
            http.GetAsync(url).ContinueWith(t =>
            {
                string error = t.IsFaulted ? t.Exception.GetBaseException().Message
                    : t.Result.IsSuccessStatusCode ? null : ((int)t.Result.StatusCode).ToString();
                var body = error == null ? t.Result.Content.ReadAsStringAsync().Result : null;
                handler.Post(() =>
                {
                    if (url != Url) return;
                    // HTTP status failures also come here, where Android reports them through a
                    // separate onReceivedHttpError callback.
                    if (error != null) client.OnReceivedError(this, new Request(url), new WebResourceError(error));
                    else PageContent = body;
                    client.OnPageFinished(this, url);
                });
            });
        }

        public void Reload() => LoadUrl(Url);

        /// <summary>
        /// The script never runs and resultCallback is never called, while Android runs it in the
        /// page and passes its result to the callback.
        /// </summary>
        public void EvaluateJavascript(string script, IValueCallback resultCallback) => EvaluatedScripts.Add(script);

        sealed class Request : IWebResourceRequest
        {
            public Request(string url) { Url = Android.Net.Uri.Parse(url); }
            public Android.Net.Uri Url { get; }
        }
    }

    public interface IValueCallback { void OnReceiveValue(Java.Lang.Object value); }
}
