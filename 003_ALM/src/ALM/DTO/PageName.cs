/*
 * Holds string constants naming the app's pages, and each value spells exactly the same text as
 * its constant's name.
 */
namespace ALM.DTO
{
    public struct PageName
    {
        #region Constant
        /// <summary>
        /// Being const, these values are copied into any code that uses them at compile time, so
        /// changing a value means recompiling those callers.
        /// </summary>
        public const string CalendarPage = "CalendarPage";
        public const string MyAccountPage = "MyAccountPage";
        public const string CatalogPage = "CatalogPage";
        public const string NotificationPage = "NotificationPage";
        public const string NotificationDetailPage = "NotificationDetailPage";
        public const string ProductDetailPage = "ProductDetailPage";
        public const string SearchPage = "SearchPage";
        public const string SearchResultPage = "SearchResultPage";
        public const string LiveBidLaneList = "LiveBidLaneList";
        public const string MyAuctionHistory = "MyAuctionHistory";
        /// <summary>
        /// Starts with the text of MyAuctionHistory, so a prefix or contains match on that string
        /// would match both names.
        /// </summary>
        public const string MyAuctionHistoryByYear = "MyAuctionHistoryByYear";
        public const string MyInfo = "MyInfo";
        public const string MyFavorite = "MyFavorite";
        public const string MyProxy = "MyProxy";
        public const string LoginPage = "LoginPage";
        #endregion
    }
}
