/*
 * Button type that adds nothing to ExtendedButton and behaves exactly like it.
 */
namespace CYNENOR.LiveBid.Mobile.Adapter.Control
{
    public class BidButton : XLabs.Forms.Controls.ExtendedButton
    {
        public BidButton() : base()
        {
        }
    }
}
