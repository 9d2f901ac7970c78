// Stand-in for Acr.UserDialogs: the loading indicator that UserDialogs.Instance shows and hides.
// There is no native dialog, so it shows nothing.
namespace Acr.UserDialogs
{
    public class UserDialogs
    {
        public static UserDialogs Instance { get; } = new UserDialogs();

        public void ShowLoading(string title = null)
        {
        }

        public void HideLoading()
        {
        }
    }
}
