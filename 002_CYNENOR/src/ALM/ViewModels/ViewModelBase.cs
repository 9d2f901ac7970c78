using System.ComponentModel;
using System.Threading.Tasks;
using ALM.DTO.DTOs;
using ALM.Views;
using Xamarin.Forms;

namespace ALM.ViewModels
{
    public enum PageOptions
    {
        None
    }

    public abstract class ViewModelBase : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        public NavBarDTO NavBarDetail { get; set; } = new NavBarDTO();

        /// <summary>
        /// Name of the page to go back to, when it is not the previous page of the stack.
        /// </summary>
        public string PreviousPage { get; set; }

        public void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Shows a page: as the new detail of the main page (remembered in App.PageStack under its
        /// name), or pushed onto the current detail.
        /// </summary>
        public async Task Navigate(Page page, bool isDetail, PageOptions options, string pageName)
        {
            var main = Application.Current.MainPage as MainPage;
            if (isDetail)
            {
                var current = page as NavigationPage;
                App.PageStack.Add(new StackObjectDTO { PageName = pageName, BindingContext = (current?.CurrentPage ?? page).BindingContext });
                main.Detail = page;
                main.IsPresented = false;
            }
            else
            {
                await main.Detail.Navigation.PushAsync(page);
            }
        }
    }
}
