/*
 * Request to join as a guest under the given name.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class RequestToBeGuestMessage : LiveBidMessage
    {
        public string GuestName { get; set; }
    }
}
