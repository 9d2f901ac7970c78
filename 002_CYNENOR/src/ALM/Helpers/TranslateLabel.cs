using CYNENOR.LiveBid.Mobile.Constants;
using PRINETOR.Xamarin.Services;

namespace ALM.Helpers
{
    /// <summary>
    /// Translates a label key into the user's language from LabelMessage; an unknown key comes
    /// back as it is.
    /// </summary>
    public class TranslateLabel : ITranslate
    {
        public string Get(string text)
        {
            return TranslationUtils.getTranslation(text) ?? text;
        }
    }
}
