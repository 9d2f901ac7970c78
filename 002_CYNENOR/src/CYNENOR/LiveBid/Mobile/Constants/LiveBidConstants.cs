namespace CYNENOR.LiveBid.Mobile.Constants
{
    using System.Reflection;
    using System.Resources;
    using ALM.Extensions;
    using PRINETOR.Xamarin.Helpers;
    using System.Globalization;

    public class LiveBidConstants
    {
        public static string LiveBidServerAddress;

        /// <summary>
        /// Option string passed to the VLC player, giving it a network cache of 2000 ms.
        /// </summary>
        public static string[] VlcPlayerOption = new string[]

        {
            ":network-caching=2000",
        };
    }

    public class TranslationUtils
    {
        /// <summary>
        /// Looks up a label in the ALM.LabelMessage resources for the user's current culture.
        /// It returns null when no entry has the key.
        /// </summary>
        public static string getTranslation(string text)
        {
            ResourceManager rm = new ResourceManager(ResourceId, typeof(TranslateExtension).GetTypeInfo().Assembly);
            string resx = rm.GetString(text, new CultureInfo(Settings.CurrentUserCulture));
            return resx;
        }

        const string ResourceId = "ALM.LabelMessage";
    }
}
