/*
 * Shows a popup for entering a price, plus free text for sellers, and passes the entries to the
 * LaneEventVM bound as its context. The constructor reads the current security profile once to
 * choose seller (approve) or buyer (quote) mode, which sets which headers, labels and inputs are
 * visible. Accept runs the view-model commands and then closes the popup; Cancel only closes it.
 */
using System;
using System.Net.Http;
using ALM.Extensions;
using ALM.Helpers;
using ALM.ViewModels;
using ALM.Views;
using ALRATO.Security;
using ModernHttpClient;
using Newtonsoft.Json;
using CYNENOR.LiveBid.Bidder.ViewModels;
using Microsoft.Practices.Unity;
using PRINETOR.Xamarin.Services;
using Xamarin.Forms;
using Xamarin.Forms.Xaml;

namespace CYNENOR.LiveBid.Mobile
{
    [XamlCompilation(XamlCompilationOptions.Compile)]
    public partial class AcceptPopup
    {
        private IUnityContainer container = new UnityContainer();
        public AcceptPopup()
        {
            NavigationPage.SetHasNavigationBar(this, false);
            NavigationPage.SetHasBackButton(this, false);
            InitializeComponent();
            IsCloseOnBackgroundClick = false;

            if (ClientAuthenticationHelper.SecurityProfile.IsSeller)
            {
                IsSellerShow();
            }
            else
            {
                IsBuyerShow();
            }
            
        }

        void IsBuyerShow()
        {
            QuoteHeader.IsVisible = true;
            ApproveHeader.IsVisible = false;
            InputText.IsVisible = false;
            ApproveLabel.IsVisible = false;
            QuoteLabel.IsVisible = true;
            TextLabel.IsVisible = false;
           
        }

        void IsSellerShow()
        {
            QuoteHeader.IsVisible = false;
            ApproveHeader.IsVisible = true;
            ApproveLabel.IsVisible = true;
            QuoteLabel.IsVisible = false;
            InputText.IsVisible = true;
        }

        /// <summary>
        /// Android tablets in landscape get zero padding; otherwise a 20-unit top inset is applied
        /// only when the version service exists and reports IsOver7iOS, and the padding is left
        /// unchanged in any other case.
        /// </summary>
        protected override void OnSizeAllocated(double _width, double _height)
        {
            if (Device.OS == TargetPlatform.Android && Device.Idiom == TargetIdiom.Tablet && _width > _height)
            {
                Padding = new Thickness(0, 0, 0, 0);
            }
            else
            {
                IVersionService s = DependencyService.Get<IVersionService>();
                if (s != null && s.IsOver7iOS)
                {
                    Padding = new Thickness(0, 20, 0, 0);
                }
            }

            base.OnSizeAllocated(_width, _height);
        }

        private void OnClose()
        {
            // Pops only when a popup is on the stack, then clears the static
            // ConfirmAccountPage.Popup reference in either case.
            if (Rg.Plugins.Popup.Services.PopupNavigation.PopupStack.Count > 0)
            {
                Rg.Plugins.Popup.Services.PopupNavigation.PopAsync();
            }

            ConfirmAccountPage.Popup = null;
        }
        private void Accept_Btn(object sender, EventArgs e)
        {
            var context = (LaneEventVM)BindingContext;
            // Text is sent whenever the input is non-null, in both roles, and before any price
            // handling.
            if (InputText.Text != null)
            {
                context.SellerText = InputText.Text;
                context.SellerTextCommand.Execute(null);
            }
            double price;
            // An empty or unparsable price skips the commands, but the popup still closes.
            if (!string.IsNullOrEmpty(InputValue.Text) && double.TryParse(InputValue.Text, out price))
            {
                if (ClientAuthenticationHelper.SecurityProfile.IsSeller)
                {
                    context.ApproveCommand.Execute(price);
                    context.SetBtnQuotingLabel(InputValue.Text);
                }
                else
                {
                    context.QuoteCommand.Execute(price);
                    context.SetBtnQuotingLabel(InputValue.Text);
                }

            }
            OnClose();
        }

        double value;
        /// <summary>
        /// Re-inserts group separators and drops decimals, e.g. 1234567.6 becomes "1,234,568" with
        /// comma as separator; "1,234" still parses in Accept_Btn. A value of 0 formats to an empty
        /// string.
        /// </summary>
        private void AutoFormat(object sender, TextChangedEventArgs e)
        {
            if (double.TryParse(InputValue.Text, out value))
            {
                InputValue.Text = string.Format("{0:#,###}", value);
            }
            
        }
        private void Cancel_Btn(object sender, EventArgs e)
        {
            OnClose();
        }
    }
}
