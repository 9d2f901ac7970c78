namespace CYNENOR.LiveBid.IrcClient {
    /// <summary>
    ///   A strongly-typed resource class for the IRC client's own texts (Resources.resx).
    /// </summary>
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("CYNENOR.LiveBid.IrcClient.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Unable to join the auction channel.
        /// </summary>
        internal static string UnableToJoinAuctionChannel {
            get {
                return ResourceManager.GetString("UnableToJoinAuctionChannel");
            }
        }
    }
}
