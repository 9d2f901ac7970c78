/*
 * Exception for live-bid IRC client errors, with the standard empty, message, and
 * message-plus-inner-exception constructors passed straight to Exception.
 */
using System;

namespace CYNENOR.LiveBid.IrcClient {
    public class LiveBidIrcException : Exception {
        public LiveBidIrcException() {
        }

        public LiveBidIrcException(string message)
		    : base(message) {
        }

        public LiveBidIrcException(string message, Exception innerException)
		    : base(message, innerException) {
        }
    }
}
