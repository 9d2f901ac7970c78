using System;

namespace ALM.DTO
{
    /// <summary>
    /// struct for SMS Placeholder
    /// </summary>
    public struct SMSField
    {
        #region Constant Properties

        /// <summary>
        /// String [USERCODE].
        /// </summary>
        public const string UserCode = "[USERCODE]";

        /// <summary>
        /// String [REFNO].
        /// </summary>
        public const string OTPReferenceCode = "[REFNO]";

        /// <summary>
        /// String [OTP].
        /// </summary>
        public const string OTP = "[OTP]";

        /// <summary>
        /// String [PASSWORD].
        /// </summary>
        public const string Password = "[PASSWORD]";

        /// <summary>
        /// String [EXPIRYDATE].
        /// </summary>
        public const string ExpiryDate = "[EXPIRYDATE]";
        #endregion
    }
}
