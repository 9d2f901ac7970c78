/*
 * Reads goods records and their images from the server for the mobile app over basic HTTP. The two
 * public methods pass the criteria straight to the Channel proxy that the CreateChannel override
 * supplies, and return its reply. The nested channel class is a by-name synchronous path. It names
 * the operation after its caller, starts it with BeginInvoke, blocks on an event the callback
 * sets, and ends it with EndInvoke.
 */
using CYNENOR.LiveBid.Bidder.Contract;
using CYNENOR.LiveBid.Contract.Models;
using CYNENOR.LiveBid.Criteria;
using CYNENOR.LiveBid.Models;
using System.ServiceModel;
using System;
using CYNENOR.LiveBid.Mobile.Constants;
using System.Collections.ObjectModel;

namespace CYNENOR.LiveBid.Mobile.ServiceClient
{
    public class GoodsServiceClient : ClientBase<IGoodsService>, IGoodsService
    {
        /// <summary>
        /// Static endpoint that the parameterless constructor connects to.
        /// </summary>
        static EndpointAddress endPoint = new EndpointAddress(LiveBidConstants.LiveBidServerAddress + "/GoodsServiceServer.svc");

        public GoodsServiceClient() : base(new BasicHttpBinding(), endPoint)
        {
            // Set in the constructor so the behavior is present before the first call opens the
            // channel.
            Endpoint.EndpointBehaviors.Add(new ALRATO.Security.MessageSecurityTokenInspector());
        }

        public ObservableCollection<GoodsImage> FindGoodsImage(GoodsCriteria criteria)
        {
            return Channel.FindGoodsImage(criteria);
        }

        public Goods GetGoods(GoodsCriteria criteria)
        {
            return Channel.GetGoods(criteria);
        }

        private class GoodsServiceClientChannel : ChannelBase<IGoodsService>, IGoodsService
        {
            public GoodsServiceClientChannel(
            ClientBase<IGoodsService> client)
            : base(client)
            { }


            protected T GenericInvokeReturn<T>(params object[] list)
            {
                // GetFrames()[1] is the wrapper that called in, so GetGoods invokes the operation
                // named GetGoods.
                string methodName = new System.Diagnostics.StackTrace().GetFrames()[1].GetMethod().Name;

                IAsyncResult autoCompleteResult = null;

                // Unsignalled at first, so the thread stops at WaitOne until the callback has
                // stored the result.
                System.Threading.ManualResetEvent waitEvent = new System.Threading.ManualResetEvent(false);

                this.BeginInvoke(methodName, list, delegate (IAsyncResult result)
                {
                    autoCompleteResult = result;
                    waitEvent.Set();
                }, null);

                waitEvent.WaitOne();


                // A fault from the call is thrown by EndInvoke here; otherwise the reply is cast
                // to the requested type.
                return (T)this.EndInvoke(methodName, list, autoCompleteResult);
            }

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


                // Ends the call and surfaces any fault, with no value handed back.
                this.EndInvoke(methodName, list, autoCompleteResult);
            }

            public Goods GetGoods(GoodsCriteria criteria)
            {
                return GenericInvokeReturn<Goods>(criteria);
            }

            public ObservableCollection<GoodsImage> FindGoodsImage(GoodsCriteria criteria)
            {
                // The image list comes back as the ObservableCollection type that the contract
                // declares.
                return GenericInvokeReturn<ObservableCollection<GoodsImage>>(criteria);
            }
        }

        /// <summary>
        /// Hands the base class WCF's own proxy: .NET's ChannelBase cannot end a call to an
        /// operation that has no Begin/End pair, as every operation of this contract is.
        /// </summary>
        protected override IGoodsService CreateChannel()
        {
            return base.CreateChannel();
        }


    }
}
