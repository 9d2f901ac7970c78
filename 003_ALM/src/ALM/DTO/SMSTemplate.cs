namespace ALM.DTO
{
    /// <summary>
    /// Class of SMS Template
    /// </summary>
    public struct SMSTemplate
    {
        /// <summary>
        /// SMS template for confirm account
        /// </summary>
        public const string SMSConfirmAccount = "ALM001";

        /// <summary>
        /// SMS template for forget password
        /// </summary>
        public const string SMSForgetPassword = "ALM002";

        /// <summary>
        /// SMS template for confirm update my information
        /// </summary>
        public const string SMSConfirmUpdateMyInfo = "ALM003";
    }
}
