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
        /// The value is 20 (19 is Null, declared below); the members after it run 21 to 25.
        /// </summary>
        ContinueAuctioning = 20,
        BuyerEditPrice,
        SellerEditPrice,
        SellerText,
        QuoteReceive,
        ActivateReceive,
        /// <summary>
        /// No activity: MsgCode_19 reads "no message". EnterItem, Selling, Stopped and
        /// OtherBidderHasBid are the lane's names for ConductorEnterItem, Start, Stop and
        /// BidderOfferPrice; the members after them have no text of their own and run from 26.
        /// </summary>
        Null = 19,
        EnterItem = ConductorEnterItem,
        Selling = Start,
        Stopped = Stop,
        OtherBidderHasBid = BidderOfferPrice,
        Ready = 26,
        Reject,
        UnderMin,
        TransferBidder,
        BuyerProxyUpdate
    }
}
