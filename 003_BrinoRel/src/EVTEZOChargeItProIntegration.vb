' Runs card payments through one EasyIntegrator instance, one request at a time, and reports each
' outcome through the Raise calls. ProcessPayments sends each request, by its concrete type, to
' Sale, SaleReturn, Debit, DebitReturn or Void. Each of those calls ValidateSettings first, then
' loads the stored setup parameters into the integrator, fills the transaction fields, runs the
' matching integrator call and stores the converted result in request.Response. The
' proceedrequests flag, reset by Clearit, is the shared state that stops later requests after a
' decline. Setup must give non-empty setup parameters before any transaction can run.
Imports _360Payments
Imports BrinoRel.Extensions
Imports BrinoRel.Messages
Imports BrinoRel.Validation
Imports BrinoRel.DTO
Imports cipeinet

Public Class EVTEZOChargeItProIntegration
    Inherits Integration
    ''' <summary>
    ''' One integrator is reused by every transaction method, and each of them reloads the setup
    ''' into it and calls Clear before filling its fields.
    ''' </summary>
    Private easyIntegrator As EasyIntegrator
    ''' <summary>
    ''' Holds Setupparams, the string the integrator is loaded from; the constructor sets it and
    ''' Setup replaces it.
    ''' </summary>
    Private _settings As EVTEZOChargeItProIntegrationSettings

    ''' <summary>
    ''' Returns the final proceedrequests value. Once the flag turns False, the remaining requests
    ''' are not sent, but their existing Response is still checked. Example with three sales, the
    ''' second declined and VoidDeclined False: the first runs, the second declines and sets the
    ''' flag False, the third is not sent, and the failure event is raised for the whole list. An
    ''' unknown request type throws, after any earlier requests in the list have already run.
    ''' </summary>
    Overrides Function ProcessPayments(ByRef processrequests As List(Of ITransactionRequest), Optional VoidDeclined As Boolean = False) As Boolean
        ' The flag is reset first so a decline from an earlier call does not block this batch.
        Clearit()
        For Each r As ITransactionRequest In processrequests
            If proceedrequests Then
                If TypeOf r Is SaleRequest Then
                    Sale(CType(r, SaleRequest))
                ElseIf TypeOf r Is SaleReturnRequest Then
                    SaleReturn(CType(r, SaleReturnRequest))
                ElseIf TypeOf r Is DebitRequest Then
                    Debit(CType(r, DebitRequest))
                ElseIf TypeOf r Is DebitReturnRequest Then
                    DebitReturn(CType(r, DebitReturnRequest))
                ElseIf TypeOf r Is VoidRequest Then
                    Void(CType(r, VoidRequest))
                Else
                    Throw New Exception("Invalid transaction type.")
                End If
            End If
            ' A request with no Response, such as one that was not sent, leaves the flag as it is.
            If r.Response IsNot Nothing AndAlso r.Response.ResultStatus = False Then
                ' With VoidDeclined the user is asked whether to abort. If they answer No, or
                ' nothing earlier was approved, the flag stays True and the next request still
                ' runs.
                If VoidDeclined Then
                    If AbortRequests(processrequests) Then
                        proceedrequests = False
                    End If
                Else
                    proceedrequests = False
                End If
            End If
        Next
        ' With VoidDeclined, approved transactions are voided before the failure event; otherwise
        ' the failure event is raised and nothing is reversed.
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
    ''' Voids each request that has an approved Response carrying a transaction ID, by turning it
    ''' into a VoidRequest. It then raises the failure event for the whole list.
    ''' </summary>
    Private Sub VoidTransactions(processrequests As List(Of ITransactionRequest))
        Dim r As VoidRequest = Nothing
        For Each t As ITransactionRequest In processrequests
            ' The = String.Empty test also matches Nothing, because Visual Basic string comparison
            ' treats Nothing as empty.
            If t.Response IsNot Nothing AndAlso t.Response.ResultStatus AndAlso Not t.Response.UniqueTransID = String.Empty Then
                r = t.ToVoidRequest
                Void(r)
            End If
        Next
        RaiseProcessPaymentsFailed(Me, processrequests)
    End Sub

    ''' <summary>
    ''' Asks once per approved request until the user answers Yes, and then returns True. If no
    ''' request is approved, or every prompt is answered No, the function ends without a Return and
    ''' gives False, the Boolean default.
    ''' </summary>
    Private Function AbortRequests(processrequests As List(Of ITransactionRequest)) As Boolean
        For Each t As ITransactionRequest In processrequests
            If t.Response IsNot Nothing AndAlso t.Response.ResultStatus Then
                If MsgBox("Would you like to abort payment processing and void previous transactions?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "Abort Payment Processing") = MsgBoxResult.Yes Then
                    Return True
                End If
            End If
        Next
    End Function
    Private Event SetupParamsChanged(s As String)
    ''' <summary>
    ''' Accepts any ISettings but stores it in a field of type EVTEZOChargeItProIntegrationSettings,
    ''' so another settings type fails the implicit conversion at run time. Nothing is replaced by
    ''' new settings with empty Setupparams. The current parameters go to the integrator's Setup,
    ''' and the string it returns becomes the new Setupparams, which is exported and returned.
    ''' ValidateSettings uses this return value to decide whether setup worked.
    ''' </summary>
    Public Overrides Function Setup(Settings As ISettings) As String
        If Settings Is Nothing Then
            Settings = New EVTEZOChargeItProIntegrationSettings With
            {
                .Setupparams = ""
            }
        End If
        _settings = Settings
        _settings.Setupparams = easyIntegrator.Setup(_settings.Setupparams)
        ExportIntegrationSetupParams(_settings.Setupparams)
        Return _settings.Setupparams
    End Function

    ''' <summary>
    ''' Charges a credit card. Invalid request data throws before the integrator is used. On
    ''' approval with partial approvals allowed, the approved amount is read from
    ''' transFields.AmountTotal after CreditSale returns; otherwise the requested amount is
    ''' reported. Request.Response is set in both cases, followed by the approved event and True, or
    ''' the decline event and False.
    ''' </summary>
    Public Overrides Function Sale(ByRef request As SaleRequest) As Boolean
        ' Throws unless settings exist and Setupparams is non-empty, and runs Setup once if it is
        ' empty.
        ValidateSettings()
        Dim Result As Boolean
        Dim retVal As ValidationData
        retVal = ValidateTransaction(request, New TransactionRequestDataValitator)
        If retVal.Valid = False Then
            Throw New Exception("Invalid amount. Please enter a valid amount.")
        End If

        Dim ApprovedAmount As String

        With easyIntegrator
            ' The setup is reloaded on every call, so parameters changed through Setup after
            ' construction take effect.
            .LoadSetup(_settings.Setupparams)
            .Clear()
            .transFields.AmountTotal = request.AmountTotal
            .transFields.Cashier = request.Cashier
            .transFields.TransactionReference = request.TransactionReference
            ApprovedAmount = request.AmountTotal
            If .CreditSale Then
                If .configFields.AllowPartialApprovals = True Then
                    ApprovedAmount = .transFields.AmountTotal
                End If
                request.Response = easyIntegrator.resultsFields.ToTransactionResponse(ApprovedAmount)
                ApprovedEvent(request)
                Result = True
            Else
                request.Response = easyIntegrator.resultsFields.ToTransactionResponse(ApprovedAmount)
                DeclineEvent(request)
                Result = False
            End If
        End With
        Return Result
    End Function

    ''' <summary>
    ''' Credit return, following the same steps as Sale but through CreditReturn.
    ''' </summary>
    Public Overrides Function SaleReturn(ByRef request As SaleReturnRequest) As Boolean
        ValidateSettings()
        Dim Result As Boolean
        Dim retVal As ValidationData
        retVal = ValidateTransaction(request, New TransactionRequestDataValitator)
        If retVal.Valid = False Then
            Throw New Exception("Invalid amount. Please enter a valid amount.")
        End If

        Dim ApprovedAmount As String

        With easyIntegrator
            .LoadSetup(_settings.Setupparams)
            .Clear()
            .transFields.AmountTotal = request.AmountTotal
            .transFields.Cashier = request.Cashier
            .transFields.TransactionReference = request.TransactionReference
            ApprovedAmount = request.AmountTotal
            If .CreditReturn Then
                If .configFields.AllowPartialApprovals = True Then
                    ApprovedAmount = .transFields.AmountTotal
                End If
                request.Response = easyIntegrator.resultsFields.ToTransactionResponse(ApprovedAmount)
                ApprovedEvent(request)
                Result = True
            Else
                request.Response = easyIntegrator.resultsFields.ToTransactionResponse(ApprovedAmount)
                DeclineEvent(request)
                Result = False
            End If
        End With
        Return Result
    End Function

    ''' <summary>
    ''' Debit sale, following the same steps as Sale but through DebitSale.
    ''' </summary>
    Public Overrides Function Debit(ByRef request As DebitRequest) As Boolean
        ValidateSettings()
        Dim Result As Boolean
        Dim retVal As ValidationData
        retVal = ValidateTransaction(request, New TransactionRequestDataValitator)
        If retVal.Valid = False Then
            Throw New Exception("Invalid amount. Please enter a valid amount.")
        End If

        Dim ApprovedAmount As String

        With easyIntegrator
            .LoadSetup(_settings.Setupparams)
            .Clear()
            .transFields.AmountTotal = request.AmountTotal
            .transFields.Cashier = request.Cashier
            .transFields.TransactionReference = request.TransactionReference
            ApprovedAmount = request.AmountTotal
            If .DebitSale Then
                If .configFields.AllowPartialApprovals = True Then
                    ApprovedAmount = .transFields.AmountTotal
                End If
                request.Response = easyIntegrator.resultsFields.ToTransactionResponse(ApprovedAmount)
                ApprovedEvent(request)
                Result = True
            Else
                request.Response = easyIntegrator.resultsFields.ToTransactionResponse(ApprovedAmount)
                DeclineEvent(request)
                Result = False
            End If
        End With
        Return Result
    End Function

    ''' <summary>
    ''' Debit return through the integrator's DebitReturn; its validation error carries the 0004
    ''' code, unlike the amount checks in the other methods.
    ''' </summary>
    Public Overrides Function DebitReturn(ByRef request As DebitReturnRequest) As Boolean
        ValidateSettings()
        Dim Result As Boolean
        Dim retVal As ValidationData
        retVal = ValidateTransaction(request, New TransactionRequestDataValitator)
        If retVal.Valid = False Then
            Throw New Exception("0004-Invalid amount. Please enter a valid amount.")
        End If

        Dim ApprovedAmount As String

        With easyIntegrator
            .LoadSetup(_settings.Setupparams)
            .Clear()
            .transFields.AmountTotal = request.AmountTotal
            .transFields.Cashier = request.Cashier
            .transFields.TransactionReference = request.TransactionReference
            ApprovedAmount = request.AmountTotal
            If .DebitReturn Then
                If .configFields.AllowPartialApprovals = True Then
                    ApprovedAmount = .transFields.AmountTotal
                End If
                request.Response = easyIntegrator.resultsFields.ToTransactionResponse(ApprovedAmount)
                ApprovedEvent(request)
                Result = True
            Else
                request.Response = easyIntegrator.resultsFields.ToTransactionResponse(ApprovedAmount)
                DeclineEvent(request)
                Result = False
            End If
        End With
        Return Result
    End Function

    ''' <summary>
    ''' Voids an earlier transaction identified by UniqueTransReferense and checked by
    ''' TransactionRequestVoidValitator, which throws 0003 on failure. Only the references are
    ''' passed to the integrator; the request's AmountTotal is used only as the approved amount in
    ''' the response.
    ''' </summary>
    Public Overrides Function Void(ByRef request As VoidRequest) As Boolean
        ValidateSettings()
        Dim Result As Boolean
        Dim retVal As ValidationData
        retVal = ValidateTransaction(request, New TransactionRequestVoidValitator)
        If retVal.Valid = False Then
            Throw New Exception("0003-Missing Unique Transaction Reference.")
        End If

        Dim ApprovedAmount As String
        With easyIntegrator
            .LoadSetup(_settings.Setupparams)
            .Clear()
            .transFields.TransactionReference = request.TransactionReference
            .transFields.UniqueTransRef = request.UniqueTransReferense
            ApprovedAmount = request.AmountTotal
            If .GenericVoid Then
                request.Response = easyIntegrator.resultsFields.ToTransactionResponse(ApprovedAmount)
                ApprovedEvent(request)
                Result = True
            Else
                request.Response = easyIntegrator.resultsFields.ToTransactionResponse(ApprovedAmount)
                DeclineEvent(request)
                Result = False
            End If
        End With
        Return Result
    End Function

    ''' <summary>
    ''' Missing settings throw 0001. Because AndAlso short-circuits, Setup runs only when
    ''' Setupparams is empty, and 0002 is thrown only if Setup still returns empty.
    ''' </summary>
    Private Sub ValidateSettings()
        If _settings Is Nothing Then
            Throw New ApplicationException("0001-Integration Settings Not Set")
        End If

        If _settings.Setupparams = String.Empty AndAlso Setup(_settings) = String.Empty Then
            Throw New ApplicationException("0002-Integration Settings Not Set")
        End If

    End Sub

    ''' <summary>
    ''' proceedrequests starts True, so a first batch could run even without Clearit.
    ''' </summary>
    Public Sub New(Settings As EVTEZOChargeItProIntegrationSettings)
        MyBase.New(Settings)
        proceedrequests = True
        easyIntegrator = New EasyIntegrator()
        _settings = Settings
    End Sub

    ''' <summary>
    ''' Stores the parameters, then raises the export event with the whole settings object.
    ''' </summary>
    Public Sub ExportIntegrationSetupParams(s As String)
        _settings.Setupparams = s
        RaiseExport(Me, _settings)
    End Sub
    Public Sub ApprovedEvent(request As TransactionRequest)
        RaiseApproved(Me, request)
    End Sub
    Public Sub DeclineEvent(request As TransactionRequest)
        RaiseDecline(Me, request)
    End Sub
    Public Sub ProcessPaymentsSuccessEvent(processrequests As List(Of ITransactionRequest))
        RaiseProcessPaymentsSuccess(Me, processrequests)
    End Sub
    Public Sub ProcessPaymentsFailedEvent(processrequests As List(Of ITransactionRequest))
        RaiseProcessPaymentsFailed(Me, processrequests)
    End Sub
    ''' <summary>
    ''' Resets the stop flag; ProcessPayments calls this at the start of each batch.
    ''' </summary>
    Public Sub Clearit()
        proceedrequests = True
    End Sub

    Public Overrides Function AccountCardTypes() As IAccountCardType
        Return New EVTEZOAccountCardTypes()
    End Function

End Class
