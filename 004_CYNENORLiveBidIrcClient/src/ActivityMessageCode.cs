namespace CYNENOR.LiveBid.IrcClient
{
    /// <summary>
    /// Values match MsgCode_N keys. Inserting a member shifts every later value.
    /// </summary>
    public enum ActivityMessageCode
    {
        UnknownMessage,
        BidderOfferPrice,
        ConductorCancelPrice,
        ConductorEnterItem,
        ConductorReversePrice,
        CountOne,
        CountThree,
        CountTwo,
        HaveBeenRecivePrice,
        LaneOfferPrice,
        Pending,
        ReciveBidderPrice,
        ReciveLanePrice,
        Sold,
        Start,
        StartLiveBid,
        Stop,
        Unsold,
        ConductorEditPrice,
        /// <summary>
        /// The value is 20, so 19 has no member; the members after it run 21 to 25.
        /// </summary>
        ContinueAuctioning = 20,
        BuyerEditPrice,
        SellerEditPrice,
        SellerText,
        QuoteReceive,
        ActivateReceive
    }
}
