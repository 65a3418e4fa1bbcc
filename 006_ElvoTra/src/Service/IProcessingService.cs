using ElvoTra.DTO;
using ElvoTra.Messages;

namespace ElvoTra.Service
{
    /// <summary>
    /// Contract over the payment flow. CoreSettings carries the merchant, register, currency and
    /// locale that PaymentControl's constructor takes.
    /// </summary>
    public interface IProcessingService
    {
        /// <summary>
        /// Settings used to configure processing API layer.
        /// </summary>
        /// <param name="setting">API request and UI configuration.</param>
        void InitializeSettings(CoreSettings setting);

        /// <summary>
        /// Function used to start a transaction, based on the API request.
        /// </summary>
        /// <param name="transactionRequest">Transaction request object.</param>
        /// <returns>Returns Response object.</returns>
        TransactionResponse RunTransaction(TransactionRequest transactionRequest);

        /// <summary>
        /// Returns a TransactionResponse without taking a request, unlike RunTransaction.
        /// </summary>
        TransactionResponse GetTransactionresponse();

        /// <summary>
        /// Helper to convert Class object to json.
        /// </summary>
        /// <typeparam name="T">Type of object to convert.</typeparam>
        /// <param name="objToString">Object to convert in json.</param>
        /// <param name="formatted">Flag used to set the formatting as ugly or easy to read</param>
        /// <returns></returns>
        string ToJsonString<T>(T objToString, bool formatted = false);
    }
}
