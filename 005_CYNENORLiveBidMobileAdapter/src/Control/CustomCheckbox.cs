/*
 * Checkbox subclass with an empty constructor that behaves like XLabs CheckBox.
 */
namespace CYNENOR.LiveBid.Mobile.Adapter.Control
{
    public class CustomCheckbox : XLabs.Forms.Controls.CheckBox
    {
        public CustomCheckbox()
        {

        }

    }
}
