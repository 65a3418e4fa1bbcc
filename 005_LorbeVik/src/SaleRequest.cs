/*
 * Carries the fields of a sale request for COM callers, registered under a fixed Guid with no
 * generated class interface. Every property reads and writes the TransactionRequest storage, so
 * the object behaves like a base request with its own COM identity.
 */
using System;
using System.Runtime.InteropServices;
using BrinoRel.DTO;

namespace LorbeVik
{
    [Guid("9fc0f6ff-2b16-4520-b5df-6646cbffe508")]
    [ClassInterface(ClassInterfaceType.None)]
    [Microsoft.VisualBasic.ComClass("9fc0f6ff-2b16-4520-b5df-6646cbffe508", "18e4ff88-0857-4f7f-98e6-f4696fdb0c75", "1983592f-45c6-45d8-818d-e51bad423f68")]
    public class SaleRequest : TransactionRequest
    {
        /// <summary>
        /// Redeclared members hide the base ones by name, but both paths reach the same field, so
        /// callers may use either type.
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
        /// The interface view of the response stays as it was when a value is set through this
        /// property.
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
        public SaleRequest(){}
    }
}
