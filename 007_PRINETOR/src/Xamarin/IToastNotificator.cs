using System;
using System.Threading;
using System.Threading.Tasks;

namespace PRINETOR.Xamarin
{

    /// <summary>
    /// Toast notificator.
    /// </summary>
    public interface IToastNotificator
    {
        /// <summary>
        /// Shows the notification for short period of time.
        /// </summary>
        /// <returns>Whether was tapped.</returns>
        /// <param name="type">Type.</param>
        /// <param name="title">Title.</param>
        /// <param name="description">Description.</param>
        /// <param name="duration">Duration.</param>
        /// <param name="context">Context.</param>
        /// <param name="clickable">Whether the toast is clickable or not.</param>
        Task<bool> Notify(ToastNotificationType type, string title, string description, TimeSpan duration, object context = null, bool clickable = true);

        /// <summary>
        /// Notifies the user until the notification is dismissed.
        /// </summary>
        /// <returns>The task that completes when notification is dismissed.Returns whether the toast is clickable or not</returns>
        /// <param name="type">Type.</param>
        /// <param name="title">Title.</param>
        /// <param name="description">Description.</param>
        /// <param name="context">Context.</param>
        /// <param name="clickable">Whether the toast is clickable or not.</param>
        /// <param name="cancellationToken">Cancellation token.</param>
        /// <param name="modal">Specifies whether the toast should be modal or not.</param>
        Task NotifySticky(ToastNotificationType type, string title, string description, object context = null, bool clickable = true, CancellationToken cancellationToken = default(CancellationToken), bool modal = false);

        /// <summary>
        /// Hides all notifications.
        /// </summary>
        void HideAll();
    }

    /// <summary>
    /// Toast notification type.
    /// </summary>
    public enum ToastNotificationType
    {
        /// <summary>
        /// The platform implementation decides how each type is styled.
        /// </summary>
        Info,
        Success,
        Warning,
        Error,
        Custom
    }
}
