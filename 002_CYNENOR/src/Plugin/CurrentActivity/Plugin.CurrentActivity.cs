/*
 * Exposes a settable reference to an Android Activity through one property.
 */
using Android.App;

namespace Plugin.CurrentActivity
{
    public interface ICurrentActivity
    {
        Activity Activity { get; set; }
    }
}
