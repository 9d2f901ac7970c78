/*
 * WCF service contract that fetches one goods record and its images, both filtered by
 * GoodsCriteria, with SecurityServiceException declared as a fault on each.
 */
using CYNENOR.LiveBid.Core.Models;
using CYNENOR.LiveBid.Criteria;
using System.Collections.ObjectModel;
using System.ServiceModel;
using CYNENOR.LiveBid.Contract.Models;
using CYNENOR.LiveBid.Models;
using ALRATO.Security;

namespace CYNENOR.LiveBid.Bidder.Contract
{
    [ServiceContract]
    public interface IGoodsService
    {
        [OperationContract]
        [FaultContract(typeof(SecurityServiceException))]
        Goods GetGoods(GoodsCriteria criteria);

        /// <summary>
        /// Returns an ObservableCollection, not a List.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(SecurityServiceException))]
        ObservableCollection<GoodsImage> FindGoodsImage(GoodsCriteria criteria);
    }
}
