namespace Mellanix.Messages
{
    /// <summary>
    /// The lender's answer to an application.
    /// </summary>
    public class TransactionResponse
    {
        public bool qualified { get; set; }
        public string amountQualified { get; set; }
        public string message { get; set; }
    }
}
