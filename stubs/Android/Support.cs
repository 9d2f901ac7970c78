// Stand-in for the Android support libraries, Google Play services and Crashlytics/Fabric, with only
// what the app's Android files call. This stand-in device has no Play services.
using System;
using System.Linq;
using Android.App;
using Android.Content;
using Android.Content.PM;
using Android.Widget;

namespace Android.Support.V4.Content
{
    public static class ContextCompat
    {
        /// <summary>A permission the app's manifest asks for counts as granted on this stand-in device.</summary>
        public static Permission CheckSelfPermission(Context context, string permission) =>
            ActivityThread.App.PackageManager.Manifest.Permissions.Contains(permission) ? Permission.Granted : Permission.Denied;
    }
}

namespace Android.Support.V4.App
{
    public static class ActivityCompat
    {
        public static void RequestPermissions(Activity activity, string[] permissions, int requestCode) =>
            ActivityThread.Write("Permission request " + requestCode + ": " + string.Join(", ", permissions) + " (not in the manifest: refused)");
    }
}

namespace Android.Support.Design.Widget
{
    /// <summary>A layout holding one EditText, with a floating hint.</summary>
    public class TextInputLayout : LinearLayout
    {
        public TextInputLayout(Context context) : base(context) { }
        public string Hint { get; set; }
        public Android.Graphics.Typeface Typeface { get; set; }
        public EditText EditText
        {
            get
            {
                for (int i = 0; i < ChildCount; i++)
                    if (GetChildAt(i) is EditText e) return e;
                return null;
            }
        }
    }
}

namespace Android.Gms.Common
{
    public static class ConnectionResult
    {
        public const int Success = 0;
        public const int ServiceMissing = 1;
    }

    public class GoogleApiAvailability : Java.Lang.Object
    {
        public static GoogleApiAvailability Instance { get; } = new GoogleApiAvailability();
        public int IsGooglePlayServicesAvailable(Context context) => ConnectionResult.ServiceMissing;
        public bool IsUserResolvableError(int errorCode) => errorCode == ConnectionResult.ServiceMissing;
        public string GetErrorString(int errorCode) => errorCode == ConnectionResult.ServiceMissing ? "SERVICE_MISSING" : "UNKNOWN_ERROR_CODE";
    }
}

namespace Fabric
{
    public abstract class Kit : Java.Lang.Object { }

    public static class Fabric
    {
        public static Kit[] Kits { get; private set; } = new Kit[0];
        public static void With(Context context, params Kit[] kits) => Kits = kits;
    }
}

namespace Crashlytics
{
    /// <summary>No crash reports leave this machine: the stand-in only records that it was asked to catch them.</summary>
    public class Crashlytics : Fabric.Kit
    {
        public static bool HandlesManagedExceptions { get; private set; }
        public static void HandleManagedExceptions(bool handle) => HandlesManagedExceptions = handle;
    }
}
