/*
 * Exposes the event operations to the mobile app: today's events, a single event by lane criteria,
 * a bid number lookup and saving a registration token. Each public method hands its arguments,
 * unchanged and in order, to the Channel proxy produced through the CreateChannel override. The
 * nested channel class sends an operation under the calling method's name with BeginInvoke and
 * waits on an event until the completion callback stores the result. It then reads that result
 * with EndInvoke.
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
    public class EventServiceClient : ClientBase<IEventService>, IEventService
    {
        /// <summary>
        /// Static address that the parameterless constructor connects to.
        /// </summary>
        static EndpointAddress endPoint = new EndpointAddress(LiveBidConstants.LiveBidServerAddress + "/EventServiceServer.svc");

        /// <summary>
        /// Each instance gets its own BasicHttpBinding but shares the static address.
        /// </summary>
        public EventServiceClient() : base(new BasicHttpBinding(), endPoint)
        {
            // Placed before any call, since endpoint behaviors are applied when the channel
            // factory opens on first use.
            Endpoint.EndpointBehaviors.Add(new ALRATO.Security.MessageSecurityTokenInspector());
        }

        public List<Event> FindTodayEvent(string type)
        {
            return Channel.FindTodayEvent(type);
        }

        public List<Event> FindTodayEventMobile(string type)
        {
            return Channel.FindTodayEventMobile(type);
        }

        public string GetBidNoByEventId(long eventId, string userCode)
        {
            return Channel.GetBidNoByEventId(eventId, userCode);
        }

        public Event GetEvent(LaneEventCriteria criteria)
        {
            return Channel.GetEvent(criteria);
        }

        public bool SaveAuctionEventRegistrationToken(string token, string companyCode, string userCode, long auctionEventID)
        {
            return Channel.SaveAuctionEventRegistrationToken(token, companyCode, userCode, auctionEventID);
        }

        /// <summary>
        /// Turns each contract call into a blocking Begin/End round trip against ChannelBase.
        /// </summary>
        private class EventServiceClientChannel : ChannelBase<IEventService>, IEventService
        {
            public EventServiceClientChannel(
            ClientBase<IEventService> client)
            : base(client)
            { }


            protected T GenericInvokeReturn<T>(params object[] list)
            {
                // The operation name comes from the caller's stack frame, so GetBidNoByEventId
                // sends GetBidNoByEventId; renaming a wrapper without renaming the contract
                // operation breaks the call.
                string methodName = new System.Diagnostics.StackTrace().GetFrames()[1].GetMethod().Name;

                IAsyncResult autoCompleteResult = null;

                System.Threading.ManualResetEvent waitEvent = new System.Threading.ManualResetEvent(false);

                this.BeginInvoke(methodName, list, delegate (IAsyncResult result)
                {
                    // Stored before Set so the waiting thread finds it filled in once WaitOne
                    // returns.
                    autoCompleteResult = result;
                    waitEvent.Set();
                }, null);

                waitEvent.WaitOne();


                // Casts the object that EndInvoke returns; for the string and Event operations a
                // null reply passes through as null.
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


                // Completes the call so a fault is raised even when no value is expected.
                this.EndInvoke(methodName, list, autoCompleteResult);
            }

            public List<Event> FindTodayEvent(string type)
            {
                return GenericInvokeReturn<List<Event>>(type);
            }

            public List<Event> FindTodayEventMobile(string type)
            {
                return GenericInvokeReturn<List<Event>>(type);
            }

            public Event GetEvent(LaneEventCriteria criteria)
            {
                return GenericInvokeReturn<Event>(criteria);
            }

            public string GetBidNoByEventId(long eventId, string userCode)
            {
                return GenericInvokeReturn<string>(eventId, userCode);
            }

            public bool SaveAuctionEventRegistrationToken(string token, string companyCode, string userCode, long auctionEventID)
            {
                // Four arguments go into the params array in the contract's order: token, company
                // code, user code, then event ID.
                return GenericInvokeReturn<bool>(token, companyCode, userCode, auctionEventID);
            }
        }

        /// <summary>
        /// Hands the base class WCF's own proxy: .NET's ChannelBase cannot end a call to an
        /// operation that has no Begin/End pair, as every operation of this contract is.
        /// </summary>
        protected override IEventService CreateChannel()
        {
            return base.CreateChannel();
        }


    }
}
