/*
 * Carries a token string as a WCF message header named "token" in namespace "ns". SetToken adds it
 * to an outgoing message, and GetToken reads it back from the incoming headers of the current
 * operation on the receiving side.
 */
using System;
using System.ServiceModel.Channels;

using System.ServiceModel;
using CYNENOR.LiveBid.Core;

namespace ALRATO.Security
{
    public class MessageSecurityTokenHelper
    {

        #region SetMessageHeaders
        public static void SetToken(string token, ref Message request)
        {
            // The name and namespace must match those used in GetToken, or the header is not found
            // there.
            MessageHeader tokenHeader = new MessageHeader<string>(token).GetUntypedHeader("token", "ns");
            request.Headers.Add(tokenHeader);

        }
        #endregion

        #region GetMessageHeader Data
        public static string GetToken()
        {

            string strToken = string.Empty;

            try
            {
                strToken =
                   OperationContext.Current.IncomingMessageHeaders.
                   GetHeader<string>("token", "ns");
            }
            catch (Exception ex)
            {
                // A missing header or a null OperationContext.Current lands here; the warning is
                // logged and the empty string is returned instead of throwing.
                LogUtil.LogWarning(ex.ToString(), "Exception on MessageSecurityTokenHelper.getToken()");

            }

            return strToken;
        }
        #endregion
    }
}
