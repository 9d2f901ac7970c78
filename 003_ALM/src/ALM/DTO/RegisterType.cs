namespace ALM.DTO
{
    /// <summary>
    /// RegisterType
    /// </summary>
    public struct RegisterType
    {
        /// <summary>
        /// Website
        /// </summary>
        public const string AuctionSite = "S";

        /// <summary>
        /// Live Bid
        /// </summary>
        public const string LiveBid = "L";

        /// <summary>
        /// Proxy Bid
        /// </summary>
        public const string ProxyBid = "P";
    }
}
