namespace CYNENOR.LiveBid.Bidder.Contract_Shared_.Models
{
    /// <summary>
    /// Item states shown on mobile, numbered from 1, so 0 is not a defined state.
    /// </summary>
    public enum ItemAuctionStatusMobile
    {
        /// <summary>Normal</summary>
        Normal = 1,
        /// <summary>กำลังประมูล</summary>
        Bidding = 2,
        /// <summary>ขายได้</summary>
        Sold = 3,
        /// <summary>ขาดตลาด</summary>
        Unsold = 4,
        /// <summary>รอ order หญ.ชมรม</summary>
        Hold = 5,
        /// <summary>รอผลการตัดสิน ขายได้/ขาดตลาด </summary>
        Pending = 6,
        /// <summary>รายการยกเลิกการขายได้</summary>
        CancelSold = 7,
        /// <summary>รายการยกเลิก, Ready for return</summary>
        ReturnItem = 8,
    }
}
