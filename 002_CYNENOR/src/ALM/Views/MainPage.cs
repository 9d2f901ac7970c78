using ALM.DTO.DTOs;
using Xamarin.Forms;

namespace ALM.Views
{
    /// <summary>
    /// The app's frame: a menu (Master) beside the page shown (Detail). It opens on the home page;
    /// logging out forgets the signed-in user and shows the account page instead.
    /// </summary>
    public class MainPage : MasterDetailPage
    {
        public MainPage(bool logout = false, bool auto_detail = false, bool auto_login = false)
        {
            if (logout)
            {
                App.UserAccount = new UserAccountDTO();
                HttpClientExtension.Token = "";
            }
            Master = new ContentPage { Title = "Menu" };
            Detail = logout
                ? new NavigationPage(new MyAccountPage { BindingContext = new ViewModels.MyAccountPageViewModel() })
                : new NavigationPage(new CalendarPage { BindingContext = new ViewModels.CalendarPageViewModel() });
        }
    }
}
