/*
 * Declares one call with no parameters that sets up live bidding.
 */
namespace PRINETOR.Xamarin.Services
{
    public interface ILiveBidInitialService
    {
        void InitLiveBid();
    }
}
