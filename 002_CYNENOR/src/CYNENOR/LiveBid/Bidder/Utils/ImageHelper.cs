/*
 * Turns a URL string into a Xamarin.Forms image source that loads from that URI.
 */
using System;
using Xamarin.Forms;

namespace CYNENOR.LiveBid.Bidder.Utils
{
    public static class ImageHelper
    {
        public static ImageSource GetBitmapImage(string url)
        {
            return ImageSource.FromUri(new Uri(url));
        }
    }
}
