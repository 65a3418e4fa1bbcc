/*
 * Carries the outcome of a transaction back to a COM caller as a set of plain stored properties,
 * one for each detail of the result. It is the concrete type that TransactionRequest exposes
 * through Response, and, as an ITransaction, through its ITransactionRequest view.
 */
using System;
using System.Runtime.InteropServices;
using BrinoRel.DTO;

namespace LorbeVik
{
    [Guid("48b872b1-5c07-4ccf-810b-e71cb3ba9712")]
    [ClassInterface(ClassInterfaceType.None)]
    [Microsoft.VisualBasic.ComClass("48b872b1-5c07-4ccf-810b-e71cb3ba9712", "0378dae6-b746-412c-b0cf-2cc6a3278e8d", "f690057d-5fc5-469c-b22f-71af5bccdb95")]
    public partial class TransactionResponse : ITransaction
    {
        public TransactionResponse() { }

        public string Receipt
        {
            get { return _Receipt; }
            set { _Receipt = value; }
        }

        public string AccountCardType
        {
            get { return _AccountCardType; }
            set { _AccountCardType = value; }
        }

        public string ApprovalNumberResult
        {
            get { return _ApprovalNumberResult; }
            set { _ApprovalNumberResult = value; }
        }

        /// <summary>
        /// The approved amount is held as text, like AmountTotal on the request, so any numeric
        /// comparison is left to the caller.
        /// </summary>
        public string ApprovedAmount
        {
            get { return _ApprovedAmount; }
            set { _ApprovedAmount = value; }
        }

        public string BillingName
        {
            get { return _BillingName; }
            set { _BillingName = value; }
        }

        public string MaskedAccount
        {
            get { return _MaskedAccount; }
            set { _MaskedAccount = value; }
        }

        public string TransactionType
        {
            get { return _TransactionType; }
            set { _TransactionType = value; }
        }

        /// <summary>
        /// Set independently of the request's UniqueTransReferense; nothing here copies one into
        /// the other.
        /// </summary>
        public string UniqueTransID
        {
            get { return _UniqueTransID; }
            set { _UniqueTransID = value; }
        }

        /// <summary>
        /// The only non-string result; it reads false until a value is assigned.
        /// </summary>
        public bool ResultStatus
        {
            get { return _ResultStatus; }
            set { _ResultStatus = value; }
        }
    }
}
