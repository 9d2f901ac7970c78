/*
 * Declares an awaitable delegate that is passed the name of a changed property.
 */
using System.Threading.Tasks;

namespace PRINETOR.Xamarin.Utilities
{
    public delegate Task NotifyCascadeChange(string propertyName);
}
