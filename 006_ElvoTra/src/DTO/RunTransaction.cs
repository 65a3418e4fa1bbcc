namespace ElvoTra.DTO
{
    /// <summary>
    /// AmountInCents is unsigned, so an amount cannot be negative. A refund is marked by
    /// TransactionType rather than by sign.
    /// </summary>
    public class RunTransaction
    {
        /// <summary>
        ///     Type of the Operation you want to execute.
        /// </summary>
        /// <value>
        ///     The type of the transaction.
        /// </value>
        public enum OperationType
        {
            /// <summary>
            /// Member names are sent to page script as text, so renaming one changes what the
            /// payment page receives.
            /// </summary>
            SALE,
            REFUND,
            VOID
        }

        public RunTransaction()
        {
        }

        /// <summary>
        ///     Type of the Operation you want to execute.
        ///     Available values: sale, refund, void,
        /// </summary>
        /// <value>
        ///     The type of the transaction.
        /// </value>
        public OperationType TransactionType { get; set; }

        /// <summary>
        ///     Amount in cents.
        ///     Integer, in cents. Required for sale &amp; refund.
        /// </summary>
        /// <value>
        ///     The amount in cents.
        /// </value>
        public uint AmountInCents { get; set; }

        /// <summary>
        ///     Reference to the previous sale if type=&gt;void.
        ///     String. Required for void
        /// </summary>
        /// <value>
        ///     The sale code reference.
        /// </value>
        public string referenceCode { get; set; }
    }
}
