/*
 * WCF endpoint behavior that is also its own client message inspector: applying it to an endpoint
 * registers the instance, and from then on each outgoing request gets the current token header
 * written before sending. Replies and the service side are left untouched.
 */
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Description;
using System.ServiceModel.Dispatcher;

namespace ALRATO.Security
{
    /// <summary>
    /// Put on a LiveBid service client's endpoint: every request carries the signed-in user's
    /// token (ClientAuthenticationHelper.Token) as the header that MessageSecurityTokenHelper sets.
    /// </summary>
    public class MessageSecurityTokenInspector : IClientMessageInspector, IEndpointBehavior
    {
        /// <summary>
        /// Reads the token at send time, so a token changed after sign-in reaches later calls;
        /// returning null passes no correlation state to AfterReceiveReply.
        /// </summary>
        public object BeforeSendRequest(ref Message request, IClientChannel channel)
        {
            MessageSecurityTokenHelper.SetToken(ClientAuthenticationHelper.Token, ref request);
            return null;
        }

        public void AfterReceiveReply(ref Message reply, object correlationState)
        {
        }

        public void ApplyClientBehavior(ServiceEndpoint endpoint, ClientRuntime clientRuntime)
        {
            // Registers this same instance as the inspector of the client runtime.
            clientRuntime.ClientMessageInspectors.Add(this);
        }

        public void AddBindingParameters(ServiceEndpoint endpoint, BindingParameterCollection bindingParameters)
        {
        }

        public void ApplyDispatchBehavior(ServiceEndpoint endpoint, EndpointDispatcher endpointDispatcher)
        {
        }

        public void Validate(ServiceEndpoint endpoint)
        {
        }
    }
}
