Namespace Messages
    ''' <summary>
    ''' The subclasses below add nothing but their type, except that CheckStatusRequest adds a date.
    ''' Extensions maps each kind to its counterpart by that runtime type.
    ''' </summary>
    Public Class TransactionRequest
        Implements DTO.ITransactionRequest

        Public Property AmountTotal As String Implements DTO.ITransactionRequest.AmountTotal
        Public Property Cashier As String Implements DTO.ITransactionRequest.Cashier
        Public Property TransactionReference As String Implements DTO.ITransactionRequest.TransactionReference
        ''' <summary>
        ''' The spelling follows the interface. The void validator requires it, and the tests set it
        ''' to an earlier response's UniqueTransID to void that sale.
        ''' </summary>
        Public Property UniqueTransReferense As String Implements DTO.ITransactionRequest.UniqueTransReferense
        ''' <summary>
        ''' Response starts as Nothing and is filled by the operation. A batch request that was
        ''' never sent keeps Nothing, as the decline tests check.
        ''' </summary>
        Public Property Response As DTO.ITransaction Implements DTO.ITransactionRequest.Response
        Public Property Source As String Implements DTO.ITransactionRequest.Source
    End Class

    Public Class SaleRequest
        Inherits TransactionRequest
    End Class

    Public Class SaleReturnRequest
        Inherits TransactionRequest
    End Class

    Public Class DebitRequest
        Inherits TransactionRequest
    End Class

    Public Class DebitReturnRequest
        Inherits TransactionRequest
    End Class

    Public Class VoidRequest
        Inherits TransactionRequest
    End Class

    Public Class CheckStatusRequest
        Inherits TransactionRequest

        ''' <summary>
        ''' The date is a string; the tests pass today's date as yyyy-MM-dd. Extensions copies it
        ''' explicitly because CopyTransactionRequest does not.
        ''' </summary>
        Public Property TransactionDate As String
    End Class
End Namespace
