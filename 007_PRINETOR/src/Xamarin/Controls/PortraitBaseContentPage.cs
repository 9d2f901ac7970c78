/*
 * Subclass of BaseContentPage that adds nothing, so it inherits all its layout resource updates.
 */
namespace PRINETOR.Xamarin.Controls
{
    public class PortraitBaseContentPage : BaseContentPage
    {
        public PortraitBaseContentPage()
        {
        }
    }
}
