// Stand-in for Acr.UserDialogs: the loading indicator that UserDialogs.Instance shows and hides.
// There is no native dialog; the state is kept where a host can read it.
namespace Acr.UserDialogs
{
    public interface IUserDialogs
    {
        void ShowLoading(string title = null);
        void HideLoading();
    }

    public class UserDialogs : IUserDialogs
    {
        public static IUserDialogs Instance { get; set; } = new UserDialogs();

        /// <summary>The title of the loading indicator on screen, or null when none is shown.</summary>
        public string LoadingTitle { get; private set; }

        public void ShowLoading(string title = null)
        {
            LoadingTitle = title ?? "Loading";
        }

        public void HideLoading()
        {
            LoadingTitle = null;
        }
    }
}
