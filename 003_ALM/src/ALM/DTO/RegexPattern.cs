namespace ALM.DTO
{
    /// <summary>
    /// Regex String pattern to be used for regex validation
    /// </summary>
    public struct RegexPattern
    {
        /// <summary>
        /// regex for matchingEmail pattern
        /// </summary>
        public const string MatchEmailPattern = @"^[a-z0-9!#$%&'*+/=?^_`{|}~-]+(?:\.[a-z0-9!#$%&'*+/=?^_`{|}~-]+)*@(?:[a-z0-9](?:[a-z0-9-]*[a-z0-9])?\.)+[a-z0-9](?:[a-z0-9-]*[a-z0-9])?$";

        /// <summary>
        /// regex for matching mobile number
        /// </summary>
        public const string MatchMobilePattern = @"^[0-9]{10}$";

        /// <summary>
        /// regex for matching user account name 
        /// </summary>
        public const string UserPattern = @"^[A-Za-z0-9]+$";

        /// <summary>
        /// regex for matching for thai mobile length prefix
        /// </summary>
        public const string MatchThaiMobilePattern = @"^((\+[0-9]{[max]})|(0[0-9]{[nonplusmax]}))$";

        /// <summary>
        /// regex for matching for foreign mobile length prefix
        /// </summary>
        public const string MatchForeignMobilePattern = @"^\+[0-9]{0,[max]}$";

        /// <summary>
        /// replace '0' with blank
        /// </summary>
        public const string First0 = @"^[0]";

        /// <summary>
        /// replace +66 and zero with blank [+66 or zero in first position]
        /// </summary>
        public const string MobileThai = @"^\+6{2}";

        /// <summary>
        /// replace [URL with domain]
        /// </summary>
        public const string UrlPattern = @"[-a-zA-Z0-9@:%._\+~#=]{2,256}\.[a-z]{2,6}\b([-a-zA-Z0-9@:%_\+.~#?&\/=]*)";

    }
}
