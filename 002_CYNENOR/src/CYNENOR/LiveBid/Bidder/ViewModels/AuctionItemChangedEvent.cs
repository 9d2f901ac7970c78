/*
 * Prism pub/sub event type that carries a HilightItem payload to its subscribers.
 */
using Prism.Events;

namespace CYNENOR.LiveBid.Bidder.ViewModels
{
    public class AuctionItemChangedEvent : PubSubEvent<HilightItem>
    {
        public AuctionItemChangedEvent()
        {
        }
    }
}
