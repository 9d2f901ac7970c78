/*
 * Forwards mask and shadow requests on a View to a static provider, which must be assigned before
 * either extension is called. Both methods only delegate to it.
 */
using PRINETOR.Xamarin.Controls;
using Xamarin.Forms;

namespace PRINETOR.Xamarin.Extensions
{
    public static class ViewEffectExtensions
    {
        public static IViewEffectExtensionProvider ViewExtensionProvider { get; set; }

        public static void ApplyMask(this View view, ViewMaskerType maskType)
        {
            ViewExtensionProvider.ApplyMaskToView(view, maskType);
        }

        public static void ToggleShadow(this View view, bool isOn)
        {
            ViewExtensionProvider.ToggleViewShadow(view, isOn);
        }
    }
}
