using System;
using System.Windows.Forms;
using ElvoTra.DTO;
using ElvoTra.Messages;
using ElvoTra.Service;
using Newtonsoft.Json;

namespace ElvoTra
{
    /// <summary>
    /// Runs each transaction on the pay page, shown in a form of its own, and keeps the page's
    /// answer.
    /// </summary>
    public class CreditCardProcessor : IProcessingService
    {
        private CoreSettings settings;
        private TransactionResponse transactionResponse;

        /// <summary>
        /// Returns the params as CoreSettings JSON when they name a merchant and a register, else
        /// "", which tells the caller that the processor is not set up.
        /// </summary>
        public string Setup(string setupParams)
        {
            CoreSettings setupSettings = JsonToObject<CoreSettings>(setupParams);
            if (setupSettings == null || string.IsNullOrEmpty(setupSettings.MerchantId) || string.IsNullOrEmpty(setupSettings.RegisterId))
                return "";
            return ToJsonString(setupSettings);
        }

        public void InitializeSettings(string setupParams)
        {
            InitializeSettings(JsonToObject<CoreSettings>(setupParams));
        }

        public void InitializeSettings(CoreSettings setting)
        {
            settings = setting;
        }

        public TransactionResponse RunTransaction(TransactionRequest transactionRequest)
        {
            using (Form paymentForm = new Form())
            {
                PaymentControl paymentControl = new PaymentControl(settings.MerchantId, settings.RegisterId, settings.currency, paymentForm, settings.locale);
                // The page's answer clears transactionRequested; the form closes once the
                // messages that brought it are handled.
                EventHandler closeWhenAnswered = (sender, e) =>
                {
                    if (!paymentControl.transactionRequested)
                        paymentForm.Close();
                };
                paymentControl.StartTransaction(transactionRequest);
                Application.Idle += closeWhenAnswered;
                if (paymentControl.transactionRequested)
                    paymentForm.ShowDialog();
                Application.Idle -= closeWhenAnswered;
                transactionResponse = paymentControl.ApiTransactionResponse;
            }
            return transactionResponse;
        }

        public TransactionResponse GetTransactionresponse()
        {
            return transactionResponse;
        }

        public string ToJsonString<T>(T objToString, bool formatted = false)
        {
            return JsonConvert.SerializeObject(objToString, formatted ? Formatting.Indented : Formatting.None);
        }

        public T JsonToObject<T>(string json)
        {
            if (string.IsNullOrEmpty(json))
                return default(T);
            return JsonConvert.DeserializeObject<T>(json);
        }
    }
}
