/*
 * Answers IVersionService for Android with flags that compare SdkInt against particular API
 * levels, plus the app's version code and version name read from its own package info.
 */
using Android.App;
using Android.Content;
using Android.OS;
using Android.Runtime;
using Android.Views;
using Android.Widget;
using PRINETOR.Xamarin.Services;

namespace PELROBEX.Droid.Services
{
    public class VersionService : IVersionService
    {
        // OS
        public bool IsOverLolipop { get { return Android.OS.Build.VERSION.SdkInt >= BuildVersionCodes.Lollipop; } }
        /// <summary>
        /// These checks use exact equality, so each is true on only one API level. IsOverLolipop
        /// uses &gt;=, so it includes Lollipop itself.
        /// </summary>
        public bool IsLolipop { get { return Android.OS.Build.VERSION.SdkInt == BuildVersionCodes.Lollipop; } }
        public bool IsLolipopMr1 { get { return Android.OS.Build.VERSION.SdkInt == BuildVersionCodes.LollipopMr1; } }
        public bool IsMashmallow { get { return Android.OS.Build.VERSION.SdkInt == BuildVersionCodes.M; } }
        public bool IsKitkat { get { return Android.OS.Build.VERSION.SdkInt == BuildVersionCodes.Kitkat; } }
        /// <summary>
        /// Always false on Android.
        /// </summary>
        public bool IsOver7iOS { get { return false; } }

        /// <summary>
        /// Package info is looked up again on every read. The integer VersionCode is the version
        /// number and the VersionName string is the build number.
        /// </summary>
        public int GetVersionNumber => Android.App.Application.Context.PackageManager.GetPackageInfo(Android.App.Application.Context.PackageName, 0).VersionCode;
        public string GetBuildNumber => Android.App.Application.Context.PackageManager.GetPackageInfo(Android.App.Application.Context.PackageName, 0).VersionName;
    }
}
