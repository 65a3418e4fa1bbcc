/*
 * Carries the fields of a void request for COM callers, with a fixed Guid for a stable COM class
 * identity. All of its properties are forwarding wrappers, so the actual values live in
 * TransactionRequest and are shared with any base-typed reference.
 */
using System;
using System.Runtime.InteropServices;
using BrinoRel.DTO;

namespace LorbeVik
{
    [Guid("de974b04-61b6-4913-a096-e30b534df13c")]
    [ClassInterface(ClassInterfaceType.None)]
    [Microsoft.VisualBasic.ComClass("de974b04-61b6-4913-a096-e30b534df13c", "7ff98370-a1a4-4c42-90fa-eac62c7d91fc", "1e013037-46d4-4e8c-9bcc-6db2f91bee9b")]
    public class VoidRequest : TransactionRequest
    {
        public string AmountTotal
        {
            get { return base.AmountTotal; }
            set { base.AmountTotal = value; }
        }

        public string Cashier
        {
            get { return base.Cashier; }
            set { base.Cashier = value; }
        }

        /// <summary>
        /// Stored as given, without any check that it names an existing transaction.
        /// </summary>
        public string TransactionReference
        {
            get { return base.TransactionReference; }
            set { base.TransactionReference = value; }
        }

        public string UniqueTransReferense
        {
            get { return base.UniqueTransReferense; }
            set { base.UniqueTransReferense = value; }
        }

        /// <summary>
        /// Hides the base Response by name but forwards to it; the ITransactionRequest view of the
        /// response is left untouched.
        /// </summary>
        public TransactionResponse Response
        {
            get { return base.Response; }
            set { base.Response = value; }
        }

        public string Source
        {
            get { return base.Source; }
            set { base.Source = value; }
        }
        public VoidRequest(){}
    }
}
