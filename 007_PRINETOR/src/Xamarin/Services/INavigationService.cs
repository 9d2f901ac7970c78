/*
 * Declares a redirect to login, with a flag saying whether being unauthorized caused it.
 */
namespace PRINETOR.Xamarin.Services
{
    public interface INavigationService
    {
        void RedirectToLogin(bool isFromUnauthorized);
    }
}
