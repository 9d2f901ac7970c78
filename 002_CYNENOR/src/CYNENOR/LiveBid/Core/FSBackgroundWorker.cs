using System.ComponentModel;
using Xamarin.Forms;

namespace CYNENOR.LiveBid.Core
{
    /// <summary>
    /// Runs DoWork on a worker thread and raises RunWorkerCompleted back on the UI thread, with
    /// any exception from DoWork in its Error.
    /// </summary>
    public class FSBackgroundWorker : BackgroundWorker
    {
        public FSBackgroundWorker()
        {
        }

        /// <summary>
        /// The view that starts the work; its completion runs on the same UI thread.
        /// </summary>
        public FSBackgroundWorker(VisualElement view)
        {
        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            Device.BeginInvokeOnMainThread(() => base.OnRunWorkerCompleted(e));
        }
    }
}
