/*
 * Carries the fields of a sale return request for COM callers under its own fixed Guid. It holds
 * no separate data; each property forwards to the matching TransactionRequest member, so a value
 * set through either type is the same value.
 */
using System;
using System.Runtime.InteropServices;
using BrinoRel.DTO;

namespace LorbeVik
{
    [Guid("9fcb909d-7775-4b8e-8274-b181a3be3d46")]
    [ClassInterface(ClassInterfaceType.None)]
    [Microsoft.VisualBasic.ComClass("9fcb909d-7775-4b8e-8274-b181a3be3d46", "01740488-b51d-4680-a4a6-095331de9f50", "42563613-e1e7-4e81-a3ec-5e4b89cee619")]
    public class SaleReturnRequest : TransactionRequest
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
        /// Stored as given, with no check that it matches any earlier sale.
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
        /// Goes through the base class's public Response, so only the concrete TransactionResponse
        /// changes and ITransactionRequest.Response keeps its previous value.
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
        public SaleReturnRequest(){}
    }
}
