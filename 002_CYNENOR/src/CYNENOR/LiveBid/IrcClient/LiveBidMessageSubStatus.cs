namespace CYNENOR.LiveBid.IrcClient
{
    /// <summary>
    /// Sub-states within a message, from entering an item through the three counts to the final
    /// result.
    /// </summary>
    public enum LiveBidMessageSubStatus
    {
        /// <summary>
        /// Null stands for a message without a sub-status.
        /// </summary>
        Null = 0,
        EnterItem = 1,
        ExitItem = 2,
        StartAuctioning = 3,
        StopAuctioning = 4,
        /// <summary>
        /// CountOne to CountThree are consecutive, 5 to 7, so their order follows their values.
        /// </summary>
        CountOne = 5,
        CountTwo = 6,
        CountThree = 7,
        PriceEditing = 8,
        Revert = 9,
        Floor = 10,
        Sold = 11,
        Unsold = 12,
        Pending = 13,
        /// <summary>
        /// The lane's name for StartAuctioning.
        /// </summary>
        Selling = StartAuctioning
    }
}
