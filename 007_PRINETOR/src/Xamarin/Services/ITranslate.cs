/*
 * Declares one lookup that maps an input text to its translated string.
 */
namespace PRINETOR.Xamarin.Services
{
    public interface ITranslate
    {        
        string Get(string text);
    }
}
