/*
 * Gives the mobile app a typed WCF client for the auction item operations: favourite items, item
 * checks, catalog, history and item lookups. Calls come in through the public methods, which pass
 * their arguments unchanged to the Channel proxy that ClientBase builds through the CreateChannel
 * override, and return its reply. The nested channel class holds a second path that runs an
 * operation by name through BeginInvoke and blocks until the reply arrives. Binding, address and
 * endpoint behavior are all fixed in the constructor, before the first call.
 */
using CYNENOR.LiveBid.Bidder.Contract;
using CYNENOR.LiveBid.Criteria;
using CYNENOR.LiveBid.Models;
using System.ServiceModel;
using System.Collections.Generic;
using System;
using CYNENOR.LiveBid.Mobile.Constants;

namespace CYNENOR.LiveBid.Mobile.ServiceClient
{
    public class AuctionItemServiceClient : ClientBase<IAuctionItemService>, IAuctionItemService
    {
        /// <summary>
        /// Built once per type from the server base address; the parameterless constructor passes it
        /// to the base constructor.
        /// </summary>
        static EndpointAddress endPoint = new EndpointAddress(LiveBidConstants.LiveBidServerAddress + "/AuctionItemServiceServer.svc");

        /// <summary>
        /// Uses a plain BasicHttpBinding with the shared static address, so every instance of this
        /// client targets the same service file.
        /// </summary>
        public AuctionItemServiceClient() : base(new BasicHttpBinding(), endPoint)
        {
            // Attached in the constructor, before Channel is first read, because the channel
            // factory opens on first use and endpoint behaviors take effect when it opens.
            Endpoint.EndpointBehaviors.Add(new ALRATO.Security.MessageSecurityTokenInspector());
        }

        public int AddFavoriteItem(AuctionItem item)
        {
            return Channel.AddFavoriteItem(item);
        }

        public bool CheckBeforeAddAuctionItem(AuctionItem item)
        {
            return Channel.CheckBeforeAddAuctionItem(item);
        }

        public int DeleteFavoriteItem(long favouriteItemID)
        {
            return Channel.DeleteFavoriteItem(favouriteItemID);
        }

        /// <summary>
        /// Returns whatever list the service sends; the wrapper adds no check for a null or empty
        /// result.
        /// </summary>
        public List<AuctionItem> FindAuctionItem(AuctionItemCriteria criteria)
        {
            return Channel.FindAuctionItem(criteria);
        }

        public List<CatalogItem> FindAuctionItemCatalog(AuctionItemCriteria criteria)
        {
            return Channel.FindAuctionItemCatalog(criteria);
        }

        public List<HistoryItem> FindHistoryItem(AuctionItemCriteria criteria)
        {
            return Channel.FindHistoryItem(criteria);
        }

        public AuctionItem GetAuctionItem(AuctionItemCriteria criteria)
        {
            return Channel.GetAuctionItem(criteria);
        }

        public AuctionItem GetAuctionItemByID(Int64 auctionItemID)
        {
            return Channel.GetAuctionItemByID(auctionItemID);
        }

        /// <summary>
        /// Runs each contract operation through ChannelBase's asynchronous Begin/End pair and
        /// blocks the calling thread until the operation completes, which turns it into a
        /// synchronous call.
        /// </summary>
        private class AuctionItemServiceClientChannel : ChannelBase<IAuctionItemService>, IAuctionItemService
        {
            public AuctionItemServiceClientChannel(
            ClientBase<IAuctionItemService> client)
            : base(client)
            { }


            protected T GenericInvokeReturn<T>(params object[] list)
            {
                // Frame 0 is this method and frame 1 is its caller, so a call from FindAuctionItem
                // sends the operation name FindAuctionItem; each caller must carry the exact name
                // of the contract operation it stands for.
                string methodName = new System.Diagnostics.StackTrace().GetFrames()[1].GetMethod().Name;

                IAsyncResult autoCompleteResult = null;

                // Starts unsignalled, so WaitOne below blocks until the completion callback has
                // stored the result.
                System.Threading.ManualResetEvent waitEvent = new System.Threading.ManualResetEvent(false);

                // The arguments go out in the order the caller passed them, and that order must
                // match the operation's parameter order.
                this.BeginInvoke(methodName, list, delegate (IAsyncResult result)
                {
                    autoCompleteResult = result;
                    waitEvent.Set();
                }, null);

                // Blocks with no timeout of its own until the callback has run.
                waitEvent.WaitOne();


                // EndInvoke yields the reply as object and raises any fault from the call; the
                // cast unboxes value results, so for AddFavoriteItem a null reply would throw
                // rather than return 0.
                return (T)this.EndInvoke(methodName, list, autoCompleteResult);
            }

            /// <summary>
            /// Same blocking pattern for an operation with no reply; EndInvoke is still called so
            /// that a fault from the call is raised here.
            /// </summary>
            protected void GenericInvoke(params object[] list)
            {
                string methodName = new System.Diagnostics.StackTrace().GetFrames()[1].GetMethod().Name;

                IAsyncResult autoCompleteResult = null;

                System.Threading.ManualResetEvent waitEvent = new System.Threading.ManualResetEvent(false);

                this.BeginInvoke(methodName, list, delegate (IAsyncResult result)
                {
                    autoCompleteResult = result;
                    waitEvent.Set();

                }, null);

                waitEvent.WaitOne();


                this.EndInvoke(methodName, list, autoCompleteResult);
            }

            public List<AuctionItem> FindAuctionItem(AuctionItemCriteria criteria)
            {
                return GenericInvokeReturn<List<AuctionItem>>(criteria);
            }

            public List<CatalogItem> FindAuctionItemCatalog(AuctionItemCriteria criteria)
            {
                return GenericInvokeReturn<List<CatalogItem>>(criteria);
            }

            public AuctionItem GetAuctionItem(AuctionItemCriteria criteria)
            {
                return GenericInvokeReturn<AuctionItem>(criteria);
            }

            public int AddFavoriteItem(AuctionItem item)
            {
                return GenericInvokeReturn<int>(item);
            }

            public bool CheckBeforeAddAuctionItem(AuctionItem item)
            {
                return GenericInvokeReturn<bool>(item);
            }

            public int DeleteFavoriteItem(Int64 favouriteItemID)
            {
                // The Int64 ID is boxed into the params array and sent as the only argument.
                return GenericInvokeReturn<int>(favouriteItemID);
            }

            public List<HistoryItem> FindHistoryItem(AuctionItemCriteria criteria)
            {
                return GenericInvokeReturn<List<HistoryItem>>(criteria);
            }

            public AuctionItem GetAuctionItemByID(Int64 auctionItemID)
            {
                return GenericInvokeReturn<AuctionItem>(auctionItemID);
            }




        }

        /// <summary>
        /// Hands the base class WCF's own proxy: .NET's ChannelBase cannot end a call to an
        /// operation that has no Begin/End pair, as every operation of this contract is.
        /// </summary>
        protected override IAuctionItemService CreateChannel()
        {
            return base.CreateChannel();
        }


    }
}
