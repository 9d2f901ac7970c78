/*
 * Two mask styles passed to ViewEffectExtensions.ApplyMask and on to the provider.
 */
namespace PRINETOR.Xamarin.Controls
{
    public enum ViewMaskerType
    {
        Rounded,
        Borderless
    }
}
