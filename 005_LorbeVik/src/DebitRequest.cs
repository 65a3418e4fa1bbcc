/*
 * Carries the fields of a debit request for COM callers. The fixed Guid keeps its COM class
 * identity stable, and ClassInterfaceType.None means no class interface is generated, so clients
 * reach the object through the interfaces it implements.
 */
using System;
using System.Runtime.InteropServices;
using BrinoRel.DTO;

namespace LorbeVik
{
    [Guid("af3a2ff0-9ff2-4da1-a4ee-683f8e5f322c")]
    [ClassInterface(ClassInterfaceType.None)]
    [Microsoft.VisualBasic.ComClass("af3a2ff0-9ff2-4da1-a4ee-683f8e5f322c", "10cad584-1834-4a40-a57f-29a34156ee58", "02a52d50-b593-4cf5-9135-0937e832038f")]
    public class DebitRequest : TransactionRequest
    {
        /// <summary>
        /// Each property below hides the base property of the same name and only forwards to it, so
        /// values set here and through TransactionRequest share one store.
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
        /// Forwards to the base class's public Response, which does not change what
        /// ITransactionRequest.Response returns.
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
        public DebitRequest(){}
    }
}
