/*
 * Declares one call with no parameters that sets the screen orientation.
 */
namespace PRINETOR.Xamarin.Services
{
    public interface IScreenOrientation
    {
        void SetScreenOrientation();
    }
}
