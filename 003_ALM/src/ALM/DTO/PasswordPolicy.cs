namespace ALM.DTO
{
    /// <summary>
    /// PasswordPolicy Constant
    /// </summary>
    public struct PasswordPolicy
    {
        /// <summary>
        /// ProfileTypeCodeBuyer
        /// </summary>
        public const string Buyer = "004";

        /// <summary>
        /// ProfileTypeCodeGuest
        /// </summary>
        public const string Visitor = "005";
    }
}
