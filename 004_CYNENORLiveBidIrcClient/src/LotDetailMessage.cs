/*
 * Full state of one lot: its prices, winner and conductor codes, statuses, bid rate and a live-bid
 * flag. MessageCode holds an ActivityMessageCode, where Null (19) means no activity.
 * MessageParameter is an untyped object array that stays null until it is set.
 */
namespace CYNENOR.LiveBid.IrcClient
{
    public class LotDetailMessage : LiveBidMessage
    {
        public long LotNo { get; set; }
        public decimal MinimumPrice { get; set; }
        public decimal CurrentPrice { get; set; }
        public decimal BuyerPrice { get; set; }
        public decimal ApprovePrice { get; set; }
        public string WinnerCode { get; set; }
        public string ConductorCode { get; set; }
        public string MainStatus { get; set; }
        public string SubStatus { get; set; }
        public double BidRate { get; set; }
        public ActivityMessageCode MessageCode { get; set; }
        public object[] MessageParameter { get; set; }
        public bool IsLiveBidItem{ get; set; }

    }
    
}
