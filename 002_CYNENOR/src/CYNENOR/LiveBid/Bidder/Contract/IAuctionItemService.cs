/*
 * WCF service contract through which a bidder client searches auction items, catalog entries and
 * bid history, fetches a single item, and adds, checks or removes favourites. Every operation
 * declares SecurityServiceException as a fault contract, so a security failure on the service side
 * can reach the caller as a typed fault. Most operations filter through one shared
 * AuctionItemCriteria type.
 */
using CYNENOR.LiveBid.Criteria;
using CYNENOR.LiveBid.Models;
using System.Collections.Generic;
using System.ServiceModel;
using ALRATO.Security;

namespace CYNENOR.LiveBid.Bidder.Contract
{
    [ServiceContract]
    public interface IAuctionItemService
    {
        [OperationContract]
        [FaultContract(typeof(SecurityServiceException))]
        List<AuctionItem> FindAuctionItem(AuctionItemCriteria criteria);
        [OperationContract]
        [FaultContract(typeof(SecurityServiceException))]
        List<CatalogItem> FindAuctionItemCatalog(AuctionItemCriteria criteria);
        [FaultContract(typeof(SecurityServiceException))]
        [OperationContract]
        AuctionItem GetAuctionItem(AuctionItemCriteria criteria);
        [FaultContract(typeof(SecurityServiceException))]
        [OperationContract]
        AuctionItem GetAuctionItemByID(long auctionItemID);
        [OperationContract]
        [FaultContract(typeof(SecurityServiceException))]
        int AddFavoriteItem(AuctionItem item);
        [OperationContract]
        [FaultContract(typeof(SecurityServiceException))]
        bool CheckBeforeAddAuctionItem(AuctionItem item);
        /// <summary>
        /// Takes the favourite entry's ID, not the AuctionItem that AddFavoriteItem takes.
        /// </summary>
        [FaultContract(typeof(SecurityServiceException))]
        [OperationContract]
        int DeleteFavoriteItem(long favouriteItemID);
        [OperationContract]
        [FaultContract(typeof(SecurityServiceException))]
        List<HistoryItem> FindHistoryItem(AuctionItemCriteria criteria);
    }
}
