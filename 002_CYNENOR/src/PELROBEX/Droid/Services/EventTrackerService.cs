/*
 * Implements the event tracker by printing events to the debug output. The two shorter overloads
 * wrap their arguments in a dictionary and pass it to the third.
 */
using System.Collections.Generic;
using System.Linq;
using PRINETOR.Xamarin.Services;

namespace PELROBEX.Droid.Services
{
    /// <summary>Writes each analytics event to the device log, with its parameters.</summary>
    public class EventTrackerService : IEventTracker
    {
        public void SendEvent(string eventId) => SendEvent(eventId, new Dictionary<string, string>());

        public void SendEvent(string eventId, string paramName, string value) =>
            SendEvent(eventId, new Dictionary<string, string> { { paramName, value } });

        /// <summary>
        /// Each parameter is appended as " key=value". For example, event "Buy" with {id: 7} prints
        /// "Event Buy id=7". Debug.WriteLine runs only in builds with DEBUG defined.
        /// </summary>
        public void SendEvent(string eventId, IDictionary<string, string> parameters) =>
            System.Diagnostics.Debug.WriteLine("Event " + eventId + string.Concat(parameters.Select(p => " " + p.Key + "=" + p.Value)));
    }
}
