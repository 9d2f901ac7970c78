/*
 * Supplies Xamarin.Forms with a test IPlatformServices so that Forms objects work without a
 * device. Init installs it as the process-wide Device.PlatformServices. Main-thread calls run
 * inline on the caller, and sizes, fonts, colours and hashes come back as fixed or simple values.
 */
using System;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using Xamarin.Forms;
using Xamarin.Forms.Internals;

namespace SS.Xamarin.Tests
{
    /// <summary>
    /// Test-side stand-in for the Xamarin.Forms platform (Forms.Init on a device): Xamarin.Forms
    /// objects need Device.PlatformServices before they work. It runs everything on the caller's thread.
    /// </summary>
    class TestPlatform : IPlatformServices
    {
        public static void Init()
        {
            // Replaces the global services for every later Forms call in the process, so it has to
            // run before any Forms object is created.
            Device.PlatformServices = new TestPlatform();
        }

        public bool IsInvokeRequired => false;
        public string RuntimePlatform => Device.Android;
        public OSAppTheme RequestedTheme => OSAppTheme.Light;

        public void BeginInvokeOnMainThread(Action action) => action();
        /// <summary>
        /// Tickers, timers, streams, isolated storage and URI opening throw NotSupportedException,
        /// so code that reaches them fails at once.
        /// </summary>
        public Ticker CreateTicker() => throw new NotSupportedException();
        public Assembly[] GetAssemblies() => AppDomain.CurrentDomain.GetAssemblies();
        public string GetHash(string input) => input.GetHashCode().ToString("x");
        public string GetMD5Hash(string input) => GetHash(input);
        public Color GetNamedColor(string name) => Color.Default;
        public double GetNamedSize(NamedSize size, Type targetElementType, bool useOldSizes) => 14;
        /// <summary>
        /// Every view measures as 100 by 40, whatever the constraints.
        /// </summary>
        public SizeRequest GetNativeSize(VisualElement view, double widthConstraint, double heightConstraint) => new SizeRequest(new Size(100, 40));
        public Task<Stream> GetStreamAsync(Uri uri, CancellationToken cancellationToken) => throw new NotSupportedException();
        public IIsolatedStorageFile GetUserStoreForApplication() => throw new NotSupportedException();
        public void OpenUriAction(Uri uri) => throw new NotSupportedException();
        public void QuitApplication() { }
        public void StartTimer(TimeSpan interval, Func<bool> callback) => throw new NotSupportedException();
    }
}
