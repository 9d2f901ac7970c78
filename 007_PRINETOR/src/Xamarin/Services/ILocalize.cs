/*
 * Declares one call that applies a given CultureInfo as the culture.
 */
using System.Globalization;

namespace PRINETOR.Xamarin.Services
{
    public interface ILocalize
    {
        void SetCulture(CultureInfo ci);
    }
}
