/*
 * WCF service contract with a single operation that returns the LiveBid configuration as a
 * LiveBidConfigurationCache.
 */
using CYNENOR.LiveBid.Core.Models;
using System.ServiceModel;
using ALRATO.Security;

namespace CYNENOR.LiveBid.Bidder.Contract
{
    [ServiceContract]
    public interface IConfigurationService
    {
        [OperationContract]
        LiveBidConfigurationCache FindConfiguration();
    }
}
