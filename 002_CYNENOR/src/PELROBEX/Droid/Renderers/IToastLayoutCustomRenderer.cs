/*
 * Lets Android code build a custom toast view from a notification type, title, description and
 * context object.
 */
using Android.App;
using Android.Views;
using PRINETOR.Xamarin;
namespace PELROBEX.Droid.Renderers
{
    public interface IToastLayoutCustomRenderer
    {
        View Render(Activity activity, ToastNotificationType type, string title, string description, object context);
    }
}
