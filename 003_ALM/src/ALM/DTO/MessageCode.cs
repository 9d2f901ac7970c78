namespace ALM.DTO
{       /// <summary>
        /// Class of Message Code
        /// </summary>
    public struct MessageCode
    {
        /// <summary>
        /// Label Client Login UserIsLocked
        /// </summary>
        public const string UserIsLocked = "ALL020";

        /// <summary>
        /// Label Client Login UserIsInactive
        /// </summary>
        public const string UserIsInactive = "ALL019";

        /// <summary>
        /// Label Client Login UserIsNotExists
        /// </summary>
        public const string UserIsNotExists = "WP004";

        /// <summary>
        /// Label Client Login ForceChangePassword
        /// </summary>
        public const string ForceChangePassword = "SU002";

        /// <summary>
        /// Label Client Login PasswordExpired
        /// </summary>
        public const string PasswordExpired = "SU002";

        /// <summary>
        /// Label Client Login WrongPassword
        /// </summary>
        public const string WrongPassword = "ALL021";

        /// <summary>
        /// Label Client Login StartEffDateIsNull
        /// </summary>
        public const string StartEffDateIsNull = "SU022";

        /// <summary>
        /// Label Client Login NotinEffDateRange
        /// </summary>
        public const string NotinEffDateRange = "SU023";

        /// <summary>
        /// MessageCode No OTP Message
        /// </summary>
        public const string NoOTP = "ALM007";

        /// <summary>
        /// MessageCode No Data Info Message
        /// </summary>
        public const string NoDataInfo = "ALL073";

        /// <summary>
        /// MessageCode Select More Item before
        /// </summary>
        public const string PleaseSelect = "ALL017";

        /// <summary>
        /// MessageCode No Permission Message
        /// </summary>
        public const string NoPermission = "WP012";
        /// <summary>
        /// MessageCode Successfully
        /// </summary>
        public const string Successfully = "ALL008";

        /// <summary>
        /// MessageCode Confrim Successfully
        /// </summary>
        public const string ConfrimSuccessfully = "ALL066";
        /// <summary>
        /// MessageCode File size more than maximum.
        /// </summary>
        public const string FileSize = "ALL045";
        /// <summary>
        /// MessageCode lot number is sold.
        /// </summary>
        public const string SoldStatus = "WP043";
        /// <summary>
        /// MessageCode Favourite item is more than favourite item limit.
        /// </summary>
        public const string WPFavouriteItemOverLimit = "WP042";
        /// <summary>
        /// MessageCode proxybid is out of range.
        /// </summary>
        public const string ProxyBidOutOfRange = "WP010";

        /// <summary>
        /// MessageCode Password Maximum Message
        /// </summary>
        public const string PasswordMax = "ALM001";
        /// <summary>
        /// MessageCode Password Minimum Message
        /// </summary>
        public const string PasswordMin = "ALM002";
        /// <summary>
        /// MessageCode Message for Information Not Found
        /// </summary>
        public const string DataNotFound = "ALL026";
        /// <summary>
        /// MessageCode Message for Old Password not correct
        /// </summary>
        public const string OldPasswordNotCorrect = "ALM010";

        /// <summary>
        /// MessageCode Message Change Password Successfully
        /// </summary>
        public const string ChangePasswordSuccessfully = "ALM011";

        /// <summary>
        /// MessageCode Message Delete Successfully
        /// </summary>
        public const string DeleteSuccessfully = "ALL007";

        /// <summary>
        /// MessageCode Message Can Not Send SMSService (Different Telephone Prefix) 
        /// </summary>
        public const string CanNotSendSMS = "ALM014";

        /// <summary>
        /// MessageCode Message OTPExpired
        /// </summary>
        public const string OTPExpired = "ALM015";

        /// <summary>
        /// MessageCode Message Proxy Bid Time Expiry
        /// </summary>
        public const string ProxyBidTimeExpiry = "ALM016";
        /// <summary>
        /// MessageCode Message PolicyMember
        /// </summary>
        public const string PolicyMember = "ALM017";
        /// <summary>
        /// MessageCode Message SharePolicyDetail
        /// </summary>
        public const string SharePolicyDetail = "ALM018";
        /// <summary>
        /// MessageCode Message of Email Is Use To Registration.
        /// </summary>
        public const string EmailUseRegistration = "ALM009";
        /// <summary>
        /// MessageCode Message of Mobile Phone Is Use To Registration.
        /// </summary>
        public const string MobileUseRegistration = "ALM008";
    }
}
