' Declares a transaction request contract; the total amount is held as text and Response holds an
' ITransaction.
Namespace DTO
    Public Interface ITransactionRequest

        Property AmountTotal As String
        Property Cashier As String
        Property TransactionReference As String
        Property UniqueTransReferense As String
        Property Response As ITransaction
        Property Source As String
    End Interface
End Namespace
