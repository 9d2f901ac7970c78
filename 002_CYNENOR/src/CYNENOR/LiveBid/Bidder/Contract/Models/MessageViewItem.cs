using System.Collections.Generic;

namespace CYNENOR.LiveBid.Bidder.Contract.Models
{
    /// <summary>
    /// One row of the lane's message list: an optional header, the text and its colour.
    /// </summary>
    public class MessageViewItem
    {
        public string Header { get; set; }
        public string Detail { get; set; }
        public string MessageColorHex { get; set; }
        public Dictionary<string, object> Properties { get; set; }
    }
}
