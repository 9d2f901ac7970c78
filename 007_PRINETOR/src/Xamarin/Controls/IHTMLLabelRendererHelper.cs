/*
 * Supplies the font family name and integer font size for HTML label rendering.
 */
namespace PRINETOR.Xamarin.Controls
{
    public interface IHTMLLabelRendererHelper
    {
        string FontFamily { get; }
        int FontSize { get; }
    }
}
