/*
 * Plain data holder for a user's identity, buyer, seller and company codes, user type and token;
 * ClientAuthenticationHelper accepts it only when UserCode is non-empty.
 */
using CYNENOR.LiveBid.Core;

namespace ALRATO.Security
{
    public class SecurityProfile
    {
        public string UserCode { get; set; }
        public string UserName { get; set; }
        public string BuyerCode { get; set; }
        public string SellerCode { get; set; }
        public CYNENOR.LiveBid.Core.UserType UserType { get; set; }
        public string CompanyCode { get; set; }
        public string UserToken { get; set; }

        public bool IsSeller { get; set; }
        public bool IsBuyer { get; set; }

    }
}
