/*
 * Lazily caches the configuration service's reply in a static property for the whole process.
 */
using CYNENOR.LiveBid.Bidder.Contract;
using CYNENOR.LiveBid.Core.Models;
using Microsoft.Practices.Unity;

namespace CYNENOR.LiveBid.Bidder.Utils
{
    /// <summary>
    /// Holds the configuration read once from the configuration service.
    /// </summary>
    public static class LiveBidConfigurationCacheHolder
    {
        public static LiveBidConfigurationCache Configuration { get; private set; }

        public static void Initialize(IUnityContainer container)
        {
            // Only the first call asks the service; if it returns null, the next call asks again.
            if (Configuration == null)
            {
                Configuration = container.Resolve<IConfigurationService>().FindConfiguration();
            }
        }
    }
}
