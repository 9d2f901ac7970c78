/*
 * Declares a pair of calls to subscribe to and unsubscribe from a named topic.
 */
using PRINETOR.Core;

namespace PRINETOR.Xamarin.Services
{
    public interface IRegisterService
    {
        void Subscribe(string topic);
        void Unsubscribe(string topic);
    }
}
