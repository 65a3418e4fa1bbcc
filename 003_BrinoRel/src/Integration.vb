''' <summary>
''' The base of the three integrations: the operations each provider carries out, and the events
''' through which the host hears of their results.
''' </summary>
Public MustInherit Class Integration

    ''' <summary>
    ''' Cleared by a decline in ProcessPayments, so that the rest of the batch is not sent.
    ''' </summary>
    Protected proceedrequests As Boolean

    ''' <summary>
    ''' Approved and Decline carry the request object itself rather than a copy of its data, so the
    ''' tests can collect these and check with Assert.Same which requests were approved or declined.
    ''' </summary>
    Public Event Approved(ByVal sender As Object, ByVal e As Messages.TransactionRequest)
    Public Event Decline(ByVal sender As Object, ByVal e As Messages.TransactionRequest)
    Public Event ExportSetupParam(ByVal sender As Object, ByVal e As ISettings)
    ''' <summary>
    ''' The batch events hand over the list given to ProcessPayments; the tests check with
    ''' Assert.Same that handlers receive the caller's own list.
    ''' </summary>
    Public Event ProcessPaymentsSuccess(ByVal sender As Object, ByVal e As List(Of DTO.ITransactionRequest))
    Public Event ProcessPaymentsFailed(ByVal sender As Object, ByVal e As List(Of DTO.ITransactionRequest))

    ''' <summary>
    ''' Each integration keeps the settings in its own typed field.
    ''' </summary>
    Public Sub New(ByVal Settings As ISettings)
    End Sub

    ''' <summary>
    ''' The tests show the result on each request's Response after the call. With VoidDeclined, a
    ''' decline can lead to a prompt, and the approvals so far can be voided.
    ''' </summary>
    Public MustOverride Function ProcessPayments(ByRef processrequests As List(Of DTO.ITransactionRequest), Optional VoidDeclined As Boolean = False) As Boolean
    Public MustOverride Function Setup(Settings As ISettings) As String
    ''' <summary>
    ''' Each operation takes its request ByRef, and the tests read request.Response after the call.
    ''' A decline returns False rather than throwing.
    ''' </summary>
    Public MustOverride Function Sale(ByRef request As Messages.SaleRequest) As Boolean
    Public MustOverride Function SaleReturn(ByRef request As Messages.SaleReturnRequest) As Boolean
    Public MustOverride Function Debit(ByRef request As Messages.DebitRequest) As Boolean
    Public MustOverride Function DebitReturn(ByRef request As Messages.DebitReturnRequest) As Boolean
    Public MustOverride Function Void(ByRef request As Messages.VoidRequest) As Boolean
    Public MustOverride Function AccountCardTypes() As DTO.IAccountCardType

    ''' <summary>
    ''' CheckStatus is the only operation that is not MustOverride. An integration without a status
    ''' check, such as ChargeItPro in the tests, keeps this version and throws, naming its runtime
    ''' type.
    ''' </summary>
    Public Overridable Function CheckStatus(ByRef request As Messages.CheckStatusRequest) As Boolean
        Throw New NotSupportedException(Me.GetType().Name & " has no status check.")
    End Function

    ''' <summary>
    ''' Calls the validator twice, once for Valid and once for BrokenRules. With the validators
    ''' shown, isValid itself calls BrokenRules, so the rules are worked out twice and the two
    ''' results agree.
    ''' </summary>
    Protected Function ValidateTransaction(ByVal request As DTO.ITransactionRequest, ByVal validator As Validation.IValidator(Of DTO.ITransactionRequest)) As Validation.ValidationData
        Return New Validation.ValidationData With {
            .Valid = validator.isValid(request),
            .BrokenRules = validator.BrokenRules(request)
        }
    End Function

    ''' <summary>
    ''' These helpers exist because a VB event can only be raised inside the class that declares it,
    ''' so derived integrations raise the base events through them.
    ''' </summary>
    Protected Sub RaiseApproved(ByVal sender As Object, ByVal request As Messages.TransactionRequest)
        RaiseEvent Approved(sender, request)
    End Sub

    Protected Sub RaiseDecline(ByVal sender As Object, ByVal request As Messages.TransactionRequest)
        RaiseEvent Decline(sender, request)
    End Sub

    Protected Sub RaiseExport(ByVal sender As Object, ByVal settings As ISettings)
        RaiseEvent ExportSetupParam(sender, settings)
    End Sub

    Protected Sub RaiseProcessPaymentsSuccess(ByVal sender As Object, ByVal processrequests As List(Of DTO.ITransactionRequest))
        RaiseEvent ProcessPaymentsSuccess(sender, processrequests)
    End Sub

    Protected Sub RaiseProcessPaymentsFailed(ByVal sender As Object, ByVal processrequests As List(Of DTO.ITransactionRequest))
        RaiseEvent ProcessPaymentsFailed(sender, processrequests)
    End Sub
End Class
