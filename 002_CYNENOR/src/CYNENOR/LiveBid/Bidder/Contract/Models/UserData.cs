using System.Runtime.Serialization;

namespace CYNENOR.LiveBid.Bidder.Contract.Models
{
    /// <summary>
    /// Reply of IAuthenticationService.GetUserData; the app reads none of its fields.
    /// </summary>
    [DataContract]
    public class UserData
    {
    }
}
