/*
 * Fetches the server's configuration cache for the mobile app through a WCF client bound to basic
 * HTTP. FindConfiguration forwards to the Channel proxy, which the CreateChannel override takes
 * from ClientBase. The nested channel class offers a by-name route that blocks on BeginInvoke
 * until the reply arrives.
 */
using CYNENOR.LiveBid.Bidder.Contract;
using CYNENOR.LiveBid.Core.Models;
using System.ServiceModel;
using System;
using CYNENOR.LiveBid.Mobile.Constants;

namespace CYNENOR.LiveBid.Mobile.ServiceClient
{
    public class ConfigurationServiceClient : ClientBase<IConfigurationService>, IConfigurationService
    {
        /// <summary>
        /// Static address built from the server base plus the service file; the parameterless
        /// constructor connects to it.
        /// </summary>
        static EndpointAddress endPoint = new EndpointAddress(LiveBidConstants.LiveBidServerAddress + "/ConfigurationServiceServer.svc");

        public ConfigurationServiceClient() : base(new BasicHttpBinding(), endPoint)
        {
            // Added in the constructor, ahead of the first call that opens the channel, so the
            // behavior applies to every call.
            Endpoint.EndpointBehaviors.Add(new ALRATO.Security.MessageSecurityTokenInspector());
        }

        public LiveBidConfigurationCache FindConfiguration()
        {
            return Channel.FindConfiguration();
        }

        private class ConfigurationServiceClientChannel : ChannelBase<IConfigurationService>, IConfigurationService
        {
            public ConfigurationServiceClientChannel(
            ClientBase<IConfigurationService> client)
            : base(client)
            { }


            protected T GenericInvokeReturn<T>(params object[] list)
            {
                // Stack frame 1 is the calling method, so a call from FindConfiguration invokes
                // the operation of that same name.
                string methodName = new System.Diagnostics.StackTrace().GetFrames()[1].GetMethod().Name;

                IAsyncResult autoCompleteResult = null;

                // The callback sets this event once the reply is in, and WaitOne below releases
                // the thread only then.
                System.Threading.ManualResetEvent waitEvent = new System.Threading.ManualResetEvent(false);

                this.BeginInvoke(methodName, list, delegate (IAsyncResult result)
                {
                    autoCompleteResult = result;
                    waitEvent.Set();
                }, null);

                waitEvent.WaitOne();


                // EndInvoke returns the reply as object and rethrows any fault, after which the
                // cast gives the typed cache.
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


                // Called even with no result to take, so a failed call still throws to the caller.
                this.EndInvoke(methodName, list, autoCompleteResult);
            }


            public LiveBidConfigurationCache FindConfiguration()
            {
                // The operation takes no arguments, so an empty params array is sent.
                return GenericInvokeReturn<LiveBidConfigurationCache>();
            }




        }

        /// <summary>
        /// Hands the base class WCF's own proxy: .NET's ChannelBase cannot end a call to an
        /// operation that has no Begin/End pair, as every operation of this contract is.
        /// </summary>
        protected override IConfigurationService CreateChannel()
        {
            return base.CreateChannel();
        }


    }
}
