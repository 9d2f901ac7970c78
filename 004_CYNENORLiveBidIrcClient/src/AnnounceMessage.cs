/*
 * Announcement text for a lot, with the name of its sender. IsErrorMessage is stored in a field
 * and stays false until it is set.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class AnnounceMessage : LiveBidMessage
    {
        private bool isErrorMessage = false;
        public string SenderName { get; set; }
        public long LotNo { get; set; }
        public string Announment { get; set; }
        public bool IsErrorMessage {
            get { return isErrorMessage; }
            set { isErrorMessage = value; }
        }
    }
}
