/*
 * View models of the main app's pages. Each one calls the main API through
 * HttpClientExtension.HttpClientInstance.SendAsyncWithToken, reads the JSON reply with Newtonsoft,
 * and raises OnPropertyChanged so the bound views in Pages.cs refresh. Sign-in writes shared
 * static state, HttpClientExtension.Token and App.UserAccount, which MainPage clears again on
 * logout. The detail, gallery and registration models are filled through their Initial methods
 * after they are built.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Net.Http;
using System.Threading.Tasks;
using System.Windows.Input;
using ALM.DTO;
using ALM.DTO.DTOs;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using PELROBEX.DTO.DTOs;
using PRINETOR.Xamarin.DTOs;
using PRINETOR.Xamarin.Helpers;
using Xamarin.Forms;

namespace ALM.ViewModels
{
    /// <summary>
    /// Home page model; it adds nothing to ViewModelBase, so only NavBarDetail and PreviousPage
    /// exist to bind.
    /// </summary>
    public class CalendarPageViewModel : ViewModelBase
    {
    }

    /// <summary>
    /// Signs in against the main API's Token (grant_type=password): the bearer token goes to
    /// HttpClientExtension, the user to App.UserAccount.
    /// </summary>
    public class MyAccountPageViewModel : ViewModelBase
    {
        /// <summary>
        /// Backing field of Message, kept so its setter can raise the change.
        /// </summary>
        private string message;
        /// <summary>
        /// Computed from App.UserAccount on each read, so the label updates only when "UserCode" is
        /// raised, which sign-in does after replacing App.UserAccount.
        /// </summary>
        public string UserCode => App.UserAccount?.UserCode;
        public string UserName { get; set; }
        public string Password { get; set; }
        public string Message
        {
            get { return message; }
            set { message = value; OnPropertyChanged("Message"); }
        }
        public ICommand SignInCommand { get; }

        public MyAccountPageViewModel()
        {
            // Posts the credentials form-encoded to the token address, with the user's current
            // language, then reads the reply as a loose JObject.
            SignInCommand = new Command(async () =>
            {
                HttpResponseMessage response = await HttpClientExtension.HttpClientInstance.SendAsyncWithToken(API.BaseUrlToken, HttpMethod.Post,
                    new { grant_type = ALMDefault.grant_type, username = UserName, password = Password }, Settings.CurrentUserLanguage, "application/x-www-form-urlencoded");
                JObject result = JsonConvert.DeserializeObject<JObject>(await response.Content.ReadAsStringAsync());
                // A reply without access_token, or one that deserializes to null, counts as a
                // failed sign-in and leaves the token and user untouched.
                if (result?["access_token"] == null)
                {
                    // The server's error_description is shown when present, otherwise the fixed
                    // text.
                    Message = (string)result?["error_description"] ?? "Sign-in failed";
                    return;
                }
                HttpClientExtension.Token = (string)result["access_token"];
                // ToObject fills UserAccountDTO from reply properties of the same names, so each
                // code stays null if the reply lacks it.
                App.UserAccount = result.ToObject<UserAccountDTO>();
                // Clears any message left by an earlier failed try.
                Message = "";
                OnPropertyChanged("UserCode");
            });
        }
    }

    /// <summary>
    /// Reads one item's detail from the main API.
    /// </summary>
    public class ProductDetailPageViewModel : ViewModelBase
    {
        private ProductDetailDTO product;
        public ProductDetailDTO Product
        {
            get { return product; }
            set { product = value; OnPropertyChanged("Product"); }
        }

        /// <summary>
        /// companyCode and itemCode must not be null, since Uri.EscapeDataString throws on null; it
        /// also escapes them for the query, e.g. "A B" becomes "A%20B".
        /// </summary>
        public async void Initial(string companyCode, string itemCode, bool isHistory, string previousPage, object parameter)
        {
            PreviousPage = previousPage;
            HttpResponseMessage response = await HttpClientExtension.HttpClientInstance.SendAsyncWithToken(
                API.BaseUrl + API.GetProductDetailByItem + "?companyCode=" + Uri.EscapeDataString(companyCode) + "&itemCode=" + Uri.EscapeDataString(itemCode),
                HttpMethod.Get, null, Settings.CurrentUserLanguage);
            // The Product setter raises "Product", so every Product.* binding of the detail page
            // refreshes together.
            Product = JsonConvert.DeserializeObject<ProductDetailDTO>(await response.Content.ReadAsStringAsync());
        }
    }

    /// <summary>
    /// The gallery of one item, shown from a chosen image onwards.
    /// </summary>
    public class ProductDetailImagePageViewModel : ViewModelBase
    {
        /// <summary>
        /// Index into Images of the image shown; Initial sets it and NextCommand advances it.
        /// </summary>
        private int position;
        public ObservableCollection<ProductDetailImageDTO> Images { get; private set; }
        public string DisplayName { get; private set; }
        public string LicensePlateNo { get; private set; }
        /// <summary>
        /// Null when there are no images; otherwise position must lie between 0 and Count - 1.
        /// </summary>
        public ProductDetailImageDTO CurrentImage => Images != null && Images.Count > 0 ? Images[position] : null;
        public ICommand NextCommand { get; }

        public ProductDetailImagePageViewModel()
        {
            NextCommand = new Command(() =>
            {
                if (Images == null || Images.Count == 0) return;
                // Wraps past the end: with 3 images, position 2 becomes (2 + 1) % 3 = 0.
                position = (position + 1) % Images.Count;
                OnPropertyChanged("CurrentImage");
            });
        }

        /// <summary>
        /// index is not range-checked here, so it must point into images.
        /// </summary>
        public void Initial(ObservableCollection<ProductDetailImageDTO> images, string displayName, string licensePlateNo, int index)
        {
            Images = images;
            DisplayName = displayName;
            LicensePlateNo = licensePlateNo;
            position = index;
            // Each shown property is raised so a reused page shows the new item at once.
            OnPropertyChanged("DisplayName");
            OnPropertyChanged("LicensePlateNo");
            OnPropertyChanged("CurrentImage");
        }
    }

    /// <summary>
    /// Lists the auction events from the main API and registers the user for the chosen one.
    /// </summary>
    public class RegisterAccessAuctionPageViewModel : ViewModelBase
    {
        private List<ListItem> auctionEvents;
        private string message;
        public List<ListItem> AuctionEvents
        {
            get { return auctionEvents; }
            set { auctionEvents = value; OnPropertyChanged("AuctionEvents"); }
        }
        /// <summary>
        /// Bound to the picker's SelectedItem; RegisterCommand reads it.
        /// </summary>
        public ListItem SelectedEvent { get; set; }
        public string Message
        {
            get { return message; }
            set { message = value; OnPropertyChanged("Message"); }
        }
        public ICommand RegisterCommand { get; }

        public RegisterAccessAuctionPageViewModel()
        {
            RegisterCommand = new Command(async () =>
            {
                // With no event chosen, the command does nothing.
                if (SelectedEvent == null) return;
                // The body is a list holding the one event id, so the chosen ListItem's Value must
                // be integer text or int.Parse throws.
                HttpResponseMessage response = await HttpClientExtension.HttpClientInstance.SendAsyncWithToken(
                    API.BaseUrl + API.RegisterAuctionEventFromLiveBid, HttpMethod.Post, new List<int> { int.Parse(SelectedEvent.Value) }, Settings.CurrentUserLanguage);
                // Only the status code decides the message; the reply body is not read.
                Message = response.IsSuccessStatusCode ? "Registered: " + SelectedEvent.Text : "Registration failed";
            });
        }

        /// <summary>
        /// Loads the events; a given event is chosen at once.
        /// </summary>
        public async void Initial(ListItem auctionEvent, bool isLiveBid)
        {
            HttpResponseMessage response = await HttpClientExtension.HttpClientInstance.SendAsyncWithToken(
                API.BaseUrl + API.GetAuctionEvent, HttpMethod.Get, null, Settings.CurrentUserLanguage);
            // A reply of JSON null becomes an empty list, so the picker always gets a list.
            AuctionEvents = JsonConvert.DeserializeObject<List<ListItem>>(await response.Content.ReadAsStringAsync()) ?? new List<ListItem>();
            // Set after the list arrives, once the events are loaded.
            SelectedEvent = auctionEvent;
        }
    }
}
