// Stand-in for Mono.Android's Android.OS, Android.Runtime, Android.Util, Android.Net and Java.Lang:
// the UI thread's message loop, Bundle, Build and the few helpers the app's Android files call.
using System;
using System.Collections.Generic;
using System.Threading;

namespace Android.OS
{
    /// <summary>A thread's message queue; the main looper is the UI thread.</summary>
    public sealed class Looper
    {
        [ThreadStatic] static Looper current;
        readonly SortedList<(long due, long seq), Action> queue = new SortedList<(long, long), Action>();
        long seq;
        bool quit;

        public static Looper MainLooper { get; private set; }
        public Thread Thread { get; private set; }
        public static Looper MyLooper() => current;

        /// <summary>
        /// Calling this a second time replaces the main looper, where Android throws; it also
        /// installs a SynchronizationContext, so awaits on the UI thread resume through this queue.
        /// </summary>
        public static void PrepareMainLooper()
        {
            current = new Looper { Thread = Thread.CurrentThread };
            MainLooper = current;
            SynchronizationContext.SetSynchronizationContext(new LooperContext(current));
        }

        /// <summary>Runs the queue on this thread until Quit.</summary>
        public static void Loop()
        {
            var looper = current;
            while (true)
            {
                Action next = null;
                lock (looper.queue)
                {
                    while (next == null && !looper.quit)
                    {
                        if (looper.queue.Count == 0) { Monitor.Wait(looper.queue); continue; }
                        var key = looper.queue.Keys[0];
                        var wait = key.due - System.Environment.TickCount64;
                        if (wait > 0) { Monitor.Wait(looper.queue, TimeSpan.FromMilliseconds(wait)); continue; }
                        next = looper.queue.Values[0];
                        looper.queue.RemoveAt(0);
                    }
                    if (looper.quit) return;
                }
                // An exception from a posted action is printed and the loop goes on, while on
                // Android it leaves Loop and crashes the app.
                try { next(); }
                catch (Exception ex) { Console.Error.WriteLine("Uncaught exception on the main thread: " + ex); }
            }
        }

        /// <summary>
        /// The main looper may quit here, where Android refuses, and pending actions stay queued
        /// instead of being dropped.
        /// </summary>
        public void Quit() { lock (queue) { quit = true; Monitor.PulseAll(queue); } }

        internal void Post(Action action, long delayMillis)
        {
            lock (queue)
            {
                queue.Add((System.Environment.TickCount64 + Math.Max(0, delayMillis), seq++), action);
                Monitor.PulseAll(queue);
            }
        }

        /// <summary>Runs an action on this looper's thread and waits for it (for the host and tests).</summary>
        public T Invoke<T>(Func<T> func)
        {
            if (Thread.CurrentThread == Thread) return func();
            T result = default(T); Exception error = null;
            using (var done = new ManualResetEventSlim())
            {
                Post(() => { try { result = func(); } catch (Exception ex) { error = ex; } finally { done.Set(); } }, 0);
                done.Wait();
            }
            if (error != null) throw new AggregateException(error);
            return result;
        }

        public void Invoke(Action action) => Invoke<object>(() => { action(); return null; });

        sealed class LooperContext : SynchronizationContext
        {
            readonly Looper looper;
            public LooperContext(Looper looper) { this.looper = looper; }
            public override void Post(SendOrPostCallback d, object state) => looper.Post(() => d(state), 0);
            public override void Send(SendOrPostCallback d, object state) => looper.Invoke(() => d(state));
            public override SynchronizationContext CreateCopy() => this;
        }
    }

    public class Handler : Java.Lang.Object
    {
        readonly Looper looper;
        public Handler() { looper = Looper.MyLooper() ?? Looper.MainLooper; }
        public Handler(Looper looper) { this.looper = looper; }
        /// <summary>
        /// Always true here, while Android returns false once the looper is quitting.
        /// </summary>
        public bool Post(Action action) { looper.Post(action, 0); return true; }
        public bool PostDelayed(Action action, long delayMillis) { looper.Post(action, delayMillis); return true; }
    }

    public class Bundle : Java.Lang.Object
    {
        readonly Dictionary<string, object> values = new Dictionary<string, object>();
        public void PutString(string key, string value) => values[key] = value;
        public string GetString(string key) => values.TryGetValue(key, out var v) ? v?.ToString() : null;
    }

    public enum BuildVersionCodes { Kitkat = 19, Lollipop = 21, LollipopMr1 = 22, M = 23, N = 24, O = 26, P = 28 }

    public static class Build
    {
        /// <summary>The stand-in device reports itself as this manufacturer.</summary>
        public static string Manufacturer => "Debian";
        public static class VERSION
        {
            /// <summary>
            /// Fixed at Pie (28), whatever machine this runs on.
            /// </summary>
            public static BuildVersionCodes SdkInt => BuildVersionCodes.P;
        }
    }

    public static class Environment
    {
        /// <summary>The stand-in's external storage is a folder under the system temp folder.</summary>
        public static Java.IO.File ExternalStorageDirectory =>
            new Java.IO.File(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "android-sdcard"));
    }
}

namespace Java.IO
{
    public class File : Java.Lang.Object
    {
        /// <summary>
        /// Creates the folder on disk, which java.io.File's constructor never does.
        /// </summary>
        public File(string path) { AbsolutePath = path; System.IO.Directory.CreateDirectory(path); }
        public string AbsolutePath { get; }
    }
}

namespace Java.Lang
{
    /// <summary>Base of every Java-side object.</summary>
    public class Object : IDisposable
    {
        public void Dispose() { Dispose(true); GC.SuppressFinalize(this); }
        protected virtual void Dispose(bool disposing) { }
    }

    public static class JavaSystem
    {
        /// <summary>Ends the process, as System.exit does.</summary>
        public static void Exit(int status)
        {
            // Without an OnExit handler nothing happens and the process keeps running, unlike
            // System.exit.
            Android.App.ActivityThread.OnExit?.Invoke(status);
        }

        public static string GetProperty(string name)
        {
            // Only os.arch is answered, so the other properties Java defines give null here.
            if (name != "os.arch") return null;
            switch (System.Runtime.InteropServices.RuntimeInformation.OSArchitecture)
            {
                case System.Runtime.InteropServices.Architecture.Arm64: return "aarch64";
                case System.Runtime.InteropServices.Architecture.Arm: return "armv7l";
                case System.Runtime.InteropServices.Architecture.X86: return "i686";
                default: return "x86_64";
            }
        }
    }
}

namespace Android.Runtime
{
    [AttributeUsage(AttributeTargets.Parameter | AttributeTargets.ReturnValue)]
    public sealed class GeneratedEnumAttribute : Attribute { }

    [AttributeUsage(AttributeTargets.All)]
    public sealed class PreserveAttribute : Attribute { public bool AllMembers; public bool Conditional; }
}

namespace Android.Util
{
    public enum ComplexUnitType { Px = 0, Dip = 1, Sp = 2 }
    public enum DisplayMetricsDensity { Default = 160 }

    public class DisplayMetrics : Java.Lang.Object
    {
        public float Density { get; set; } = 2f;
        public float Xdpi { get; set; } = 320f;
        public int WidthPixels { get; set; } = 720;
        public int HeightPixels { get; set; } = 1280;
    }
}

namespace Android.Net
{
    public class Uri : Java.Lang.Object
    {
        readonly string text;
        Uri(string text) { this.text = text; }
        public static Uri Parse(string uriString) => new Uri(uriString);
        public override string ToString() => text;
    }
}

namespace Android.Runtime
{
    /// <summary>Names the app's generated Resource class, whose ids the stand-in reads at run time.</summary>
    [AttributeUsage(AttributeTargets.Assembly)]
    public sealed class ResourceDesignerAttribute : Attribute
    {
        public ResourceDesignerAttribute(string fullName) { FullName = fullName; }
        public string FullName { get; }
        public bool IsApplication { get; set; }
    }
}
