/*
 * Wraps one LaneEventMobile as a row in the lane list, deriving an icon and a display label
 * whenever the lane event is set.
 */
using CYNENOR.LiveBid.Models;
using CYNENOR.LiveBid.Mobile.Service;
using Xamarin.Forms;
using System;
using System.Reflection;

namespace CYNENOR.LiveBid.Bidder.ViewModels
{
    public class LaneVM : ViewModelBase
    {
        bool isChecked;
        public bool IsChecked
        {
            get { return isChecked; }
            set
            {
                isChecked = value;
                OnPropertyChanged("IsChecked");
            }
        }

        LaneEventMobile laneEvent;
        /// <summary>
        /// The value must not be null: a null value makes the CategoryCode check throw inside the
        /// swallowed try, and then the Lane line throws out of the setter.
        /// </summary>
        public LaneEventMobile LaneEvent
        {
            get { return laneEvent; }
            set
            {
                laneEvent = value;
                OnPropertyChanged("LaneEvent");
                try
                {
                    // "CR" picks the car image and "MT" the motorcycle image; any other code,
                    // including null, picks the generic image.
                    if (laneEvent.CategoryCode == "CR")
                    {
                        CarImageSource = ImageSource.FromResource("PELROBEX.Images.Car.png", Assembly.GetAssembly(typeof(ALM.App)));
                    }
                    else if (laneEvent.CategoryCode == "MT")
                    {
                        CarImageSource = ImageSource.FromResource("PELROBEX.Images.Motorcycle.png", Assembly.GetAssembly(typeof(ALM.App)));
                    }
                    else
                    {
                        CarImageSource = ImageSource.FromResource("PELROBEX.Images.Other.png", Assembly.GetAssembly(typeof(ALM.App)));
                    }
                }
                catch (Exception)
                {

                }

                // prepare standard lane description
                // e.g. Lane 02
                Lane = string.Format("{0} {1}", new ALM.Helpers.TranslateLabel().Get("Lane"), laneEvent.AuctionLaneNo);
            }
        }

        public LaneVM()
        {
        }

        ImageSource carImageSource;
        public ImageSource CarImageSource
        {
            get { return carImageSource; }
            set
            {
                carImageSource = value;
                OnPropertyChanged("CarImageSource");
            }
        }

        string lane;
        public string Lane
        {
            get { return lane; }
            set
            {
                lane = value;
                OnPropertyChanged("Lane");
            }
        }
    }
}
