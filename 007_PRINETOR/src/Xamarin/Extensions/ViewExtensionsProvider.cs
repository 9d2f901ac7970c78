/*
 * Declares the mask shapes and a provider interface that masks a Forms View to one of those shapes
 * and switches its shadow on or off.
 */
using Xamarin.Forms;

namespace PRINETOR.Xamarin.Extensions
{
    public enum ViewMaskerType
    {
        None,
        Circle,
        Triangle,
        Square
    };

    public interface IViewEffectExtensionProvider
    {
        void ApplyMaskToView(View view, ViewMaskerType maskType);
        void ToggleViewShadow(View view, bool isOn);
    }
}
