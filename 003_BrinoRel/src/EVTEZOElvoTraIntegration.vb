' Runs payment requests through one ElvoTra CreditCardProcessor. ProcessPayments sends each
' request, by its runtime type, to Sale, SaleReturn, Debit, DebitReturn or Void. Each of those
' checks the settings and the request, builds a processor TransactionRequest, runs it and stores
' the converted response on the caller's request, raising approved or decline events through the
' base class. Two pieces of state are shared: _settings, whose Setupparams string Setup rewrites
' and each operation loads, and the inherited proceedrequests flag, which Clearit resets and a
' decline clears to stop later requests. When the stored parameters are empty, ValidateSettings
' calls Setup before the operation goes on.
Imports BrinoRel.Extensions

''' <summary>
''' Runs card operations through a single ElvoTra processor. Every operation re-applies the
''' stored setup parameters before it runs.
''' </summary>
Public Class EVTEZOElvoTraIntegration
    Inherits Integration

    ''' <summary>
    ''' Created with the object, before the constructor body runs, so the constructor can already
    ''' parse settings with it.
    ''' </summary>
    Dim EvdatiaIntegrator As New ElvoTra.CreditCardProcessor
    Private _settings As EVTEZOElvoTraIntegrationSettings

    Private Event SetupParamsChanged(ByVal s As String)

    ''' <summary>
    ''' Returns the final proceedrequests value, so True means no request stopped the batch. A
    ''' request of an unlisted type throws mid-loop, leaving earlier requests run and raising
    ''' neither the success nor the failed event.
    ''' </summary>
    Public Overrides Function ProcessPayments(ByRef processrequests As List(Of DTO.ITransactionRequest), Optional VoidDeclined As Boolean = False) As Boolean
        Clearit()

        For Each pr In processrequests
            ' After a stop, later requests are skipped but still reach the response check below,
            ' which acts only if they already carry a Response.
            If proceedrequests Then
                If TypeOf (pr) Is Messages.SaleRequest Then
                    Sale(pr)
                ElseIf TypeOf (pr) Is Messages.SaleReturnRequest Then
                    SaleReturn(pr)
                ElseIf TypeOf (pr) Is Messages.DebitRequest Then
                    Debit(pr)
                ElseIf TypeOf (pr) Is Messages.DebitReturnRequest Then
                    DebitReturn(pr)
                ElseIf TypeOf (pr) Is Messages.VoidRequest Then
                    [Void](pr)
                Else
                    Throw New Exception("Invalid transaction type.")
                End If
            End If

            If pr.Response IsNot Nothing Then
                If Not pr.Response.ResultStatus Then
                    ' With VoidDeclined the batch stops only if the user agrees in AbortRequests;
                    ' otherwise proceedrequests stays True and the next request runs.
                    If VoidDeclined Then
                        If AbortRequests(processrequests) Then
                            'void requests sofar and abort
                            proceedrequests = False
                        End If
                        'continue processing as is - transactions not voided and sale will continue with current setup parameters

                    Else
                        ' Without VoidDeclined the first decline stops every remaining request.
                        proceedrequests = False

                    End If

                End If
            End If

        Next
        ' Example with three requests where the second is declined: without VoidDeclined the third
        ' is skipped, the failed event gets the whole list and False is returned; with
        ' VoidDeclined and a yes from the user, the third is skipped, the approved first one is
        ' voided and False is returned.
        If proceedrequests = False Then
            If VoidDeclined Then
                VoidTransactions(processrequests)
            Else
                RaiseProcessPaymentsFailed(Me, processrequests)
            End If
        Else
            RaiseProcessPaymentsSuccess(Me, processrequests)
        End If

        Return proceedrequests
    End Function

    ''' <summary>
    ''' Voids each approved request that has a non-empty UniqueTransID by converting it with
    ''' ToVoidRequest and passing it to Void, which raises its own approved or decline event. Void
    ''' results are not checked here, and a void that fails validation throws before the failed
    ''' event is raised.
    ''' </summary>
    Private Sub VoidTransactions(ByVal processrequests As List(Of DTO.ITransactionRequest))
        Dim vt As Messages.VoidRequest = Nothing

        For Each pr In processrequests
            If pr.Response IsNot Nothing AndAlso pr.Response.ResultStatus AndAlso pr.Response.UniqueTransID <> String.Empty Then
                vt = pr.ToVoidRequest
                [Void](vt)
            End If
        Next

        RaiseProcessPaymentsFailed(Me, processrequests)
    End Sub

    ''' <summary>
    ''' Shows the prompt once for each approved request, in list order, until the user answers yes,
    ''' which returns True. If no request is approved or every answer is no, the function ends
    ''' without a Return and so yields False.
    ''' </summary>
    Private Function AbortRequests(ByVal processrequests As List(Of DTO.ITransactionRequest)) As Boolean

        For Each pr In processrequests
            If pr.Response IsNot Nothing AndAlso pr.Response.ResultStatus Then
                If MsgBox("Would you like to abort payment processing and void previous transactions?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question, "Abort Payment Processing") = vbYes Then


                    Return True
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' A Nothing argument becomes new settings with empty parameters, so the processor's Setup
    ''' starts from an empty string. The processor's result replaces the stored parameters, is
    ''' exported and returned; ValidateSettings treats an empty result as failure.
    ''' </summary>
    Public Overrides Function Setup(Settings As ISettings) As String
        If Settings Is Nothing Then
            'this may be a default setup is not setup correctly therefore sale fails
            'fail setup and sale to avoid error
            Settings = New EVTEZOElvoTraIntegrationSettings
            Settings.Setupparams = ""
        End If

        ' The argument must be an EVTEZOElvoTraIntegrationSettings at runtime, since it is
        ' narrowed into _settings.
        _settings = Settings
        _settings.Setupparams = EvdatiaIntegrator.Setup(_settings.Setupparams)
        ExportIntegrationSetupParams(_settings.Setupparams)

        Return _settings.Setupparams

    End Function
    Public Overrides Function Sale(ByRef request As Messages.SaleRequest) As Boolean

        ' May run Setup when no parameters are stored yet; an invalid request throws before the
        ' processor is contacted.
        ValidateSettings()
        If Not ValidateTransaction(request, New Validation.TransactionRequestDataValitator).Valid Then
            Throw New Exception("Invalid amount. Please enter a valid amount.")
        End If

        With EvdatiaIntegrator
            .InitializeSettings(_settings.Setupparams)

            Dim transactionRequest As New ElvoTra.Messages.TransactionRequest
            Dim transactionResponse As ElvoTra.Messages.TransactionResponse

            With transactionRequest
                ' Converts the total to cents: 12.34 becomes 1234.
                .AmountInCents = request.AmountTotal * 100
                .TransactionType = ElvoTra.DTO.RunTransaction.OperationType.Sale
                .referenceCode = request.TransactionReference

            End With

            transactionResponse = .RunTransaction(transactionRequest)
            ' ProcessPayments later reads this same Response, so its ResultStatus decides both the
            ' event raised here and whether the batch goes on.
            request.Response = transactionResponse.ToTransactionResponse

            If request.Response.ResultStatus Then
                ApprovedEvent(request)
                Return True
            Else
                DeclineEvent(request)
                Return False
            End If


        End With
    End Function

    ''' <summary>
    ''' Matches Sale step for step but sends a Refund operation.
    ''' </summary>
    Public Overrides Function SaleReturn(ByRef request As Messages.SaleReturnRequest) As Boolean

        ValidateSettings()
        If Not ValidateTransaction(request, New Validation.TransactionRequestDataValitator).Valid Then
            Throw New Exception("Invalid amount. Please enter a valid amount.")
        End If

        With EvdatiaIntegrator
            .InitializeSettings(_settings.Setupparams)

            Dim transactionRequest As New ElvoTra.Messages.TransactionRequest
            Dim transactionResponse As ElvoTra.Messages.TransactionResponse

            With transactionRequest
                .AmountInCents = request.AmountTotal * 100
                .TransactionType = ElvoTra.DTO.RunTransaction.OperationType.Refund
                .referenceCode = request.TransactionReference

            End With

            transactionResponse = .RunTransaction(transactionRequest)
            request.Response = transactionResponse.ToTransactionResponse

            If request.Response.ResultStatus Then
                ApprovedEvent(request)
                Return True
            Else
                DeclineEvent(request)
                Return False
            End If


        End With
    End Function

    ''' <summary>
    ''' Sends the same Sale operation as Sale; only the request type differs.
    ''' </summary>
    Public Overrides Function Debit(ByRef request As Messages.DebitRequest) As Boolean
        ValidateSettings()
        If Not ValidateTransaction(request, New Validation.TransactionRequestDataValitator).Valid Then
            Throw New Exception("Invalid amount. Please enter a valid amount.")
        End If

        With EvdatiaIntegrator
            .InitializeSettings(_settings.Setupparams)

            Dim transactionRequest As New ElvoTra.Messages.TransactionRequest
            Dim transactionResponse As ElvoTra.Messages.TransactionResponse

            With transactionRequest
                .AmountInCents = request.AmountTotal * 100
                .TransactionType = ElvoTra.DTO.RunTransaction.OperationType.Sale
                .referenceCode = request.TransactionReference

            End With

            transactionResponse = .RunTransaction(transactionRequest)
            request.Response = transactionResponse.ToTransactionResponse

            If request.Response.ResultStatus Then
                ApprovedEvent(request)
                Return True
            Else
                DeclineEvent(request)
                Return False
            End If


        End With
    End Function

    ''' <summary>
    ''' Same Refund operation as SaleReturn; its validation error carries code 0004.
    ''' </summary>
    Public Overrides Function DebitReturn(ByRef request As Messages.DebitReturnRequest) As Boolean
        ValidateSettings()
        If Not ValidateTransaction(request, New Validation.TransactionRequestDataValitator).Valid Then
            Throw New Exception("0004-Invalid amount. Please enter a valid amount.")
        End If

        With EvdatiaIntegrator
            .InitializeSettings(_settings.Setupparams)

            Dim transactionRequest As New ElvoTra.Messages.TransactionRequest
            Dim transactionResponse As ElvoTra.Messages.TransactionResponse

            With transactionRequest
                .AmountInCents = request.AmountTotal * 100
                .TransactionType = ElvoTra.DTO.RunTransaction.OperationType.Refund
                .referenceCode = request.TransactionReference

            End With

            transactionResponse = .RunTransaction(transactionRequest)
            request.Response = transactionResponse.ToTransactionResponse

            If request.Response.ResultStatus Then
                ApprovedEvent(request)
                Return True
            Else
                DeclineEvent(request)
                Return False
            End If


        End With
    End Function


    ''' <summary>
    ''' Checked with the void validator, and a failed check throws with code 0003; the amount and
    ''' reference are then sent as a Void operation. VoidTransactions feeds it requests built by
    ''' ToVoidRequest.
    ''' </summary>
    Public Overrides Function Void(ByRef request As Messages.VoidRequest) As Boolean
        ValidateSettings()
        If Not ValidateTransaction(request, New Validation.TransactionRequestVoidValitator).Valid Then
            Throw New Exception("0003-Missing Unique Transaction Reference.")
        End If

        With EvdatiaIntegrator
            .InitializeSettings(_settings.Setupparams)

            Dim transactionRequest As New ElvoTra.Messages.TransactionRequest
            Dim transactionResponse As ElvoTra.Messages.TransactionResponse

            With transactionRequest
                .AmountInCents = request.AmountTotal * 100
                .TransactionType = ElvoTra.DTO.RunTransaction.OperationType.Void
                .referenceCode = request.TransactionReference

            End With

            transactionResponse = .RunTransaction(transactionRequest)
            request.Response = transactionResponse.ToTransactionResponse

            If request.Response.ResultStatus Then
                ApprovedEvent(request)
                Return True
            Else
                DeclineEvent(request)
                Return False
            End If


        End With
    End Function

    ''' <summary>
    ''' Throws 0001 when no settings exist. Empty parameters trigger Setup, which asks the processor
    ''' for new ones and exports them; only if that still yields an empty string does it throw 0002.
    ''' Non-empty parameters pass without contacting the processor.
    ''' </summary>
    Private Sub ValidateSettings()
        If _settings Is Nothing Then
            Throw New ApplicationException("0001-Integration Settings Not Set")
        ElseIf _settings.Setupparams = String.Empty Then
            If Setup(_settings) = String.Empty Then
                Throw New ApplicationException("0002-Integration Settings Not Set")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets proceedrequests so a batch can start, then parses the stored JSON parameters into
    ''' CoreSettings and initializes the processor, so it is configured before the first operation.
    ''' Settings must not be Nothing, since its Setupparams is read here.
    ''' </summary>
    Public Sub New(ByVal Settings As EVTEZOElvoTraIntegrationSettings)
        MyBase.New(Settings)
        proceedrequests = True

        _settings = Settings

        Dim setupparams As ElvoTra.DTO.CoreSettings = EvdatiaIntegrator.JsonToObject(Of ElvoTra.DTO.CoreSettings)(_settings.Setupparams)

        EvdatiaIntegrator.InitializeSettings(setupparams)

    End Sub

    ''' <summary>
    ''' Overwrites the stored parameters, then raises the export event with the whole settings
    ''' object.
    ''' </summary>
    Public Sub ExportIntegrationSetupParams(ByVal s As String)
        _settings.Setupparams = s
        RaiseExport(Me, _settings)
    End Sub

    Public Sub ApprovedEvent(ByVal request As Messages.TransactionRequest)
        RaiseApproved(Me, request)
    End Sub

    Public Sub DeclineEvent(ByVal request As Messages.TransactionRequest)
        RaiseDecline(Me, request)
    End Sub

    Public Sub ProcessPaymentsSuccessEvent(processrequests As List(Of DTO.ITransactionRequest))
        RaiseProcessPaymentsSuccess(Me, processrequests)
    End Sub
    Public Sub ProcessPaymentsFailedEvent(processrequests As List(Of DTO.ITransactionRequest))
        RaiseProcessPaymentsFailed(Me, processrequests)
    End Sub

    ''' <summary>
    ''' Called at the start of ProcessPayments so a stop left from an earlier batch does not skip
    ''' the new one.
    ''' </summary>
    Public Sub Clearit()
        proceedrequests = True
    End Sub


    ''' <summary>
    ''' Returns a new instance on each call.
    ''' </summary>
    Public Overrides Function AccountCardTypes() As DTO.IAccountCardType
        Return New EVTEZO360PaymentsAccountCardTypes
    End Function
End Class
