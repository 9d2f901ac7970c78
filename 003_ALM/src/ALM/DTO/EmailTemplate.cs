namespace ALM.DTO
{
    /// <summary>
    /// Class of Email Template
    /// </summary>
    public struct EmailTemplate
    {
        /// <summary>
        /// Email template for confirm account
        /// </summary>
        public const string EmailConfirmAccount = "ALM001";

        /// <summary>
        /// Email template for forget password
        /// </summary>
        public const string EmailForgetPassword = "ALM002";

        /// <summary>
        /// Email template for confirm update my information
        /// </summary>
        public const string EmailConfirmUpdateMyInfo = "ALM003";

        /// <summary>
        /// Email template for notify access auction
        /// </summary>
        public const string EmailNotifyAccessAuction = "ALM004";

        /// <summary>
        /// Email template for Send Attachments Register
        /// </summary>
        public const string EmailAttachmentsRegister = "ALM005";

        /// <summary>
        /// Email template get error to register
        /// </summary>
        public const string EmailErrorRegister = "ALM006";

        /// <summary>
        /// SMS template get error to register (When Sending SMS API Error)
        /// </summary>
        public const string SMSError = "ALM007";

        /// <summary>
        /// Email template notify admin when member register
        /// </summary>
        public const string EmailRegisterMemberToAdmin = "ALM008";

        /// <summary>
        /// Email template for notify admin error job schedulling
        /// </summary>
        public const string EmailSendErrorByJobToAdmin = "ALM009";
    }
}
