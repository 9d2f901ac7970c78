/*
 * Subclass of the XLabs ExtendedButton with an empty constructor and no added members.
 */
using XLabs.Forms.Controls;

namespace PRINETOR.Xamarin.Controls
{
    public class ExtendedButton : XLabs.Forms.Controls.ExtendedButton
    {
        public ExtendedButton()
        {
        }
    }
}
