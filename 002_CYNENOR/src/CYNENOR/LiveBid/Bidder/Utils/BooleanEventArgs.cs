using System;

namespace CYNENOR.LiveBid.Bidder_Shared_.Utils
{
    /// <summary>
    /// Carries a yes/no answer back from the handler to the code that raised the event.
    /// </summary>
    public class BooleanEventArgs : EventArgs
    {
        public bool Result { get; set; }
    }
}
