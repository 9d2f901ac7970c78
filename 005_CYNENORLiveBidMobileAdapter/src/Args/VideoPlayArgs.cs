/*
 * Event argument types: one carries the URL to play, the other signals a stop.
 */
using System;

namespace CYNENOR.LiveBid.Mobile.Adapter.Args
{
    public class VlcPlayArgs : EventArgs
    {
        public string URL;
        public VlcPlayArgs(string url)
        {
            URL = url;
        }
    }

    public class VlcStopArgs : EventArgs
    {
    }
}
