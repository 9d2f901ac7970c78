// Stand-in for Mono.Android's Android.App: activities and their lifecycle, the application context,
// and ActivityThread, the part of Android that starts the app's launcher activity and delivers
// lifecycle calls and Back to the activity on top.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Android.Content;
using Android.Content.PM;
using Android.Content.Res;
using Android.OS;
using Android.Views;

namespace Android.App
{
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class ActivityAttribute : Attribute
    {
        public string Label { get; set; }
        public string Icon { get; set; }
        public string Theme { get; set; }
        public bool MainLauncher { get; set; }
        public bool NoHistory { get; set; }
        public ScreenOrientation ScreenOrientation { get; set; }
        public ConfigChanges ConfigurationChanges { get; set; }
        public LaunchMode LaunchMode { get; set; }
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public sealed class IntentFilterAttribute : Attribute
    {
        public IntentFilterAttribute(string[] actions) { Actions = actions; }
        public string[] Actions { get; }
        public string[] Categories { get; set; }
        public string DataScheme { get; set; }
        public string DataHost { get; set; }
        public string DataPathPrefix { get; set; }
    }

    public class Application : Context
    {
        public static Context Context => ActivityThread.App;

        internal Application(string appDir, Assembly app)
        {
            PackageManagerImpl = new PackageManager(AndroidManifest.Load(Path.Combine(appDir, "AndroidManifest.xml")));
            ResourcesImpl = new Resources(Path.Combine(appDir, "res"), app);
            AssetsImpl = new AssetManager(Path.Combine(appDir, "Assets"));
        }

        internal readonly PackageManager PackageManagerImpl;
        internal readonly Resources ResourcesImpl;
        internal readonly AssetManager AssetsImpl;
        internal readonly NotificationManager Notifications = new NotificationManager();

        public override PackageManager PackageManager => PackageManagerImpl;
        public override Resources Resources => ResourcesImpl;
        public override AssetManager Assets => AssetsImpl;
        public override Context ApplicationContext => this;
    }

    public class Activity : Context
    {
        public Intent Intent { get; set; }
        public Window Window { get; } = new Window();
        public ScreenOrientation RequestedOrientation { get; set; }
        public bool IsFinishing { get; private set; }

        protected virtual void OnCreate(Bundle savedInstanceState) { }
        protected virtual void OnStart() { }
        protected virtual void OnResume() { }
        protected virtual void OnPause() { }
        protected virtual void OnStop() { }
        protected virtual void OnDestroy() { }
        protected virtual void OnNewIntent(Intent intent) { }
        public virtual void OnBackPressed() => Finish();

        public void Finish()
        {
            if (IsFinishing) return;
            IsFinishing = true;
            ActivityThread.Finished(this);
        }

        public void RunOnUiThread(Action action)
        {
            if (System.Threading.Thread.CurrentThread == Looper.MainLooper.Thread) action();
            else new Handler(Looper.MainLooper).Post(action);
        }

        internal void PerformCreate(Bundle b) => OnCreate(b);
        internal void PerformStart() => OnStart();
        internal void PerformResume() => OnResume();
        internal void PerformPause() => OnPause();
        internal void PerformStop() => OnStop();
        internal void PerformDestroy() => OnDestroy();
        internal void PerformNewIntent(Intent i) => OnNewIntent(i);
    }

    public enum NotificationImportance { None = 0, Min = 1, Low = 2, Default = 3, High = 4 }

    public class NotificationChannel : Java.Lang.Object
    {
        public NotificationChannel(string id, string name, NotificationImportance importance) { Id = id; Name = name; Importance = importance; }
        public string Id { get; }
        public string Name { get; }
        public NotificationImportance Importance { get; }
        public string Description { get; set; }
    }

    public class NotificationManager : Java.Lang.Object
    {
        public List<NotificationChannel> Channels { get; } = new List<NotificationChannel>();
        public void CreateNotificationChannel(NotificationChannel channel)
        {
            // A channel whose id is already present is replaced whole in this stub, unlike
            // Android, which keeps the existing channel and only updates its name and description.
            Channels.RemoveAll(c => c.Id == channel.Id);
            Channels.Add(channel);
        }
    }

    /// <summary>
    /// Android's side of the process: reads the app's manifest, starts the launcher activity on the
    /// main thread, keeps the activity back stack and delivers lifecycle calls and Back.
    /// </summary>
    public static class ActivityThread
    {
        static readonly List<Activity> stack = new List<Activity>();
        static Assembly appAssembly;

        public static Application App { get; private set; }
        /// <summary>Intents that no activity of this app handles (a browser or chooser on a device).</summary>
        public static List<Intent> ExternalIntents { get; } = new List<Intent>();
        /// <summary>What JavaSystem.Exit does; the process ends by default.</summary>
        public static Action<int> OnExit = code => System.Environment.Exit(code);
        public static event Action<string> Log;

        public static Activity TopActivity => stack.LastOrDefault();

        internal static void Write(string line) => Log?.Invoke(line);

        /// <summary>The activity marked MainLauncher, as the app's build writes it into the manifest.</summary>
        public static Type FindLauncher(Assembly assembly) =>
            assembly.GetTypes().Single(t => t.GetCustomAttribute<ActivityAttribute>()?.MainLauncher == true);

        /// <summary>
        /// Starts the app from appDir (AndroidManifest.xml, res/) on a new main thread and
        /// launches its launcher activity; returns once it is running.
        /// </summary>
        public static void Start(string appDir, Assembly assembly)
        {
            using (var started = new System.Threading.ManualResetEventSlim())
            {
                var thread = new System.Threading.Thread(() =>
                {
                    Looper.PrepareMainLooper();
                    Launch(appDir, assembly);
                    started.Set();
                    Looper.Loop();
                }) { IsBackground = true, Name = "main" };
                thread.Start();
                started.Wait();
            }
        }

        static void Launch(string appDir, Assembly assembly)
        {
            appAssembly = assembly;
            App = new Application(appDir, assembly);
            var launcher = FindLauncher(assembly);
            var intent = new Intent(Intent.ActionMain);
            Write("Starting " + launcher.Name + " (" + App.PackageName + ")");
            Looper.MainLooper.Post(() => Create(launcher, intent), 0);
        }

        internal static void StartActivity(Context from, Intent intent)
        {
            var target = intent.Component;
            // Intent flags such as ClearTop are never read here. An intent without a component
            // always goes out, even when one of the app's IntentFilter attributes would match it.
            // Android honors the flags and can resolve such an intent to the app's own activity.
            if (target == null || target.Assembly != appAssembly)
            {
                ExternalIntents.Add(intent);
                Write("No activity of this app handles " + intent + "; it goes to the system.");
                return;
            }
            Looper.MainLooper.Post(() =>
            {
                var attr = target.GetCustomAttribute<ActivityAttribute>();
                var running = stack.FirstOrDefault(a => a.GetType() == target);
                if (running != null && attr?.LaunchMode == LaunchMode.SingleTask)
                {
                    while (TopActivity != running) Destroy(TopActivity);
                    // The activities removed above get only OnDestroy in this stub, and the reused
                    // one gets OnResume without OnRestart and OnStart. Android pauses and stops
                    // the removed activities first and restarts the stopped one.
                    running.PerformNewIntent(intent);
                    running.PerformResume();
                    return;
                }
                Create(target, intent);
            }, 0);
        }

        static void Create(Type type, Intent intent)
        {
            var previous = TopActivity;
            previous?.PerformPause();
            var activity = (Activity)Activator.CreateInstance(type);
            activity.Intent = intent;
            stack.Add(activity);
            Write("Activity " + type.Name + ": OnCreate");
            activity.PerformCreate(null);
            activity.PerformStart();
            activity.PerformResume();
            if (previous != null)
            {
                previous.PerformStop();
                if (previous.GetType().GetCustomAttribute<ActivityAttribute>()?.NoHistory == true) Destroy(previous);
            }
        }

        static void Destroy(Activity activity)
        {
            if (!stack.Remove(activity)) return;
            activity.PerformDestroy();
            Write("Activity " + activity.GetType().Name + ": destroyed");
        }

        internal static void Finished(Activity activity)
        {
            Looper.MainLooper.Post(() =>
            {
                bool wasTop = activity == TopActivity;
                activity.PerformPause();
                activity.PerformStop();
                Destroy(activity);
                // The uncovered activity, stopped earlier, gets only OnResume here. Android calls
                // OnRestart and OnStart before OnResume.
                if (wasTop) TopActivity?.PerformResume();
                if (stack.Count == 0) Write("No activity left: the app is in the background.");
            }, 0);
        }

        /// <summary>The Back key, delivered to the activity on top.</summary>
        public static void Back() => Looper.MainLooper.Post(() => TopActivity?.OnBackPressed(), 0);

        /// <summary>The app leaving and coming back to the screen: OnPause, then OnResume.</summary>
        public static void PauseAndResume() => Looper.MainLooper.Post(() =>
        {
            var top = TopActivity;
            if (top == null) return;
            // Android also calls OnStop when the app leaves the screen, and OnRestart and OnStart
            // when it comes back; this stub skips them.
            top.PerformPause();
            top.PerformResume();
        }, 0);
    }
}

namespace Android
{
    public static class Manifest
    {
        public static class Permission
        {
            public const string ReadExternalStorage = "android.permission.READ_EXTERNAL_STORAGE";
            public const string WriteExternalStorage = "android.permission.WRITE_EXTERNAL_STORAGE";
        }
    }

    /// <summary>Framework resource ids, as framework-res.apk numbers them.</summary>
    public static class Resource
    {
        public static class Attribute
        {
            public const int Enabled = 0x0101000e;
            public const int StateChecked = 0x010100a0;
            public const int StatePressed = 0x010100a7;
        }
        public static class Layout
        {
            public const int SimpleSpinnerItem = 0x01090008;
            public const int SimpleSpinnerDropDownItem = 0x01090009;
        }
    }
}
