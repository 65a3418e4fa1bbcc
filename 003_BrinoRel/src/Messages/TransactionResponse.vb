Namespace Messages
    ''' <summary>
    ''' ResultStatus is the Boolean the tests read for approval. Amounts stay strings, so
    ''' ApprovedAmount comes back exactly as sent, for example "12.50" rather than 12.5.
    ''' </summary>
    Public Class TransactionResponse
        Implements DTO.ITransaction

        Public Property AccountCardType As String Implements DTO.ITransaction.AccountCardType
        Public Property ApprovalNumberResult As String Implements DTO.ITransaction.ApprovalNumberResult
        Public Property BillingName As String Implements DTO.ITransaction.BillingName
        Public Property MaskedAccount As String Implements DTO.ITransaction.MaskedAccount
        Public Property TransactionType As String Implements DTO.ITransaction.TransactionType
        Public Property UniqueTransID As String Implements DTO.ITransaction.UniqueTransID
        Public Property ResultStatus As Boolean Implements DTO.ITransaction.ResultStatus
        Public Property Receipt As String Implements DTO.ITransaction.Receipt
        ''' <summary>
        ''' Extensions.ToCOMResponse copies all nine properties by name, so a property added here
        ''' must be added there too.
        ''' </summary>
        Public Property ApprovedAmount As String Implements DTO.ITransaction.ApprovedAmount
    End Class
End Namespace
