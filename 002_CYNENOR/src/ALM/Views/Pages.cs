using ALM.ViewModels;
using Rg.Plugins.Popup.Pages;
using Xamarin.Forms;

namespace ALM.Views
{
    /// <summary>
    /// The app's home page.
    /// </summary>
    public class CalendarPage : ContentPage
    {
        public CalendarPage()
        {
            Title = "Calendar";
        }
    }

    /// <summary>
    /// The signed-in user's account, and the sign-in to the main API.
    /// </summary>
    public class MyAccountPage : ContentPage
    {
        public MyAccountPage()
        {
            Title = "My Account";
            var userCode = new Label();
            userCode.SetBinding(Label.TextProperty, nameof(MyAccountPageViewModel.UserCode));
            var userName = new Entry { Placeholder = "User" };
            userName.SetBinding(Entry.TextProperty, nameof(MyAccountPageViewModel.UserName));
            var password = new Entry { Placeholder = "Password", IsPassword = true };
            password.SetBinding(Entry.TextProperty, nameof(MyAccountPageViewModel.Password));
            var signIn = new Button { Text = "Sign in", StyleId = "SignIn" };
            signIn.SetBinding(Button.CommandProperty, nameof(MyAccountPageViewModel.SignInCommand));
            var message = new Label();
            message.SetBinding(Label.TextProperty, nameof(MyAccountPageViewModel.Message));
            Content = new StackLayout { Children = { new Label { Text = "User" }, userCode, userName, password, signIn, message } };
        }
    }

    /// <summary>
    /// The detail of one item, read from the main API.
    /// </summary>
    public class ProductDetailPage : ContentPage
    {
        public ProductDetailPage()
        {
            Title = "Detail";
            var stack = new StackLayout();
            foreach (var path in new[] { "Product.ItemCode", "Product.BrandNameEng", "Product.ModelName", "Product.Color", "Product.ManufactureYear", "Product.LicensePlateNo" })
            {
                var label = new Label();
                label.SetBinding(Label.TextProperty, path);
                stack.Children.Add(label);
            }
            Content = new ScrollView { Content = stack };
        }
    }

    /// <summary>
    /// The images of one item, one at a time; Next shows the following one.
    /// </summary>
    public class ProductDetailImagePage : ContentPage
    {
        public ProductDetailImagePage()
        {
            var title = new Label();
            title.SetBinding(Label.TextProperty, nameof(ProductDetailImagePageViewModel.DisplayName));
            var plate = new Label();
            plate.SetBinding(Label.TextProperty, nameof(ProductDetailImagePageViewModel.LicensePlateNo));
            var image = new Image { HeightRequest = 300 };
            image.SetBinding(Image.SourceProperty, "CurrentImage.ProductImage");
            var next = new Button { Text = "Next" };
            next.SetBinding(Button.CommandProperty, nameof(ProductDetailImagePageViewModel.NextCommand));
            Content = new StackLayout { Children = { title, plate, image, next } };
        }
    }

    /// <summary>
    /// Today's auction events; Register gives the user access to the chosen one.
    /// </summary>
    public class RegisterAccessAuctionPage : ContentPage
    {
        public static PopupPage Popup { get; set; }

        public RegisterAccessAuctionPage()
        {
            Title = "Register";
            var events = new Picker { ItemDisplayBinding = new Binding("Text") };
            events.SetBinding(Picker.ItemsSourceProperty, nameof(RegisterAccessAuctionPageViewModel.AuctionEvents));
            events.SetBinding(Picker.SelectedItemProperty, nameof(RegisterAccessAuctionPageViewModel.SelectedEvent));
            var register = new Button { Text = "Register" };
            register.SetBinding(Button.CommandProperty, nameof(RegisterAccessAuctionPageViewModel.RegisterCommand));
            var message = new Label();
            message.SetBinding(Label.TextProperty, nameof(RegisterAccessAuctionPageViewModel.Message));
            Content = new StackLayout { Children = { events, register, message } };
        }
    }

    /// <summary>
    /// Confirmation of a new account; Popup is the popup it has open.
    /// </summary>
    public class ConfirmAccountPage : ContentPage
    {
        public static PopupPage Popup { get; set; }
    }

    /// <summary>
    /// Registration of a new user; Popup is the popup it has open.
    /// </summary>
    public class RegisterPage : ContentPage
    {
        public static PopupPage Popup { get; set; }
    }

    /// <summary>
    /// The attachments of a registration; Popup is the popup it has open.
    /// </summary>
    public class AttachmentsRegisterPage : ContentPage
    {
        public static PopupPage Popup { get; set; }
    }
}
