/*
 * Base page that hides the navigation bar and back button. On every size allocation it recomputes
 * layout numbers and stores them under fixed keys in the app-wide Application.Current.Resources
 * dictionary, so every page reading those keys shares the latest values. Landscape and portrait
 * get different values, and some values also differ between iOS and other platforms. It also
 * forwards appear and disappear events to a binding context that is an XLabs ViewModel.
 */
using System;
using Xamarin.Forms;
using XLabs.Forms.Mvvm;

namespace CYNENOR.LiveBid.Mobile.Adapter.Control
{
    public class VerticalContentPage : ContentPage
    {
        public VerticalContentPage()
            : base()
        {
            NavigationPage.SetHasNavigationBar(this, false); 
            NavigationPage.SetHasBackButton(this, false); 
        }

        protected override void OnSizeAllocated(double width, double height)
        {
            // A width of 530 or more selects the larger font size of 34; anything narrower gets
            // 30.
            if (width >= 530)
                Application.Current.Resources["fontSize"] = 34;
            else
                Application.Current.Resources["fontSize"] = 30;

            // Counts how many 160-wide thumbnails fit per row, with non-iOS platforms first
            // reserving 4 units; for example, width 700 on iOS gives floor(4.375) = 4.
            double thumbnailsPerRow;
            if (Device.OS == TargetPlatform.iOS)
                thumbnailsPerRow = Math.Floor(width / 160f);
            else
                thumbnailsPerRow = Math.Floor((width - 4) / 160f);

            // This is the space left after 160 per thumbnail plus 6 of spacing each; width 700
            // with 4 per row leaves 700 - 24 - 640 = 36.
            double excess = width - (6 * thumbnailsPerRow) - (160 * Math.Floor(thumbnailsPerRow));

            // The leftover is shared evenly and rounded down, so 160 + floor(36 / 4) gives a width
            // of 169.
            double thumbnailWidth = 160 + Math.Floor(excess / thumbnailsPerRow);
            Application.Current.Resources["thumbnailWidth"] = thumbnailWidth;

            // This matches on the runtime type name, so only a subclass named exactly
            // MyProxyBidPage gets the taller 285 thumbnails; renaming that class changes the
            // result.
            if (GetType().Name == "MyProxyBidPage")
                Application.Current.Resources["thumbnailHeight"] = 285;
            else
                Application.Current.Resources["thumbnailHeight"] = 265;

            Application.Current.Resources["screenWidth"] = width;
            Application.Current.Resources["screenHeight"] = height;

            base.OnSizeAllocated(width, height);

            // The height less 100 is the base for the half-height, frame and grid values below.
            double NavigationHeight = height - 100;

            // Landscape means width strictly greater than height, so a square size takes the
            // portrait branch.
            if (width > height)
            {
                Application.Current.Resources["paddingMyAccountPageImg"] = (new Thickness(15, 10, 15, 0));
                Application.Current.Resources["orientation"] = StackOrientation.Horizontal;
                Application.Current.Resources["reOrientation"] = StackOrientation.Vertical;
                Application.Current.Resources["btnProxyWidthRequest"] = 0;

                Application.Current.Resources["halfWidth"] = width / 2;
                Application.Current.Resources["halfHeight"] = NavigationHeight - 20;

                Application.Current.Resources["ImageHeightProductDetail"] = height - 110;
                Application.Current.Resources["ImagelWidthProductDetail"] = (Width / 2.5);
                Application.Current.Resources["IsBottomMenu"] = false;
                Application.Current.Resources["ImageHeightProductDetailImage"] = height - 150;
                Application.Current.Resources["ImagelWidthProductDetailImage"] = (height / 1.1);
                Application.Current.Resources["heightRequestBigFrame"] = (height - 108) / 2;

                Application.Current.Resources["heightRequestGridMyAccount"] = height - 120;
            }
            else
            {
                Application.Current.Resources["paddingMyAccountPageImg"] = (new Thickness(35, 10, 35, 0));
                Application.Current.Resources["orientation"] = StackOrientation.Vertical;
                Application.Current.Resources["reOrientation"] = StackOrientation.Horizontal;
                Application.Current.Resources["btnProxyWidthRequest"] = (width / 2.5);

                Application.Current.Resources["halfWidth"] = width;
                Application.Current.Resources["halfHeight"] = NavigationHeight / 3;

                Application.Current.Resources["ImageHeightProductDetail"] = (height / 2.5);
                Application.Current.Resources["ImagelWidthProductDetail"] = (width);
                Application.Current.Resources["IsBottomMenu"] = true;
                Application.Current.Resources["ImageHeightProductDetailImage"] = height - 200;
                Application.Current.Resources["ImagelWidthProductDetailImage"] = (width);
                Application.Current.Resources["heightRequestBigFrame"] = NavigationHeight / 3.8;

                // The grid gets the height left after two big frames; for example, height 800 on
                // iOS gives 700 - 33 - 2 * (700 / 3.8 ≈ 184.2) ≈ 298.6.
                double gridSize;
                if (Device.OS == TargetPlatform.iOS)
                {
                    gridSize = NavigationHeight - 33;
                    Application.Current.Resources["heightRequestGridMyAccount"] = gridSize - (ToDouble(Application.Current.Resources["heightRequestBigFrame"]) * 2);
                }
                else
                {
                    gridSize = NavigationHeight - 10; 
                    Application.Current.Resources["heightRequestGridMyAccount"] = gridSize - (ToDouble(Application.Current.Resources["heightRequestBigFrame"]) * 2);
                }
            }
        }

        /// <summary>
        /// Formats any object with ToString and parses it with Double.TryParse; it returns null for
        /// null input or for text that does not parse.
        /// </summary>
        public double? ToDouble(object number)
        {
            if (number == null)
                return null;

            double ret;
            if (Double.TryParse(number.ToString(), out ret))
                return ret;
            else
                return null;

        }

        /// <summary>
        /// Calls OnViewAppearing only when the binding context is an XLabs ViewModel; any other or
        /// null context is ignored.
        /// </summary>
        protected override void OnAppearing()
        {
            base.OnAppearing();

            if (BindingContext != null)
            {
                if ((BindingContext as ViewModel) != null)
                {
                    ((ViewModel)BindingContext).OnViewAppearing();
                }
            }
        }

        /// <summary>
        /// Mirrors OnAppearing and calls OnViewDisappearing on a ViewModel binding context.
        /// </summary>
        protected override void OnDisappearing()
        {
            base.OnDisappearing();

            if (BindingContext != null)
            {
                if ((BindingContext as ViewModel) != null)
                {
                    ((ViewModel)BindingContext).OnViewDisappearing();
                }
            }
        }
    }
}
