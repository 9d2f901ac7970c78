/*
 * Declares three ways to send an event: by id alone, with one named parameter, or with a
 * dictionary of string parameters.
 */
using System.Collections.Generic;

namespace PRINETOR.Xamarin.Services
{
    public interface IEventTracker
    {
        void SendEvent(string eventId);

        void SendEvent(string eventId, string paramName, string value);

        void SendEvent(string eventId, IDictionary<string, string> parameters);
    }
}
