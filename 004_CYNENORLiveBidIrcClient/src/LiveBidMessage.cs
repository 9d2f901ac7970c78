/*
 * Base of all the message classes. Type calls GetType, so each subclass reports its own full class
 * name, followed by its assembly name.
 */
using System;

namespace CYNENOR.LiveBid.IrcClient
{
    public class LiveBidMessage
    {
        public string Type
        {
            get
            {
                return GetType().FullName + ", " + this.GetType().Assembly.GetName().Name;
            }
        }
    }
    
}
