namespace ALM.DTO
{
    /// <summary>
    /// ProfileCode Constant
    /// </summary>
    public struct ProfileCode
    {
        #region ALM
        /// <summary>
        /// ProfileTypeCodeGuest
        /// </summary>
        public const string ALMGuest = "3";

        /// <summary>
        /// ProfileTypeCodeBuyer
        /// </summary>
        public const string ALMBuyer = "91";

        /// <summary>
        /// ProfileTypeCodeVisitor
        /// </summary>
        public const string ALMVisitor = "90";
        /// <summary>
        /// ProfileTypeCodeBuyer
        /// </summary>
        public const string WPBuyer = "91";

        /// <summary>
        /// ProfileTypeCodeVisitor
        /// </summary>
        public const string WPVisitor = "90";

        /// <summary>
        /// ProfileTypeCodeSeller
        /// </summary>
        public const string WPSeller = "93";
        /// <summary>
        /// ProfileTypeCodeBuyer and ProfileTypeCodeVisitor
        /// </summary>
        public const string ALMBuyerAndVisitor = "90, 91";

        /// <summary>
        /// ProfileTypeCodeBuyer and ProfileTypeCodeVisitor and ProfileTypeCodeSeller
        /// </summary>
        public const string ALMBuyerAndVisitorAndSeller = "90, 91, 93";
        /// <summary>
        /// Profile for ALM
        /// </summary>
        public const string ALMUser = "ALM";
        #endregion ALM

    }
}
