namespace ALM.DTO
{
    /// <summary>
    /// EventInformationLog Constant
    /// </summary>
    public struct EventInformationLog
    {
        /// <summary>
        /// Event Login
        /// </summary>
        public const int Login = 1;

        /// <summary>
        /// Event Logout
        /// </summary>
        public const int Logout = 2;

        /// <summary>
        /// Event LoginFail
        /// </summary>
        public const int LoginFail = 3;
    }
}
