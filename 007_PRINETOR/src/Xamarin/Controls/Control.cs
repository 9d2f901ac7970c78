using System;
using Xamarin.Forms;

namespace PRINETOR.Xamarin.Controls
{
    /// <summary>
    /// Document viewer.
    /// </summary>
    public interface IDocumentViewer
    {
        void ShowDocumentFile(string filepath, string mimeType);
    }

    /// <summary>
    /// Implement this on each platform for more proper storage path.
    /// </summary>
    public interface IAndroidExternalStorageWriter
    {
        /// <summary>
        /// Returns the path of the written file, for use by callers such as IDocumentViewer.
        /// </summary>
        string CreateFile(string filename, byte[] bytes);
    }

    /// <summary>
    /// Clearing here drops cached cell data, so cells rebuild on next display.
    /// </summary>
    public interface IFastCellCache
    {
        void FlushAllCaches();
    }

    public interface IFastImageProvider
    {
        void SetImageUrl(string imageUrl);
    }

    /// <summary>
    /// Tabs need to provide image source.
    /// </summary>
    public interface ITabProvider
    {
        ImageSource ImageSource { get; set; }
    }

    public interface ISelectable
    {
        bool IsSelected { get; set; }
        System.Windows.Input.ICommand SelectCommand { get; set; }
    }

    public interface IScrollAwareElement
    {
        event EventHandler OnStartScroll;
        event EventHandler OnStopScroll;
        event EventHandler<ControlScrollEventArgs> OnScroll;

        /// <summary>
        /// The delta is the change since the previous call, and currentY is the absolute scroll
        /// offset.
        /// </summary>
        void RaiseOnScroll(float delta, float currentY);

        void RaiseOnStartScroll();

        void RaiseOnStopScroll();
    }
}
