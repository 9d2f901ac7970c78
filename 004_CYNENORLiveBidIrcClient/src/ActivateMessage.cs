/*
 * Message that carries only a lot number, on top of the Type name it inherits.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class ActivateMessage : LiveBidMessage
    {
        public long LotNo { get; set; }
    }
}
