Namespace DTO
    ''' <summary>
    ''' A provider's answer to a request, as the integrations fill it.
    ''' </summary>
    Public Interface ITransaction
        Property AccountCardType As String
        Property ApprovalNumberResult As String
        Property BillingName As String
        Property MaskedAccount As String
        Property TransactionType As String
        Property UniqueTransID As String
        Property ResultStatus As Boolean
        Property Receipt As String
        Property ApprovedAmount As String
    End Interface
End Namespace
