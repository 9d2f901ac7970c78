/*
 * User categories; Seller evaluates to 3, Member to 2 and General to 0.
 */
namespace CYNENOR.LiveBid.Core
{
    public enum UserType
    {
        General = 0,
        User = 0 + 1,
        Seller = 1 + 2,
        Visitor = 4,
        Member = 2
    }
}
