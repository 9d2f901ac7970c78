using Android.App;
using Android.OS;
using Android.Views;
using Android.Content;
using Android.Content.PM;

using PRINETOR.Xamarin.Services;
using Xamarin.Forms;
using Android;
using Android.Support.V4.App;
using Android.Support.V4.Content;
using ALM.Droid;

/// <summary>
/// NoHistory keeps the splash off the back stack, so pressing Back from MainActivity does not
/// return here.
/// </summary>
[Activity(Theme = "@style/Theme.Splash", Icon = "@drawable/icon",   
MainLauncher = true, ScreenOrientation = ScreenOrientation.Portrait,NoHistory =true)]
public class SplashActivity : Activity
{
    /// <summary>
    /// Shows the splash theme, then hands off to MainActivity at once.
    /// </summary>
    protected override void OnCreate(Bundle bundle)
    {
        // Android throws if an Activity's OnCreate skips the base call, so it must come first.
        base.OnCreate(bundle);

        StartActivity(typeof(MainActivity));
       
    }
}
