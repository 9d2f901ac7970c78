/*
 * WCF service contract for sign-in and user tokens: logging in, generating, checking and deleting
 * tokens, reading user data and the security profile, and checking whether a user is already
 * present on IRC. None of its operations declare a fault contract.
 */
using CYNENOR.LiveBid.Bidder.Contract.Criteria;
using CYNENOR.LiveBid.Bidder.Contract.Models;
using System.ServiceModel;
using ALRATO.Security;

namespace CYNENOR.LiveBid.Bidder.Contract
{
    [ServiceContract]
    public interface IAuthenticationService
    {
        [OperationContract]
        string CheckUserToken(UserTokenCriteria criteria);
        [OperationContract]
        UserData GetUserData(UserTokenCriteria criteria);
        [OperationContract]
        SecurityProfile GetSecurityProfile();
        [OperationContract]
        void DeleteUserToken(UserTokenCriteria criteria);
        [OperationContract]
        string Login(string usercode, string password);
        [OperationContract]
        string generateToken();
        [OperationContract]
        bool UserAlreadyInIRC(string usercode);
    }
}
