/*
 * Looks up lane events on the server for the mobile app, either as lists by site ID or as a single
 * event by criteria. Public calls go straight to the Channel proxy from the CreateChannel
 * override, with their arguments unchanged. The nested channel class gives a second, synchronous
 * route. It takes the operation name from the calling method's frame, starts the call with
 * BeginInvoke, waits on an event set by the callback and reads the reply with EndInvoke.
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
    public class LaneEventServiceClient : ClientBase<ILaneEventService>, ILaneEventService
    {
        /// <summary>
        /// Static address that the parameterless constructor connects to.
        /// </summary>
        static EndpointAddress endPoint = new EndpointAddress(LiveBidConstants.LiveBidServerAddress + "/LaneEventServiceServer.svc");

        /// <summary>
        /// All instances share the static address; only the binding is created per client.
        /// </summary>
        public LaneEventServiceClient() : base(new BasicHttpBinding(), endPoint)
        {
            // Added before any call, because endpoint behaviors take effect when the channel
            // factory opens on first use.
            Endpoint.EndpointBehaviors.Add(new ALRATO.Security.MessageSecurityTokenInspector());
        }

        public List<LaneEvent> FindLaneEvent(string siteid)
        {
            return Channel.FindLaneEvent(siteid);
        }

        public List<LaneEventMobile> FindLaneEventMobile(string siteid)
        {
            return Channel.FindLaneEventMobile(siteid);
        }

        public LaneEvent GetLaneEvent(LaneEventCriteria criteria)
        {
            return Channel.GetLaneEvent(criteria);
        }

        /// <summary>
        /// Each method below passes its arguments to GenericInvokeReturn, which sends them under
        /// that method's own name.
        /// </summary>
        private class LaneEventServiceClientChannel : ChannelBase<ILaneEventService>, ILaneEventService
        {
            public LaneEventServiceClientChannel(
            ClientBase<ILaneEventService> client)
            : base(client)
            { }


            protected T GenericInvokeReturn<T>(params object[] list)
            {
                // The caller's name is the operation name, so FindLaneEventMobile must match the
                // contract operation exactly.
                string methodName = new System.Diagnostics.StackTrace().GetFrames()[1].GetMethod().Name;

                IAsyncResult autoCompleteResult = null;

                System.Threading.ManualResetEvent waitEvent = new System.Threading.ManualResetEvent(false);

                this.BeginInvoke(methodName, list, delegate (IAsyncResult result)
                {
                    autoCompleteResult = result;
                    waitEvent.Set();
                }, null);

                // No timeout here; the thread stays blocked until the completion callback fires.
                waitEvent.WaitOne();


                // EndInvoke raises any fault first; the cast then turns the reply into the list or
                // LaneEvent the caller asked for.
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


                // EndInvoke completes the call and rethrows any fault, even without a value to
                // return.
                this.EndInvoke(methodName, list, autoCompleteResult);
            }

            public List<LaneEvent> FindLaneEvent(string siteid)
            {
                return GenericInvokeReturn<List<LaneEvent>>(siteid);
            }

            public LaneEvent GetLaneEvent(LaneEventCriteria criteria)
            {
                return GenericInvokeReturn<LaneEvent>(criteria);
            }

            public List<LaneEventMobile> FindLaneEventMobile(string siteid)
            {
                // The site ID string is the single argument, sent unchanged.
                return GenericInvokeReturn<List<LaneEventMobile>>(siteid);
            }
        }

        /// <summary>
        /// Hands the base class WCF's own proxy: .NET's ChannelBase cannot end a call to an
        /// operation that has no Begin/End pair, as every operation of this contract is.
        /// </summary>
        protected override ILaneEventService CreateChannel()
        {
            return base.CreateChannel();
        }


    }
}
