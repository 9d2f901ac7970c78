namespace ALM.DTO
{
    /// <summary>
    /// PaymentStatus Constant
    /// </summary>
    public struct PaymentStatus
    {
        /// <summary>
        /// All
        /// </summary>
        public const string All = "A";

        /// <summary>
        /// Complate
        /// </summary>
        public const string Complate = "C";

        /// <summary>
        /// Paid
        /// </summary>
        public const string Paid = "P";
    }
}
