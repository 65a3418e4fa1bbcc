namespace ElvoTra.Messages
{
    /// <summary>
    /// The pay page's answer, parsed from the JSON text it passes to webView_Result. status is
    /// APPROVED or DECLINED; operationType is SALE, REFUND or VOID.
    /// </summary>
    public class TransactionResponse
    {
        public string status { get; set; }
        public string transactionId { get; set; }
        public string approvalCode { get; set; }
        public string cardType { get; set; }
        public string cardHolder { get; set; }
        public string lastFourDigits { get; set; }
        public string operationType { get; set; }
        public uint amountInCents { get; set; }
        public string receipt { get; set; }
    }
}
