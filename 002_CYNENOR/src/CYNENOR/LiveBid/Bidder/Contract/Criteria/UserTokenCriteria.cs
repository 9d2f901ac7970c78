using System.Runtime.Serialization;

namespace CYNENOR.LiveBid.Bidder.Contract.Criteria
{
    /// <summary>
    /// A user's live-bid token, checked by IAuthenticationService.CheckUserToken.
    /// </summary>
    [DataContract]
    public class UserTokenCriteria
    {
        [DataMember]
        public string UserCode { get; set; }
        [DataMember]
        public string UserToken { get; set; }
        [DataMember]
        public string CompanyCode { get; set; }
    }
}
