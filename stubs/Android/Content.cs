// Stand-in for Mono.Android's Android.Content, Android.Content.PM and Android.Content.Res: contexts,
// intents, the package manager over the app's AndroidManifest.xml, and the app's resources.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Android.App;
using Android.Content.PM;
using Android.Content.Res;
using Android.OS;

namespace Android.Content
{
    public abstract class Context : Java.Lang.Object
    {
        public const string NotificationService = "notification";
        public const string InputMethodService = "input_method";

        public virtual AssetManager Assets => ActivityThread.App.Assets;
        public virtual Resources Resources => ActivityThread.App.Resources;
        public virtual PackageManager PackageManager => ActivityThread.App.PackageManager;
        public virtual string PackageName => ActivityThread.App.PackageManager.Manifest.Package;
        public virtual Context ApplicationContext => ActivityThread.App;

        /// <summary>
        /// Only the notification and input-method services exist in this stub, and any other name
        /// gives null, unlike Android, which returns the matching system service.
        /// </summary>
        public virtual object GetSystemService(string name)
        {
            switch (name)
            {
                case NotificationService: return ActivityThread.App.Notifications;
                case InputMethodService: return new Android.Views.InputMethods.InputMethodManager();
                default: return null;
            }
        }

        public virtual void StartActivity(Intent intent) => ActivityThread.StartActivity(this, intent);
        public void StartActivity(Type type) => StartActivity(new Intent(this, type));
    }

    public class Intent : Java.Lang.Object
    {
        public const string ActionView = "android.intent.action.VIEW";
        public const string ActionMain = "android.intent.action.MAIN";
        public const string ActionChooser = "android.intent.action.CHOOSER";
        public const string CategoryDefault = "android.intent.category.DEFAULT";
        public const string CategoryBrowsable = "android.intent.category.BROWSABLE";

        /// <summary>
        /// Extras are a plain dictionary here with no PutExtra. In Xamarin.Android, Intent.Extras
        /// is a Bundle, and it is null when the intent carries no extras.
        /// </summary>
        readonly Dictionary<string, object> extras = new Dictionary<string, object>();
        /// <summary>Extras the sender put into the intent (a notification's, say).</summary>
        public IDictionary<string, object> Extras => extras;

        public Intent() { }
        public Intent(string action) { Action = action; }
        public Intent(string action, Android.Net.Uri uri) { Action = action; Data = uri; }
        public Intent(Context packageContext, Type type) { Component = type; }

        public string Action { get; set; }
        public Type Component { get; private set; }
        public Android.Net.Uri Data { get; private set; }
        public string Type { get; private set; }
        public ActivityFlags Flags { get; private set; }
        public Intent Target { get; private set; }
        public string ChooserTitle { get; private set; }

        public Intent SetDataAndType(Android.Net.Uri data, string type) { Data = data; Type = type; return this; }
        public Intent SetFlags(ActivityFlags flags) { Flags = flags; return this; }
        public bool GetBooleanExtra(string name, bool defaultValue) => extras.TryGetValue(name, out var v) && v is bool b ? b : defaultValue;

        public static Intent CreateChooser(Intent target, string title) =>
            new Intent(ActionChooser) { Target = target, ChooserTitle = title };

        public override string ToString() =>
            Component != null ? "Intent { cmp=" + Component.FullName + " }"
            : Target != null ? "Intent { chooser \"" + ChooserTitle + "\" for " + Target + " }"
            : "Intent { act=" + Action + (Data != null ? " dat=" + Data : "") + (Type != null ? " typ=" + Type : "") + " }";
    }

    [Flags]
    public enum ActivityFlags { NewTask = 0x10000000, ClearWhenTaskReset = 0x80000, ClearTop = 0x4000000 }
}

namespace Android.Content.PM
{
    [Flags]
    public enum ConfigChanges { Orientation = 0x80, ScreenSize = 0x400 }
    public enum LaunchMode { Multiple = 0, SingleTop = 1, SingleTask = 2, SingleInstance = 3 }
    public enum ScreenOrientation { Unspecified = -1, Landscape = 0, Portrait = 1, User = 2 }
    [Flags]
    public enum PackageInfoFlags { MetaData = 0x80 }
    public enum Permission { Denied = -1, Granted = 0 }

    public class ApplicationInfo : Java.Lang.Object
    {
        public Bundle MetaData { get; internal set; }
    }

    public class PackageInfo : Java.Lang.Object
    {
        public int VersionCode { get; internal set; }
        public string VersionName { get; internal set; }
    }

    /// <summary>The installed package, as read from the app's AndroidManifest.xml.</summary>
    public class AndroidManifest
    {
        static readonly XNamespace A = "http://schemas.android.com/apk/res/android";
        public string Package;
        public int VersionCode;
        public string VersionName;
        public readonly Dictionary<string, string> MetaData = new Dictionary<string, string>();
        public readonly HashSet<string> Permissions = new HashSet<string>();

        public static AndroidManifest Load(string path)
        {
            var root = XDocument.Load(path).Root;
            var m = new AndroidManifest
            {
                Package = (string)root.Attribute("package"),
                VersionCode = int.Parse((string)root.Attribute(A + "versionCode") ?? "1"),
                VersionName = (string)root.Attribute(A + "versionName") ?? "1.0",
            };
            foreach (var p in root.Elements("uses-permission"))
                m.Permissions.Add((string)p.Attribute(A + "name"));
            foreach (var d in root.Element("application")?.Elements("meta-data") ?? Enumerable.Empty<XElement>())
                m.MetaData[(string)d.Attribute(A + "name")] = (string)d.Attribute(A + "value");
            return m;
        }
    }

    public class PackageManager : Java.Lang.Object
    {
        internal PackageManager(AndroidManifest manifest) { Manifest = manifest; }
        public AndroidManifest Manifest { get; }

        void Check(string packageName)
        {
            // Only the app's own package is known here, and any other name throws, unlike Android,
            // which answers for any installed package.
            if (packageName != Manifest.Package) throw new NameNotFoundException(packageName);
        }

        public ApplicationInfo GetApplicationInfo(string packageName, PackageInfoFlags flags)
        {
            Check(packageName);
            var info = new ApplicationInfo();
            if ((flags & PackageInfoFlags.MetaData) != 0 && Manifest.MetaData.Count > 0)
            {
                info.MetaData = new Bundle();
                // Every meta-data value goes in as a string. Android stores a value that parses as
                // a number or boolean with that type, so GetInt or GetBoolean on it behave
                // differently there.
                foreach (var kv in Manifest.MetaData) info.MetaData.PutString(kv.Key, kv.Value);
            }
            return info;
        }

        public PackageInfo GetPackageInfo(string packageName, int flags)
        {
            Check(packageName);
            return new PackageInfo { VersionCode = Manifest.VersionCode, VersionName = Manifest.VersionName };
        }

        public class NameNotFoundException : Exception
        {
            public NameNotFoundException(string name) : base(name) { }
        }
    }
}

namespace Android.Content.Res
{
    public class ColorStateList : Java.Lang.Object
    {
        public ColorStateList(int[][] states, int[] colors) { States = states; Colors = colors; }
        public int[][] States { get; }
        public int[] Colors { get; }
        /// <summary>
        /// This is always the first color here. Android takes the color of an entry whose state set
        /// is empty when there is one, and uses the first color only otherwise.
        /// </summary>
        public int DefaultColor => Colors.Length > 0 ? Colors[0] : 0;
    }

    public class AssetManager : Java.Lang.Object
    {
        internal AssetManager(string root) { Root = root; }
        /// <summary>The folder of the app's assets.</summary>
        public string Root { get; }
    }

    /// <summary>
    /// The app's resources: ids from the app's generated Resource class (made by aapt at build, named
    /// by its ResourceDesigner attribute), files from the res folder beside the app.
    /// </summary>
    public class Resources : Java.Lang.Object
    {
        readonly string resDir;
        readonly Dictionary<int, (string type, string name)> byId = new Dictionary<int, (string, string)>();
        readonly Dictionary<(string, string), int> byName = new Dictionary<(string, string), int>();

        internal Resources(string resDir, System.Reflection.Assembly app)
        {
            this.resDir = resDir;
            var designer = (Android.Runtime.ResourceDesignerAttribute)Attribute.GetCustomAttribute(app, typeof(Android.Runtime.ResourceDesignerAttribute));
            var resource = designer == null ? null : app.GetType(designer.FullName);
            if (resource == null) return;
            foreach (var kind in resource.GetNestedTypes())
                foreach (var f in kind.GetFields().Where(f => f.IsLiteral && f.FieldType == typeof(int)))
                {
                    var key = (kind.Name.ToLowerInvariant(), f.Name);
                    var id = (int)f.GetRawConstantValue();
                    byId[id] = key;
                    byName[key] = id;
                }
        }

        public Android.Util.DisplayMetrics DisplayMetrics { get; } = new Android.Util.DisplayMetrics();

        internal int GetIdentifier(string name, string type) => byName.TryGetValue((type, name), out var id) ? id : 0;

        /// <summary>The XML file of a layout resource.</summary>
        internal string GetXmlPath(int id)
        {
            var (type, name) = byId.TryGetValue(id, out var r) ? r : throw new NotFoundException("Resource ID #0x" + id.ToString("x"));
            var file = Directory.GetFiles(Path.Combine(resDir, type)).FirstOrDefault(f => string.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase));
            return file ?? throw new NotFoundException(type + "/" + name);
        }

        public class NotFoundException : Exception
        {
            public NotFoundException(string message) : base(message) { }
        }

    }
}
