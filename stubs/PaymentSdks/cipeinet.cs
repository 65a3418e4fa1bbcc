// Stand-in for the ChargeItPro card terminal SDK (cipeinet's EasyIntegrator), with only the
// members that BrinoRel calls. No terminal is reached: an amount of up to 500.00 is approved, a
// larger one or one that is no number is declined (or, when partial approvals are allowed, 500.00
// of it is approved), and approved transactions are kept in memory for the process so that they
// can be voided.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Newtonsoft.Json;

namespace cipeinet
{
    public class TransFields
    {
        public string AmountTotal;
        public string Cashier;
        public string TransactionReference;
        public string UniqueTransRef;
    }

    /// <summary>
    /// The terminal's setup, and the card it reads. CardType is a two-letter code (VS, MC, AX …).
    /// </summary>
    public class ConfigFields
    {
        public bool AllowPartialApprovals;
        public string CardType = "VS";
        public string CardHolder = "TEST CARD";
        public string CardNumber = "4111111111111111";
    }

    public class ResultsFields
    {
        public string UniqueTransID;
        public string AccountCardType;
        public string ApprovalNumberResult;
        public string BillingName;
        public string MaskedAccount;
        public string TransactionType;
        public bool ResultStatus;
        public string Receipt;
    }

    public class EasyIntegrator
    {
        private class KeptTransaction
        {
            public string UniqueTransID;
            public string TransactionReference;
            public string TransactionType;
            public bool Voided;
        }

        private const decimal ApprovalLimit = 500m;
        private static readonly List<KeptTransaction> kept = new List<KeptTransaction>();
        private static readonly Random random = new Random();

        public TransFields transFields = new TransFields();
        public ConfigFields configFields = new ConfigFields();
        public ResultsFields resultsFields = new ResultsFields();

        public string Setup(string setupParams)
        {
            return string.IsNullOrEmpty(setupParams) ? JsonConvert.SerializeObject(new ConfigFields()) : setupParams;
        }

        public void LoadSetup(string setupParams)
        {
            configFields = JsonConvert.DeserializeObject<ConfigFields>(setupParams);
        }

        public void Clear()
        {
            transFields = new TransFields();
            resultsFields = new ResultsFields();
        }

        public bool CreditSale()
        {
            return Charge("CreditSale");
        }

        public bool CreditReturn()
        {
            return Charge("CreditReturn");
        }

        public bool DebitSale()
        {
            return Charge("DebitSale");
        }

        public bool DebitReturn()
        {
            return Charge("DebitReturn");
        }

        /// <summary>
        /// Voids the kept transaction whose id is UniqueTransRef, or that was sold under
        /// TransactionReference.
        /// </summary>
        public bool GenericVoid()
        {
            lock (kept)
            {
                KeptTransaction original = kept.FirstOrDefault(t => t.TransactionType != "Void" && !t.Voided
                    && (t.UniqueTransID == transFields.UniqueTransRef
                        || (!string.IsNullOrEmpty(transFields.TransactionReference) && t.TransactionReference == transFields.TransactionReference)));
                if (original != null)
                    original.Voided = true;
                return Answer("Void", original != null);
            }
        }

        private bool Charge(string transactionType)
        {
            decimal amount;
            bool isNumber = decimal.TryParse(transFields.AmountTotal, NumberStyles.Number, CultureInfo.InvariantCulture, out amount);
            bool approved = isNumber && amount <= ApprovalLimit;
            if (isNumber && !approved && configFields.AllowPartialApprovals)
            {
                approved = true;
                transFields.AmountTotal = ApprovalLimit.ToString("0.00", CultureInfo.InvariantCulture);
            }
            lock (kept)
                return Answer(transactionType, approved);
        }

        private bool Answer(string transactionType, bool approved)
        {
            string cardNumber = configFields.CardNumber;
            resultsFields = new ResultsFields
            {
                TransactionType = transactionType,
                ResultStatus = approved,
                AccountCardType = configFields.CardType,
                BillingName = configFields.CardHolder,
                MaskedAccount = new string('*', cardNumber.Length - 4) + cardNumber.Substring(cardNumber.Length - 4)
            };
            if (approved)
            {
                resultsFields.UniqueTransID = Guid.NewGuid().ToString("N");
                resultsFields.ApprovalNumberResult = random.Next(100000, 1000000).ToString(CultureInfo.InvariantCulture);
                kept.Add(new KeptTransaction { UniqueTransID = resultsFields.UniqueTransID, TransactionReference = transFields.TransactionReference, TransactionType = transactionType });
            }
            resultsFields.Receipt = string.Join(Environment.NewLine,
                transactionType + (approved ? " APPROVED" : " DECLINED"),
                "Amount: " + transFields.AmountTotal,
                "Card: " + configFields.CardType + " " + resultsFields.MaskedAccount,
                "Approval: " + resultsFields.ApprovalNumberResult,
                "Reference: " + transFields.TransactionReference);
            return approved;
        }
    }
}
