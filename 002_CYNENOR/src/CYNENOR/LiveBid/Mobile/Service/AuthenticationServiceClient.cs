/*
 * Wraps the remote authentication service in a WCF ClientBase proxy, and each public operation
 * forwards straight to Channel, the proxy built by CreateChannel. The default address joins
 * LiveBidConstants.LiveBidServerAddress with the service's .svc path, over a basic HTTP binding. A
 * nested ChannelBase class maps each operation onto BeginInvoke and EndInvoke by the calling
 * method's name, and blocks the calling thread until the reply arrives. CheckUserToken turns
 * failures into a null result, while the other operations let exceptions from the channel reach
 * the caller.
 */
#pragma warning disable 1591

namespace CYNENOR.LiveBid.Mobile.Service
{
    using CYNENOR.LiveBid.Mobile.Constants;
    using CYNENOR.LiveBid.Bidder.Contract;
    using CYNENOR.LiveBid.Bidder.Contract.Criteria;
    using CYNENOR.LiveBid.Bidder.Contract.Models;
    using ALRATO.Security;
    using System;
    using System.Net.Http;
    using System.Net.Http.Headers;
    using System.ServiceModel;
    using System.CodeDom.Compiler;
    using System.Diagnostics;

    /// <summary>
    /// This class represents a strongly typed client for the <see cref="AuthenticationServiceClient"/> API.<br/>
    /// <br/>
    /// <i>Service Description:<br/>AuthenticationService.  </i>
    /// </summary>
    public class AuthenticationServiceClient : ClientBase<IAuthenticationService>, IAuthenticationService
    {
        #region Constructors and Destructors
        /// <summary>
        /// Only this parameterless constructor adds the message security token inspector to the
        /// endpoint behaviors; the overloads below build the endpoint without it.
        /// </summary>
        public AuthenticationServiceClient() : 
                base(new BasicHttpBinding(), endPoint)
        {
            Endpoint.EndpointBehaviors.Add(new ALRATO.Security.MessageSecurityTokenInspector());
        }

        /// <summary>
        /// Uses the same binding type and default address as the parameterless constructor, but
        /// adds no token inspector.
        /// </summary>
        public AuthenticationServiceClient(string endpointConfigurationName) : 
                base(new BasicHttpBinding(), endPoint)
        {
        }
        
        /// <summary>
        /// Parses remoteAddress into an EndpointAddress, so a malformed URI throws from the
        /// EndpointAddress constructor before the base class runs.
        /// </summary>
        public AuthenticationServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(new BasicHttpBinding(), new EndpointAddress(remoteAddress))
        {
        }
        
        public AuthenticationServiceClient(string endpointConfigurationName, EndpointAddress remoteAddress) : 
                base(new BasicHttpBinding(), remoteAddress)
        {
        }
        
        /// <summary>
        /// This is the only overload that lets the caller choose the binding.
        /// </summary>
        public AuthenticationServiceClient(System.ServiceModel.Channels.Binding binding, EndpointAddress remoteAddress) : 
                base(binding, remoteAddress)
        {
        }
        #endregion

        /// <summary>
        /// As a static readonly field, it is initialized before any constructor runs, so the
        /// constructors can pass it to the base class.
        /// </summary>
        private static readonly EndpointAddress endPoint = new EndpointAddress($"{LiveBidConstants.LiveBidServerAddress}/AuthenticationServiceServer.svc");

        /// <summary>
        /// Hands the base class WCF's own proxy: .NET's ChannelBase cannot end a call to an
        /// operation that has no Begin/End pair, as every operation of this contract is.
        /// </summary>
        protected override IAuthenticationService CreateChannel()
        {
            return base.CreateChannel();
        }

        #region IAuthenticationService Members

        public string CheckUserToken(UserTokenCriteria criteria)
        {
            // Any exception, whether a fault or a transport error, yields null, so a null result
            // cannot tell a failed call from a service that returned null.
            try
            {
                return Channel.CheckUserToken(criteria);
            }
            catch (Exception)
            {
                return null;
            }
        }

        public void DeleteUserToken(UserTokenCriteria criteria)
        {
            // There is no catch here, so faults and communication errors propagate to the caller.
            Channel.DeleteUserToken(criteria);
        }

        public string generateToken()
        {
            return Channel.generateToken();
        }

        public SecurityProfile GetSecurityProfile()
        {
            return Channel.GetSecurityProfile();
        }

        public UserData GetUserData(UserTokenCriteria criteria)
        {
            return Channel.GetUserData(criteria);
        }

        public string Login(string usercode, string password)
        {
            return Channel.Login(usercode, password);
        }

        public bool UserAlreadyInIRC(string usercode)
        {
            return Channel.UserAlreadyInIRC(usercode);
        }

        #endregion

        /// <summary>
        /// Runs each contract operation through ChannelBase's asynchronous Begin/End invoke and
        /// waits synchronously for it to complete.
        /// </summary>
        private class AuthenticationServiceClientChannel : ChannelBase<IAuthenticationService>, IAuthenticationService
        {
            public AuthenticationServiceClientChannel(ClientBase<IAuthenticationService> client) : 
                    base(client)
            {
            }

            protected T GenericInvokeReturn<T>(params object[] list)
            {
                // Frame 1 is the immediate caller, so this must be called directly from the member
                // named after the operation; for example, a call from Login invokes the operation
                // Login.
                string methodName = new StackTrace().GetFrames()[1].GetMethod().Name;
                IAsyncResult asyncResult = null;
                System.Threading.ManualResetEvent manualResetEvent = new System.Threading.ManualResetEvent(false);
                BeginInvoke(
                methodName,
                        list,
                        (t) =>
                        {
                            // The result is stored before Set, so the read of asyncResult after
                            // WaitOne sees it.
                            asyncResult = t;
                            manualResetEvent.Set();
                        }, null);
                // Blocks, with no timeout of its own, until the callback signals completion.
                manualResetEvent.WaitOne();
                // EndInvoke rethrows any fault from the call, and the cast assumes the reply
                // matches T, for example bool for UserAlreadyInIRC.
                return (T)EndInvoke(methodName, list, asyncResult);
            }

            protected void GenericInvoke(params object[] list)
            {
                string methodName = new StackTrace().GetFrames()[1].GetMethod().Name;
                IAsyncResult asyncResult = null;
                System.Threading.ManualResetEvent manualResetEvent = new System.Threading.ManualResetEvent(false);
                BeginInvoke(
                methodName,
                        list,
                        (t) =>
                        {
                            asyncResult = t;
                            manualResetEvent.Set();
                        }, null);
                manualResetEvent.WaitOne();
                // Follows the same steps as GenericInvokeReturn but discards the reply, for void
                // operations such as DeleteUserToken.
                EndInvoke(methodName, list, asyncResult);
            }

            #region IAuthenticationService Members

            public string CheckUserToken(UserTokenCriteria criteria)
            {
                return GenericInvokeReturn<string>(criteria);
            }

            public UserData GetUserData(UserTokenCriteria criteria)
            {
                return GenericInvokeReturn<CYNENOR.LiveBid.Bidder.Contract.Models.UserData>(criteria);
            }

            public SecurityProfile GetSecurityProfile()
            {
                // An empty params array is sent for operations that take no parameters.
                return GenericInvokeReturn<ALRATO.Security.SecurityProfile>();
            }

            public void DeleteUserToken(UserTokenCriteria criteria)
            {
                GenericInvoke(criteria);
            }

            public string Login(string usercode, string password)
            {
                // The arguments go positionally into BeginInvoke, so they must follow the order
                // the contract declares.
                return GenericInvokeReturn<string>(usercode, password);
            }

            public string generateToken()
            {
                return GenericInvokeReturn<string>();
            }

            public bool UserAlreadyInIRC(string usercode)
            {
                return GenericInvokeReturn<bool>(usercode);
            }
            #endregion
        }
    }

}
#pragma warning restore 1591
