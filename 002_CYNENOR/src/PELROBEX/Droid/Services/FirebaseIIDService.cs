using System.Collections.Generic;
using PRINETOR.Xamarin.Services;

namespace PELROBEX.Droid.Services
{
    /// <summary>
    /// Keeps the push-notification topics this device is subscribed to. This device has no Play
    /// services, so no message arrives on them.
    /// </summary>
    public class FirebaseIIDService : IRegisterService
    {
        public static HashSet<string> Topics { get; } = new HashSet<string>();

        public void Subscribe(string topic) => Topics.Add(topic);

        public void Unsubscribe(string topic) => Topics.Remove(topic);
    }
}
