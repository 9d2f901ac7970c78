/*
 * Subclass of the XLabs ExtendedLabel with an empty constructor and no added members.
 */
using XLabs.Forms.Controls;

namespace PRINETOR.Xamarin.Controls
{
    public class ExtendedLabel : XLabs.Forms.Controls.ExtendedLabel
    {
        public ExtendedLabel()
        {
        }
    }
}
