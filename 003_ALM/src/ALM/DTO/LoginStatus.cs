namespace ALM.DTO
{
    /// <summary>
    /// Login Status
    /// </summary>
    public struct LoginStatus
    {
        /// <summary>
        /// Login Successfully
        /// </summary>
        public const int Successfully = 1;

        /// <summary>
        /// Lock Login
        /// </summary>
        public const int UserIsLocked = 2;

        /// <summary>
        /// User InActived
        /// </summary>
        public const int UserIsInactive = 3;

        /// <summary>
        /// User Not Exists
        /// </summary>
        public const int UserIsNotExists = 4;

        /// <summary>
        /// Buyer need to Change Password
        /// </summary>
        public const int ForceChangePassword = 5;

        /// <summary>
        /// Buyer Password Expired
        /// </summary>
        public const int PasswordExpired = 6;

        /// <summary>
        /// Input Wrong Password
        /// </summary>
        public const int WrongPassword = 7;

        /// <summary>
        /// User StartEffDate IsNull
        /// </summary>
        public const int StartEffDateIsNull = 8;

        /// <summary>
        /// Not in EffDate Range
        /// </summary>
        public const int NotinEffDateRange = 9;
    }
}
