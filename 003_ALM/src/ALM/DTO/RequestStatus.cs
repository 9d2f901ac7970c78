namespace ALM.DTO
{
    /// <summary>
    /// RequestStatus Constant
    /// </summary>
    public struct RequestStatus
    {
        /// <summary>
        /// Waiting
        /// </summary>
        public const string Waiting = "I";
    }
}
