using System.Globalization;
using System.Threading;
using PRINETOR.Xamarin.Services;

namespace PELROBEX.Droid.Services
{
    /// <summary>
    /// Sets the culture the app formats and looks up its texts with, on the calling thread and as the
    /// default for threads started later.
    /// </summary>
    public class LocalizeService : ILocalize
    {
        public void SetCulture(CultureInfo ci)
        {
            Thread.CurrentThread.CurrentCulture = ci;
            Thread.CurrentThread.CurrentUICulture = ci;
            CultureInfo.DefaultThreadCurrentCulture = ci;
            CultureInfo.DefaultThreadCurrentUICulture = ci;
        }
    }
}
