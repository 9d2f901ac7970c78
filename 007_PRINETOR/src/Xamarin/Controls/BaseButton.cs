/*
 * Subclass of the Xamarin.Forms Button that adds nothing, with an empty constructor.
 */
using Xamarin.Forms;

namespace PRINETOR.Xamarin.Controls
{
    public class BaseButton : Button
    {
        public BaseButton()
        {
        }
    }
}
