/*
 * Implements the toast-notification interface with plain Android toasts over the stored activity.
 * Init must run before any notification, or Show fails on a null activity.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using Android.App;
using Android.Widget;
using PRINETOR.Xamarin;

namespace PELROBEX.Droid.Renderers
{
    /// <summary>
    /// Shows the app's notifications as Android toasts over the activity given to Init. A toast
    /// cannot be tapped, so Notify answers false once its time is up.
    /// </summary>
    public class ToastNotificatorImplementation : IToastNotificator
    {
        static Activity activity;

        public static void Init(Activity activity, IToastLayoutCustomRenderer customRenderer = null)
        {
            ToastNotificatorImplementation.activity = activity;
        }

        public async Task<bool> Notify(ToastNotificationType type, string title, string description, TimeSpan duration, object context = null, bool clickable = true)
        {
            // Android offers only two toast lengths, so a duration over two seconds picks Long.
            // For example, 3 s gives Long, while exactly 2 s gives Short.
            Show(type, title, description, duration > TimeSpan.FromSeconds(2) ? ToastLength.Long : ToastLength.Short);
            // Android fixes how long the toast stays. Waiting out the requested duration keeps a
            // caller that awaits Notify paced as if a real notification were shown.
            await Task.Delay(duration);
            return false;
        }

        public Task NotifySticky(ToastNotificationType type, string title, string description, object context = null, bool clickable = true, CancellationToken cancellationToken = default(CancellationToken), bool modal = false)
        {
            // Completes at once rather than when the toast goes away.
            Show(type, title, description, ToastLength.Long);
            return Task.CompletedTask;
        }

        public void HideAll()
        {
        }

        static void Show(ToastNotificationType type, string title, string description, ToastLength length)
        {
            // A toast must be made on the UI thread, so a call from a background task is
            // marshalled through RunOnUiThread.
            activity.RunOnUiThread(() => Toast.MakeText(activity, type + ": " + title + " - " + description, length).Show());
        }
    }
}
