namespace ALM.DTO
{
    /// <summary>
    /// ParameterGroupCode Constant
    /// </summary>
    public struct ParameterGroupCode
    {
        /// <summary>
        /// parameter group code for Email
        /// </summary>
        public const string EmailWP = "EmailWP";

        /// <summary>
        /// ALMGroupCode
        /// </summary>
        public const string ALMGroupCode = "ALM";

        /// <summary>
        /// ImageGroupCode
        /// </summary>
        public const string ImageGroupCode = "8";

        /// <summary>
        /// DefaultVisitorAccountSetup
        /// </summary>
        public const string DefaultVisitorAccountSetup = "12";

        /// <summary>
        /// DefaultBuyerAccountSetup
        /// </summary>
        public const string DefaultBuyerAccountSetup = "11";

        /// <summary>
        /// WebPortal
        /// </summary>
        public const string WebPortal = "WP";

        /// <summary>
        /// WPFiles
        /// </summary>
        public const string WPFiles = "WPFiles";

        /// <summary>
        /// ProfileTypeCodeBuyer
        /// </summary>
        public const string Buyer = "17";
    }
}
