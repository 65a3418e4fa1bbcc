/*
 * Holds the inputs for a status check on an earlier transaction and, once it has been filled in,
 * its TransactionResponse. It adds TransactionDate, which is kept in this class's own storage.
 * Every other property here is a pass-through to the inherited TransactionRequest value, so a
 * CheckStatusRequest reference and a base reference see the same data.
 */
using System;
using System.Runtime.InteropServices;
using BrinoRel.DTO;

namespace LorbeVik
{
    [Guid("0c69d5e2-b726-4cff-ae73-a589fb264541")]
    [ClassInterface(ClassInterfaceType.None)]
    [Microsoft.VisualBasic.ComClass("0c69d5e2-b726-4cff-ae73-a589fb264541", "80f16457-83a8-4c2c-8082-b70e36764772", "38957542-dcba-498a-85bb-9892c799963f")]
    public partial class CheckStatusRequest : TransactionRequest
    {
        /// <summary>
        /// No parsing or format check happens here; the date string is stored exactly as given, and
        /// only this derived type exposes it.
        /// </summary>
        public string TransactionDate
        {
            get { return _TransactionDate; }
            set { _TransactionDate = value; }
        }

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
        public CheckStatusRequest(){}
    }
}
