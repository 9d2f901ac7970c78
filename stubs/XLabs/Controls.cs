// Stand-in for XLabs.Forms.Controls (XLabs is not served): the extended controls that 007, 005 and the
// app derive from. The shared code uses them only through the Xamarin.Forms members they inherit.
using Xamarin.Forms;

namespace XLabs.Forms.Controls
{
    public class ExtendedButton : Button
    {
    }

    public class ExtendedEntry : Entry
    {
    }

    public class ExtendedLabel : Label
    {
    }

    public class ImageButton : Button
    {
    }

    public class CheckBox : View
    {
    }
}
