/*
 * Event data that holds a message string next to its raw content.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class RawMessageEventArgs
    {
        public string Message { get; set; }
        public string RawContent { get; set; }
    }
}
