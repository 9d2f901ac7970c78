/*
 * Gives Xamarin.Forms the platform services it needs so app code can run in a plain test process.
 * Init installs one TestPlatform into Device.PlatformServices. Main-thread work runs inline on the
 * calling thread and timers loop on the thread pool. Sizes, colors, streams and storage return
 * fixed or empty values, with NoStore standing in for isolated storage.
 */
using System;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using Xamarin.Forms;
using Xamarin.Forms.Internals;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ALM.Mobile.Tests
{
    /// <summary>
    /// The platform services Xamarin.Forms needs outside a device: the "main thread" is whichever
    /// thread asks, timers run on the thread pool.
    /// </summary>
    public class TestPlatform : IPlatformServices
    {
        /// <summary>
        /// Shared by every caller of Init; the lock and flag let several test classes call Init
        /// while the services are installed only once.
        /// </summary>
        private static readonly object gate = new object();
        private static bool ready;

        public static void Init()
        {
            lock (gate)
            {
                if (!ready)
                    Device.PlatformServices = new TestPlatform();
                ready = true;
            }
        }

        public bool IsInvokeRequired => false;
        public OSAppTheme RequestedTheme => OSAppTheme.Unspecified;
        public string RuntimePlatform => "Test";
        /// <summary>
        /// Runs the action synchronously, so anything queued for the main thread has finished
        /// before this call returns.
        /// </summary>
        public void BeginInvokeOnMainThread(Action action) => action();
        public Ticker CreateTicker() => null;
        public Assembly[] GetAssemblies() => AppDomain.CurrentDomain.GetAssemblies();
        /// <summary>
        /// The hex string comes from string.GetHashCode, which .NET Core randomizes per process, so
        /// a value is stable only within one run; GetMD5Hash returns the same value.
        /// </summary>
        public string GetHash(string input) => input.GetHashCode().ToString("x");
        public string GetMD5Hash(string input) => GetHash(input);
        public double GetNamedSize(NamedSize size, Type targetElementType, bool useOldSizes) => 14;
        public Color GetNamedColor(string name) => Color.Default;
        public Task<Stream> GetStreamAsync(Uri uri, CancellationToken cancellationToken) => Task.FromResult<Stream>(new MemoryStream());
        public IIsolatedStorageFile GetUserStoreForApplication() => new NoStore();
        public void OpenUriAction(Uri uri) { }
        public void QuitApplication() { }
        public SizeRequest GetNativeSize(VisualElement view, double widthConstraint, double heightConstraint) => new SizeRequest(new Size(100, 20));

        public void StartTimer(TimeSpan interval, Func<bool> callback)
        {
            Task.Run(async () =>
            {
                // Waits one interval before each callback and stops the first time the callback
                // returns false. A callback that returns false on its third call gets three delays
                // and three calls, all on pool threads.
                do { await Task.Delay(interval); } while (callback());
            });
        }
    }

    // Image caching finds nothing stored and stores nothing.
    public class NoStore : IIsolatedStorageFile
    {
        /// <summary>
        /// Existence checks answer false and each open returns a new empty MemoryStream, so
        /// anything written is dropped.
        /// </summary>
        public Task CreateDirectoryAsync(string path) => Task.CompletedTask;
        public Task<bool> GetDirectoryExistsAsync(string path) => Task.FromResult(false);
        public Task<bool> GetFileExistsAsync(string path) => Task.FromResult(false);
        public Task<DateTimeOffset> GetLastWriteTimeAsync(string path) => Task.FromResult(DateTimeOffset.MinValue);
        public Task<Stream> OpenFileAsync(string path, FileMode mode, FileAccess access) => Task.FromResult<Stream>(new MemoryStream());
        public Task<Stream> OpenFileAsync(string path, FileMode mode, FileAccess access, FileShare share) => Task.FromResult<Stream>(new MemoryStream());
    }
}
