/*
 * Auction item id with its main and sub status. SellerCode and SiteName are left out when Json.NET
 * writes or reads this message.
 */
using Newtonsoft.Json;

namespace CYNENOR.LiveBid.IrcClient
{
    public class AuctionInfoMessage : LiveBidMessage
    {
        public long AuctionItemID { get; set; }
        public string MainStatus { get; set; }
        public string SubStatus { get; set; }
        [JsonIgnore]
        public string SellerCode { get; set; }
        [JsonIgnore]
        public string SiteName { get; set; }
    }
}
