// Stand-in for FFImageLoading on Android (not served): loads an image from a URL into an image view,
// calling the error handler on the main thread when the download fails.
using System;
using System.Net.Http;
using Android.Content;
using Android.OS;

namespace FFImageLoading
{
    public class ImageService
    {
        public static ImageService Instance { get; } = new ImageService();
        public Work.TaskParameter LoadUrl(string url) => new Work.TaskParameter(url);
    }
}

namespace FFImageLoading.Work
{
    public class TaskParameter
    {
        static readonly HttpClient http = new HttpClient();
        readonly string url;
        Action<Exception> onError;
        internal TaskParameter(string url) { this.url = url; }

        public TaskParameter Error(Action<Exception> action) { onError = action; return this; }

        public void Into(Android.Widget.ImageView imageView)
        {
            var handler = new Handler(Looper.MainLooper);
            http.GetByteArrayAsync(url ?? "").ContinueWith(t => handler.Post(() =>
            {
                if (t.IsFaulted) onError?.Invoke(t.Exception.GetBaseException());
                else (imageView as Views.ImageViewAsync)?.SetImage(url, t.Result);
            }));
        }
    }
}

namespace FFImageLoading.Views
{
    public class ImageViewAsync : Android.Widget.ImageView
    {
        public ImageViewAsync(Context context) : base(context) { }
        /// <summary>The URL of the image shown, and its bytes.</summary>
        public string ImageUrl { get; private set; }
        public byte[] ImageBytes { get; private set; }
        internal void SetImage(string url, byte[] bytes) { ImageUrl = url; ImageBytes = bytes; }
    }
}

namespace FFImageLoading.Forms.Platform
{
    public static class CachedImageRenderer
    {
        public static bool Initialized { get; private set; }
        public static void Init(bool? enableFastRenderer) => Initialized = true;
    }
}
