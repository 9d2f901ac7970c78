using System.Collections.Generic;
using System.Windows.Input;
using Xamarin.Forms;

namespace ALM.DTO.DTOs
{
    /// <summary>
    /// The signed-in user of the main app.
    /// </summary>
    public class UserAccountDTO
    {
        public string UserCode { get; set; }
        public string SellerCode { get; set; }
        public string CompanyCode { get; set; }
    }

    /// <summary>
    /// A detail page that App.PageStack remembers: its name, binding context and navigation stack.
    /// </summary>
    public class StackObjectDTO
    {
        public string PageName { get; set; }
        public object BindingContext { get; set; }
        public IEnumerable<Page> PageStack { get; set; }
    }

    /// <summary>
    /// What the navigation bar of a page shows; BackCommand goes back one page in the detail.
    /// </summary>
    public class NavBarDTO
    {
        public string Title { get; set; }
        public bool IsShowTitle { get; set; }
        public bool IsShowNavbarTitle { get; set; }
        public bool IsShowNavbarSubTitle { get; set; }
        public bool IsShowBack { get; set; }
        public bool IsShowBurger { get; set; }
        public bool IsShowIcon { get; set; }

        public ICommand BackCommand { get; } = new Command(async () =>
        {
            var main = Application.Current.MainPage as MasterDetailPage;
            if (main != null && main.Detail.Navigation.NavigationStack.Count > 1)
            {
                await main.Detail.Navigation.PopAsync();
            }
        });
    }
}
