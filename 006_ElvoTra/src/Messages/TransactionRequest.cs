using ElvoTra.DTO;

namespace ElvoTra.Messages
{
    /// <summary>
    /// The operation, amount and reference code that PaymentControl hands to the pay page.
    /// </summary>
    public class TransactionRequest : RunTransaction
    {
    }
}
