using System;
using Xamarin.Forms;
using XLabs.Forms.Mvvm;

namespace PRINETOR.Xamarin.Controls
{
    /// <summary>
    /// Base content page, used to notify ViewModel that view has Apperared
    /// </summary>
    public class BaseContentPage : ContentPage
    {
        public BaseContentPage()
        {
			// Every derived page hides the navigation bar and back button.
			global::Xamarin.Forms.NavigationPage.SetHasNavigationBar(this, false);
			global::Xamarin.Forms.NavigationPage.SetHasBackButton(this, false);

        }


        /// <summary>
        /// Writes shared layout values into Application resources on every size change, so all
        /// pages bound to these keys follow the page sized last.
        /// </summary>
        protected override void OnSizeAllocated(double width, double height)
        {
            //screen width >= 530 iphone 6 plus / iphone pro max  
            if (width >= 530)
            {
                Application.Current.Resources["fontSize"] = 34; //font size button
            }
            else
            {
                Application.Current.Resources["fontSize"] = 30;
            }

            double numberProductPerRow;
            // default 160 is width of image (check FastCell (PRINETOR.Xamarin) ImageHeightRequest="160")
            //cuz CollectionView can't row spacing and column spacing
            if (Device.OS == TargetPlatform.iOS)
            {
                // Columns of 160-wide thumbnails that fit. Example: width 360 gives 2.
                numberProductPerRow = Math.Floor(width / 160);
            }
            else
            {
                // Android first takes 4 off the width. Example: (360 - 4) / 160 = 2.2, floored to
                // 2.
                numberProductPerRow = Math.Floor((width - 4) / 160);
            }

            //padding right + left in content page ( 3 + 3 )

            //cal padding left and right of CollectionView
            //howManyPaddingINeed * padding in 1 side
            var paddingMultiplySide = 6 * numberProductPerRow;

            //if i get expect padding , i have one space left (doesn't contend 160)
            var extraPadding = width - paddingMultiplySide - 160 * Math.Floor(numberProductPerRow);

            //160 is defalut
            //CollectionView has a padding and 0x spacing
            //i need 0x spacing because it can't show proudct line (cuz product list has white background)
            //manual add padding
            double sizeOfImage = 160 + Math.Floor(extraPadding / numberProductPerRow);
            // Example: width 360 with 2 per row: extra = 360 - 12 - 320 = 28, so each thumbnail is
            // 160 + 14 = 174.
            Application.Current.Resources["thumbnailWidth"] = sizeOfImage;

            // Matched by runtime type name, so renaming that page class drops its height to 265.
            if (GetType().Name == "MyProxyBidPage")
            {
                Application.Current.Resources["thumbnailHeight"] = 285;
            }
            else
            {
                Application.Current.Resources["thumbnailHeight"] = 265;
            }
           

            //screenWidth that were using to progress bar on myprxoybid page
            Application.Current.Resources["screenWidth"] = width;
            Application.Current.Resources["screenHeight"] = height;



            base.OnSizeAllocated(width, height);
            var appNavBarHeight = 100;
            var marginContent = 20;

            // A square size counts as portrait.
            if (width > height) //landscape
            {
                Application.Current.Resources["paddingMyAccountPageImg"] = new Thickness(15, 10, 15, 0);

                Application.Current.Resources["orientation"] = StackOrientation.Horizontal;
                Application.Current.Resources["reOrientation"] = StackOrientation.Vertical;
                Application.Current.Resources["btnProxyWidthRequest"] = 0;

                Application.Current.Resources["halfWidth"] = width / 2;
                // Example: height 400 gives 400 - 100 - 20 = 280.
                Application.Current.Resources["halfHeight"] = height - appNavBarHeight - marginContent;
                Application.Current.Resources["ImageHeightProductDetail"] = height - 110; //110 is height of top bar
                Application.Current.Resources["ImagelWidthProductDetail"] = Width / 2.5;
                Application.Current.Resources["IsBottomMenu"] = false;
                Application.Current.Resources["ImageHeightProductDetailImage"] = height - 150;
                Application.Current.Resources["ImagelWidthProductDetailImage"] = (height / 1.1);
                // Example: height 400 gives (400 - 108) / 2 = 146.
                Application.Current.Resources["heightRequestBigFrame"] = (height - 108) / 2;
                Application.Current.Resources["heightRequestGridMyAccount"] = height - 120;

            }
            else  //portrait
            {
                Application.Current.Resources["paddingMyAccountPageImg"] = new Thickness(35, 10, 35, 0);

                Application.Current.Resources["orientation"] = StackOrientation.Vertical;
                Application.Current.Resources["reOrientation"] = StackOrientation.Horizontal;
                Application.Current.Resources["btnProxyWidthRequest"] = width / 2.5;

                Application.Current.Resources["halfWidth"] = width;
                // Example: height 700 gives (700 - 100) / 3 = 200.
                Application.Current.Resources["halfHeight"] = (height - appNavBarHeight) / 3;
                Application.Current.Resources["ImageHeightProductDetail"] = height / 2.5;
                Application.Current.Resources["ImagelWidthProductDetail"] = width;
                Application.Current.Resources["IsBottomMenu"] = true;
                Application.Current.Resources["ImageHeightProductDetailImage"] = height - 200;
                Application.Current.Resources["ImagelWidthProductDetailImage"] = width;
                var heightRequestBigFrame = (height - appNavBarHeight) / 3.8;
                Application.Current.Resources["heightRequestBigFrame"] = heightRequestBigFrame;
                // Example: height 700 gives a frame of 600 / 3.8 ≈ 157.9, so the grid is 700 - 100
                // - 33 - 315.8 ≈ 251.2 on iOS and ≈ 274.2 on other platforms.
                Application.Current.Resources["heightRequestGridMyAccount"] = (Device.OS == TargetPlatform.iOS) ? height - appNavBarHeight - 33 - heightRequestBigFrame * 2 : height - appNavBarHeight - 10 - heightRequestBigFrame * 2;
            }
        }
        

        /// <summary>
        /// Notify ViewModel that view has Appeared
        /// </summary>
        protected override void OnAppearing()
        {
            base.OnAppearing();
            // Only ViewModel contexts are notified; any other binding context is ignored.
            if (BindingContext != null && BindingContext is ViewModel)
            {
                ((ViewModel)BindingContext).OnViewAppearing();
            }
        }

        /// <summary>
        /// Notify ViewModel that view has Disappeared
        /// </summary>
        protected override void OnDisappearing()
        {
            base.OnDisappearing();
            if (BindingContext != null && BindingContext is ViewModel)
            {
                ((ViewModel)BindingContext).OnViewDisappearing();
            }
        }

    }
}
