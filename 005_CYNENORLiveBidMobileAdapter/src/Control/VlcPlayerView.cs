/*
 * View that asks subscribed handlers to start or stop playing a URL and records the URL last
 * started.
 */
using CYNENOR.LiveBid.Mobile.Adapter.Args;
using System;
using Xamarin.Forms;

namespace CYNENOR.LiveBid.Mobile.Adapter.Control
{
    public class VlcPlayerView : View
    {
        public EventHandler OnPlay;
        public EventHandler OnStop;
        public bool LoadFailed = false;
        public string PlayingUrl;

        /// <summary>
        /// Returns false and leaves PlayingUrl unchanged when no OnPlay handler is attached.
        /// </summary>
        public bool Play(string url)
        {
            if (OnPlay != null)
            {
                PlayingUrl = url;
                this.OnPlay(this, new VlcPlayArgs(url));
                return true;
            }

            return false;
        }

        /// <summary>
        /// PlayingUrl is cleared even when no OnStop handler is attached.
        /// </summary>
        public void Stop()
        {
            PlayingUrl = null;
            if (OnStop != null)
                this.OnStop(this, new VlcStopArgs());
        }
    }
}
