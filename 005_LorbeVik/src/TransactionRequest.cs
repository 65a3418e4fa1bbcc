/*
 * Base request for the sale, return, debit, void and status-check types, storing amounts, cashier,
 * references, source and a Misc string as plain text. The response is kept in two places: the
 * ITransaction seen through ITransactionRequest, and the concrete TransactionResponse that derived
 * classes and COM callers see.
 */
using System.Runtime.InteropServices;
using BrinoRel.DTO;

namespace LorbeVik
{
    [ClassInterface(ClassInterfaceType.None)]
    [Microsoft.VisualBasic.ComClass]
    public partial class TransactionRequest : ITransactionRequest
    {
        public TransactionRequest() { }

        public string Misc
        {
            get { return _Misc; }
            set { _Misc = value; }
        }

        public string AmountTotal
        {
            get { return _AmountTotal; }
            set { _AmountTotal = value; }
        }

        public string Cashier
        {
            get { return _Cashier; }
            set { _Cashier = value; }
        }

        public string TransactionReference
        {
            get { return _TransactionReference; }
            set { _TransactionReference = value; }
        }

        public string UniqueTransReferense
        {
            get { return _UniqueTransReferense; }
            set { _UniqueTransReferense = value; }
        }

        ITransaction ITransactionRequest.Response
        {
            get
            {
                return _ResponseNet;
            }
            set
            {
                _ResponseNet = value;
                // The as cast yields null when the assigned ITransaction is not a
                // TransactionResponse, so the class view then reads null while the interface view
                // still holds the object.
                _Response = value as TransactionResponse;
            }
        }

        public TransactionResponse Response
        {
            get
            {
                return _Response;
            }
            set
            {
                // Only the concrete field changes here; the ITransactionRequest.Response getter
                // keeps returning whatever was last assigned through the interface.
                _Response = value;
            }
        }

        public string Source
        {
            get { return _Source; }
            set { _Source = value; }
        }
    }
}
