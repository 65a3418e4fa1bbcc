// Stand-in for the 360Payments card gateway SDK, with only the members that BrinoRel calls. No
// gateway is reached: an amount of up to 500.00 is approved, a larger one or one that is no
// number is declined, and approved transactions are kept in memory for the process so that they
// can be voided and their status checked.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Newtonsoft.Json;

namespace _360Payments.DTO
{
    /// <summary>
    /// The card the stand-in charges. EntryMethod "Chip" reads it by chip, which fills the EMV
    /// fields of the answer; any other value swipes it.
    /// </summary>
    public class CoreSettings
    {
        public string EntryMethod { get; set; } = "Swiped";
        public string CardType { get; set; } = "Visa";
        public string CardHolder { get; set; } = "TEST CARD";
        public string CardNumber { get; set; } = "4111111111111111";
    }
}

namespace _360Payments.Messages
{
    public class TransactionRequest
    {
        public CreditCardProcessor.TransactionCommand command;
        public string amount;
        public string refID;
    }

    public class CheckStatusRequest : TransactionRequest
    {
        public string date;
    }

    public class TransactionResponse
    {
        public string RefID;
        public string ResultCode;
        public string AuthCode;
        public string TransType;
        public string AmountString;
        public string TransactionDate;
        public string CardType;
        public string Name;
        public string Last4;
        public string EntryMethod;
        public string EMV_AID;
        public string EMV_TVR;
        public string EMV_TSI;
        public string EMV_ARC;
        public string EMV_ATC;

        internal TransactionResponse Copy()
        {
            return (TransactionResponse)MemberwiseClone();
        }
    }
}

namespace _360Payments
{
    using _360Payments.DTO;
    using _360Payments.Messages;

    public class CreditCardProcessor
    {
        public enum TransactionCommand
        {
            Sale,
            Refund,
            Void
        }

        private class KeptTransaction
        {
            public TransactionCommand Command;
            public DateTime Date;
            public TransactionResponse Response;
            public bool Voided;
        }

        private const decimal ApprovalLimit = 500m;
        private static readonly List<KeptTransaction> kept = new List<KeptTransaction>();
        private static readonly Random random = new Random();
        private CoreSettings settings;

        public TransactionRequest ApiTransactionRequest { get; set; }
        public CheckStatusRequest ApiCheckStatusRequest { get; set; }
        public TransactionResponse ApiTransactionResponse { get; set; }

        public string Setup(string setupParams)
        {
            return string.IsNullOrEmpty(setupParams) ? JsonConvert.SerializeObject(new CoreSettings()) : setupParams;
        }

        public void InitializeSettings(string setupParams)
        {
            InitializeSettings(JsonToObject<CoreSettings>(setupParams));
        }

        public void InitializeSettings(CoreSettings setting)
        {
            settings = setting;
        }

        public T JsonToObject<T>(string json)
        {
            return string.IsNullOrEmpty(json) ? default(T) : JsonConvert.DeserializeObject<T>(json);
        }

        public void InitTransactionRequest()
        {
            ApiTransactionRequest = new TransactionRequest();
        }

        public void InitCheckStatusRequest()
        {
            ApiCheckStatusRequest = new CheckStatusRequest();
        }

        /// <summary>
        /// A void is approved when its refID names a kept sale or refund that is not voided yet.
        /// </summary>
        public TransactionResponse RunTransaction2()
        {
            TransactionRequest request = ApiTransactionRequest;
            DateTime now = DateTime.Now;
            TransactionResponse response = new TransactionResponse
            {
                RefID = request.refID,
                TransType = request.command.ToString(),
                AmountString = request.amount,
                TransactionDate = now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture),
                CardType = settings.CardType,
                Name = settings.CardHolder,
                Last4 = settings.CardNumber.Substring(settings.CardNumber.Length - 4),
                EntryMethod = settings.EntryMethod,
                ResultCode = "Declined"
            };
            lock (kept)
            {
                bool approved;
                if (request.command == TransactionCommand.Void)
                {
                    KeptTransaction original = kept.FirstOrDefault(t => t.Command != TransactionCommand.Void && !t.Voided && t.Response.RefID == request.refID);
                    approved = original != null;
                    if (approved)
                        original.Voided = true;
                }
                else
                {
                    decimal amount;
                    approved = decimal.TryParse(request.amount, NumberStyles.Number, CultureInfo.InvariantCulture, out amount) && amount <= ApprovalLimit;
                }
                if (approved)
                {
                    response.ResultCode = "Approved";
                    response.AuthCode = random.Next(100000, 1000000).ToString(CultureInfo.InvariantCulture);
                    if (settings.EntryMethod == "Chip")
                    {
                        response.EMV_AID = "A0000000031010";
                        response.EMV_TVR = "0000008000";
                        response.EMV_TSI = "E800";
                        response.EMV_ARC = "00";
                        response.EMV_ATC = (kept.Count + 1).ToString("X4");
                    }
                    kept.Add(new KeptTransaction { Command = request.command, Date = now, Response = response });
                }
            }
            return response;
        }

        /// <summary>
        /// Answers the kept transaction of the command whose refID, and date when one is given,
        /// fit; a voided one answers "Voided".
        /// </summary>
        public TransactionResponse CheckStatus()
        {
            CheckStatusRequest request = ApiCheckStatusRequest;
            DateTime date;
            bool anyDate = string.IsNullOrEmpty(request.date);
            bool dateGiven = DateTime.TryParse(request.date, CultureInfo.InvariantCulture, DateTimeStyles.None, out date);
            lock (kept)
            {
                KeptTransaction found = kept.FirstOrDefault(t => t.Command == request.command && t.Response.RefID == request.refID
                                                                 && (anyDate || (dateGiven && t.Date.Date == date.Date)));
                if (found == null)
                    return new TransactionResponse { RefID = request.refID, TransType = request.command.ToString(), ResultCode = "Not Found" };
                TransactionResponse response = found.Response.Copy();
                if (found.Voided)
                    response.ResultCode = "Voided";
                return response;
            }
        }
    }
}
