/*
 * Carries the fields of a debit return request for COM callers, with a fixed Guid for its COM
 * class identity. It adds no state of its own: all of its properties are forwarding wrappers over
 * TransactionRequest.
 */
using System;
using System.Runtime.InteropServices;
using BrinoRel.DTO;

namespace LorbeVik
{
    [Guid("1a83f58a-ca3d-481b-8440-4af8b4241185")]
    [ClassInterface(ClassInterfaceType.None)]
    [Microsoft.VisualBasic.ComClass("1a83f58a-ca3d-481b-8440-4af8b4241185", "ca283647-7c3c-4462-90b4-c00ac07ec217", "bf2219fe-03d4-43bc-ad68-c9d2fa5c59f9")]
    public class DebitReturnRequest : TransactionRequest
    {
        /// <summary>
        /// Amount is kept as an unparsed string; a value written here is the same one the base
        /// AmountTotal returns.
        /// </summary>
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
        /// Assigning here sets only the concrete response kept by the base; the ITransactionRequest
        /// view keeps its previous value.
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
        public DebitReturnRequest(){}
    }
}
