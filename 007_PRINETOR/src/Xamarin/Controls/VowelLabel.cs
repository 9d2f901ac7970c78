/*
 * Subclass of the Xamarin.Forms Label that adds nothing, with an empty constructor.
 */
using Xamarin.Forms;

namespace PRINETOR.Xamarin.Controls
{
    public class VowelLabel : Label
    {
        public VowelLabel()
        {
        }
    }
}
