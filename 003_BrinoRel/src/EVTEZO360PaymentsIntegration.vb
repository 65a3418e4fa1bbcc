' Connects the payment-integration framework to the _360Payments CreditCardProcessor. Each
' transaction method checks the settings and the request, loads the stored setup parameters into
' the one shared processor and sends a single command. It then maps the reply onto the request and
' raises an approved or declined event. ProcessPayments runs a batch through these methods in list
' order, stops sending after a decline and, when asked, voids the approved requests. Setup and the
' constructor keep the setup-parameter string in the settings object, which every later call
' reads.
Imports BrinoRel.Messages
Imports BrinoRel.Extensions
Imports BrinoRel.Validation
Imports _360Payments
Public Class EVTEZO360PaymentsIntegration
    Inherits Integration
    ''' <summary>
    ''' Carries the batch state across the loop in ProcessPayments and is never reset by the
    ''' transaction methods themselves, only by Clearit.
    ''' </summary>
    Dim proceedrequests As Boolean = True
    ''' <summary>
    ''' One processor instance is reused for every call on this integration, so each transaction
    ''' method reinitializes it before use.
    ''' </summary>
    Dim _360Integrator As New _360Payments.CreditCardProcessor
    Dim _settings As EVTEZO360PaymentsIntegrationSettings
    Private Event SetupParamsChanged(ByVal s As String)

    ''' <summary>
    ''' Dispatches each request by its runtime type, so a type outside the five handled ones throws
    ''' and ends the batch. After the first decline, or a confirmed abort, proceedrequests stays
    ''' False and later requests are skipped. Example with VoidDeclined True: sale A is approved and
    ''' sale B is declined, with sale C still to come. At B the user confirms the abort, so C is
    ''' never sent and A is voided. The failed event then fires and the function returns False.
    ''' </summary>
    Public Overrides Function ProcessPayments(ByRef processrequests As List(Of DTO.ITransactionRequest), Optional VoidDeclined As Boolean = False) As Boolean
        ' The flag lives on the instance, so it must be reset before each batch or a failure left
        ' over from an earlier batch would skip every request.
        Clearit()
        For Each req As DTO.ITransactionRequest In processrequests
            If proceedrequests Then
                If TypeOf (req) Is SaleRequest Then
                    Sale(CType(req, SaleRequest))
                ElseIf TypeOf (req) Is SaleReturnRequest Then

                    SaleReturn(CType(req, SaleReturnRequest))

                ElseIf TypeOf (req) Is DebitRequest Then

                    Debit(DirectCast(req, DebitRequest))

                ElseIf TypeOf (req) Is DebitReturnRequest Then

                    DebitReturn(CType(req, DebitReturnRequest))

                ElseIf TypeOf (req) Is VoidRequest Then

                    [Void](CType(req, VoidRequest))

                Else
                    Throw New Exception("Invalid transaction type.")
                End If
            End If
            ' Checked even for skipped requests, so a request that already carries a declined
            ' Response from earlier use also stops the batch here.
            If req.Response IsNot Nothing Then
                If req.Response.ResultStatus = False Then
                    ' With VoidDeclined set, the batch only stops if AbortRequests finds an
                    ' approved request and the user confirms; otherwise processing continues past
                    ' the decline.
                    If VoidDeclined Then
                        If Me.AbortRequests(processrequests) Then
                            proceedrequests = False
                        End If
                    Else
                        proceedrequests = False
                    End If
                End If

            End If
        Next
        ' Reached after every request has been visited, whether it was sent or skipped.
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
    ''' Only requests that were approved and carry a gateway transaction ID are voided; declined and
    ''' skipped ones are left alone. The result of each void is not checked, and an exception from
    ''' Void ends the loop before the failed event is raised.
    ''' </summary>
    Private Sub VoidTransactions(processrequests As List(Of DTO.ITransactionRequest))
        Dim req As VoidRequest = Nothing
        For Each processrequest As DTO.ITransactionRequest In processrequests
            If processrequest.Response IsNot Nothing AndAlso processrequest.Response.ResultStatus = True AndAlso processrequest.Response.UniqueTransID <> String.Empty Then
                req = processrequest.ToVoidRequest()
                [Void](req)
            End If
        Next
        RaiseProcessPaymentsFailed(Me, processrequests)
    End Sub

    ''' <summary>
    ''' Shows the prompt once for each approved request until the user answers Yes. If no request
    ''' was approved, or every prompt gets No, the function falls through and returns the default
    ''' False.
    ''' </summary>
    Private Function AbortRequests(processrequests As List(Of DTO.ITransactionRequest)) As Boolean
        For Each processrequest As DTO.ITransactionRequest In processrequests
            If processrequest.Response IsNot Nothing AndAlso processrequest.Response.ResultStatus = True Then
                If MsgBox("Would you like to abort payment processing and void previous transactions?", vbCritical + vbYesNo + vbQuestion, "Abort Payment Processing") = vbYes Then
                    Return True
                End If
            End If

        Next
    End Function

    ''' <summary>
    ''' Null settings are replaced by a fresh object with empty parameters, so the processor's Setup
    ''' starts blank. The string it returns replaces the stored parameters and is exported through
    ''' the Export event before being returned. ValidateSettings treats an empty return as a failed
    ''' setup.
    ''' </summary>
    Public Overrides Function Setup(Settings As ISettings) As String
        If Settings Is Nothing Then
            Settings = New EVTEZO360PaymentsIntegrationSettings
            Settings.Setupparams = ""
        End If
        _settings = Settings
        _settings.Setupparams = _360Integrator.Setup(_settings.Setupparams)
        ExportIntegrationSetupParams(_settings.Setupparams)
        Return _settings.Setupparams
    End Function

    ''' <summary>
    ''' Validation runs before any gateway call, so an invalid request throws without touching the
    ''' processor or the request's Response. Any ResultCode other than the string "Approved" counts
    ''' as a decline. In both cases Response is filled and the matching event is raised before
    ''' returning.
    ''' </summary>
    Public Overrides Function Sale(ByRef request As SaleRequest) As Boolean
        ValidateSettings()
        If ValidateTransaction(request, New TransactionRequestDataValitator).Valid = False Then
            Throw New Exception("Invalid amount. Please enter a valid amount.")
        End If
        With _360Integrator
            ' Reloading the settings and resetting the request on each call keeps fields from an
            ' earlier transaction on the shared processor out of this one.
            .InitializeSettings(_settings.Setupparams)
            .InitTransactionRequest()
            .ApiTransactionRequest.command = .TransactionCommand.Sale
            .ApiTransactionRequest.amount = request.AmountTotal
            .ApiTransactionRequest.refID = request.UniqueTransReferense
            .ApiTransactionResponse = .RunTransaction2()
            If .ApiTransactionResponse.ResultCode = "Approved" Then
                request.Response = .ApiTransactionResponse.ToTransactionResponse
                ApprovedEvent(request)
                Return True
            Else
                request.Response = .ApiTransactionResponse.ToTransactionResponse
                DeclineEvent(request)
                Return False
            End If

        End With

    End Function

    ''' <summary>
    ''' Differs from Sale only in sending the Refund command; the amount and reference are taken
    ''' from the request in the same way.
    ''' </summary>
    Public Overrides Function SaleReturn(ByRef request As SaleReturnRequest) As Boolean
        ValidateSettings()
        If ValidateTransaction(request, New TransactionRequestDataValitator).Valid = False Then
            Throw New Exception("Invalid amount. Please enter a valid amount.")
        End If
        With _360Integrator
            .InitializeSettings(_settings.Setupparams)
            .InitTransactionRequest()
            .ApiTransactionRequest.command = .TransactionCommand.Refund
            .ApiTransactionRequest.amount = request.AmountTotal
            .ApiTransactionRequest.refID = request.UniqueTransReferense
            .ApiTransactionResponse = .RunTransaction2()
            If .ApiTransactionResponse.ResultCode = "Approved" Then
                request.Response = .ApiTransactionResponse.ToTransactionResponse
                ApprovedEvent(request)
                Return True
            Else
                request.Response = .ApiTransactionResponse.ToTransactionResponse
                DeclineEvent(request)
                Return False
            End If

        End With
    End Function

    ''' <summary>
    ''' Sends the same Sale command, amount and reference as Sale; only the request type differs.
    ''' </summary>
    Public Overrides Function Debit(ByRef request As DebitRequest) As Boolean
        ValidateSettings()
        If ValidateTransaction(request, New TransactionRequestDataValitator).Valid = False Then
            Throw New Exception("Invalid amount. Please enter a valid amount.")
        End If
        With _360Integrator
            .InitializeSettings(_settings.Setupparams)
            .InitTransactionRequest()
            .ApiTransactionRequest.command = .TransactionCommand.Sale
            .ApiTransactionRequest.amount = request.AmountTotal
            .ApiTransactionRequest.refID = request.UniqueTransReferense
            .ApiTransactionResponse = .RunTransaction2()
            If .ApiTransactionResponse.ResultCode = "Approved" Then
                request.Response = .ApiTransactionResponse.ToTransactionResponse
                ApprovedEvent(request)
                Return True
            Else
                request.Response = .ApiTransactionResponse.ToTransactionResponse
                DeclineEvent(request)
                Return False
            End If

        End With
    End Function

    ''' <summary>
    ''' Sends the Refund command, as SaleReturn does. Its validation message carries the 0004 code
    ''' prefix.
    ''' </summary>
    Public Overrides Function DebitReturn(ByRef request As DebitReturnRequest) As Boolean
        ValidateSettings()
        If ValidateTransaction(request, New TransactionRequestDataValitator).Valid = False Then
            Throw New Exception("0004-Invalid amount. Please enter a valid amount.")
        End If
        With _360Integrator
            .InitializeSettings(_settings.Setupparams)
            .InitTransactionRequest()
            .ApiTransactionRequest.command = .TransactionCommand.Refund
            .ApiTransactionRequest.amount = request.AmountTotal
            .ApiTransactionRequest.refID = request.UniqueTransReferense
            .ApiTransactionResponse = .RunTransaction2()
            If .ApiTransactionResponse.ResultCode = "Approved" Then
                request.Response = .ApiTransactionResponse.ToTransactionResponse
                ApprovedEvent(request)
                Return True
            Else
                request.Response = .ApiTransactionResponse.ToTransactionResponse
                DeclineEvent(request)
                Return False
            End If

        End With
    End Function

    ''' <summary>
    ''' Uses the void validator, and a failure there is reported as a missing unique transaction
    ''' reference. AmountTotal and the reference are sent together with the Void command.
    ''' </summary>
    Public Overrides Function Void(ByRef request As VoidRequest) As Boolean
        ValidateSettings()
        If ValidateTransaction(request, New TransactionRequestVoidValitator).Valid = False Then
            Throw New Exception("0003-Missing Unique Transaction Reference.")
        End If
        With _360Integrator
            .InitializeSettings(_settings.Setupparams)
            .InitTransactionRequest()
            .ApiTransactionRequest.command = .TransactionCommand.Void
            .ApiTransactionRequest.amount = request.AmountTotal
            .ApiTransactionRequest.refID = request.UniqueTransReferense
            .ApiTransactionResponse = .RunTransaction2()
            If .ApiTransactionResponse.ResultCode = "Approved" Then
                request.Response = .ApiTransactionResponse.ToTransactionResponse
                ApprovedEvent(request)
                Return True
            Else
                request.Response = .ApiTransactionResponse.ToTransactionResponse
                DeclineEvent(request)
                Return False
            End If

        End With
    End Function

    ''' <summary>
    ''' Throws 0001 when no settings object exists. AndAlso makes sure Setup is only invoked when
    ''' the stored parameters are empty, and 0002 is thrown only if that Setup also returns an empty
    ''' string.
    ''' </summary>
    Private Sub ValidateSettings()
        If _settings Is Nothing Then Throw New ApplicationException("0001-Integration Settings Not Set")
        If _settings.Setupparams = String.Empty AndAlso Setup(_settings) = String.Empty Then
            Throw New ApplicationException("0002-Integration Settings Not Set")
        End If
    End Sub

    ''' <summary>
    ''' Parses the stored parameter string as JSON into CoreSettings and applies it once at
    ''' construction; each transaction later reapplies the string form as well.
    ''' </summary>
    Public Sub New(Settings As EVTEZO360PaymentsIntegrationSettings)
        MyBase.New(Settings)
        _settings = Settings
        Dim S As _360Payments.DTO.CoreSettings = _360Integrator.JsonToObject(Of _360Payments.DTO.CoreSettings)(_settings.Setupparams)
        _360Integrator.InitializeSettings(S)
    End Sub

    ''' <summary>
    ''' Stores the string before raising Export, so handlers see the updated parameters on the
    ''' settings object.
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

    Public Sub ProcessPaymentsSuccessEvent(processrequests As List(Of DTO.ITransactionRequest))
        RaiseProcessPaymentsSuccess(Me, processrequests)
    End Sub

    Public Sub ProcessPaymentsFailedEvent(processrequests As List(Of DTO.ITransactionRequest))
        RaiseProcessPaymentsFailed(Me, processrequests)
    End Sub

    ''' <summary>
    ''' Resets the batch flag; ProcessPayments calls this first.
    ''' </summary>
    Public Sub Clearit()
        proceedrequests = True
    End Sub

    ''' <summary>
    ''' Looks up an earlier transaction instead of starting a new one. It fills the separate
    ''' check-status request with the Sale command, the amount, TransactionReference and
    ''' TransactionDate. The reply is mapped the same way the transaction methods map theirs, so
    ''' "Approved" raises the approved event.
    ''' </summary>
    Public Overrides Function CheckStatus(ByRef request As CheckStatusRequest) As Boolean
        ValidateSettings()
        If ValidateTransaction(request, New TransactionRequestVoidValitator).Valid = False Then
            Throw New Exception("0003-Missing Unique Transaction Reference.")
        End If
        With _360Integrator
            .InitializeSettings(_settings.Setupparams)
            .InitCheckStatusRequest()
            .ApiCheckStatusRequest.command = .TransactionCommand.Sale
            .ApiCheckStatusRequest.amount = request.AmountTotal
            .ApiCheckStatusRequest.refID = request.TransactionReference
            .ApiCheckStatusRequest.date = request.TransactionDate
            .ApiTransactionResponse = .CheckStatus()
            If .ApiTransactionResponse.ResultCode = "Approved" Then
                request.Response = .ApiTransactionResponse.ToTransactionResponse
                ApprovedEvent(request)
                Return True
            Else
                request.Response = .ApiTransactionResponse.ToTransactionResponse
                DeclineEvent(request)
                Return False
            End If

        End With
    End Function

    ''' <summary>
    ''' Builds a new code object on each call.
    ''' </summary>
    Public Overrides Function AccountCardTypes() As DTO.IAccountCardType
        Return New EVTEZO360PaymentsAccountCardTypes
    End Function
End Class

''' <summary>
''' Lets the framework create this integration from a settings object through the
''' IIntegrationFactory interface.
''' </summary>
Public Class EVTEZO360PaymentsIntegrationFactory
    Implements IIntegrationFactory

    Function CreateIntegration(Settings As Settings) As Integration Implements IIntegrationFactory.CreateIntegration
        Return New EVTEZO360PaymentsIntegration(Settings)
    End Function
End Class

''' <summary>
''' Adds no members to Settings; the constructor takes this type.
''' </summary>
Public Class EVTEZO360PaymentsIntegrationSettings
    Inherits Settings

End Class

''' <summary>
''' Each property returns its own name as a fixed code string.
''' </summary>
Public Class EVTEZO360PaymentsAccountCardTypes
    Implements BrinoRel.DTO.IAccountCardType

    Public ReadOnly Property AX As String Implements DTO.IAccountCardType.AX
        Get
            Return "AX"
        End Get
    End Property

    Public ReadOnly Property CK As String Implements DTO.IAccountCardType.CK
        Get
            Return "CK"
        End Get
    End Property

    Public ReadOnly Property cp As String Implements DTO.IAccountCardType.cp
        Get
            Return "cp"
        End Get
    End Property

    Public ReadOnly Property CU As String Implements DTO.IAccountCardType.CU
        Get
            Return "CU"
        End Get
    End Property

    Public ReadOnly Property DC As String Implements DTO.IAccountCardType.DC
        Get
            Return "DC"
        End Get
    End Property

    Public ReadOnly Property DN As String Implements DTO.IAccountCardType.DN
        Get
            Return "DN"
        End Get
    End Property

    Public ReadOnly Property GC As String Implements DTO.IAccountCardType.GC
        Get
            Return "GC"
        End Get
    End Property

    Public ReadOnly Property JC As String Implements DTO.IAccountCardType.JC
        Get
            Return "JC"
        End Get
    End Property

    Public ReadOnly Property MC As String Implements DTO.IAccountCardType.MC
        Get
            Return "MC"
        End Get
    End Property

    Public ReadOnly Property VS As String Implements DTO.IAccountCardType.VS
        Get
            Return "VS"
        End Get
    End Property

    Public ReadOnly Property XX As String Implements DTO.IAccountCardType.XX
        Get
            Return "XX"
        End Get
    End Property
End Class
''' <summary>
''' This class returns the same codes as EVTEZO360PaymentsAccountCardTypes.
''' </summary>
Public Class EVTEZOAccountCardTypes
    Implements BrinoRel.DTO.IAccountCardType

    Public ReadOnly Property AX As String Implements DTO.IAccountCardType.AX
        Get
            Return "AX"
        End Get
    End Property

    Public ReadOnly Property CK As String Implements DTO.IAccountCardType.CK
        Get
            Return "CK"
        End Get
    End Property

    Public ReadOnly Property cp As String Implements DTO.IAccountCardType.cp
        Get
            Return "cp"
        End Get
    End Property

    Public ReadOnly Property CU As String Implements DTO.IAccountCardType.CU
        Get
            Return "CU"
        End Get
    End Property

    Public ReadOnly Property DC As String Implements DTO.IAccountCardType.DC
        Get
            Return "DC"
        End Get
    End Property

    Public ReadOnly Property DN As String Implements DTO.IAccountCardType.DN
        Get
            Return "DN"
        End Get
    End Property

    Public ReadOnly Property GC As String Implements DTO.IAccountCardType.GC
        Get
            Return "GC"
        End Get
    End Property

    Public ReadOnly Property JC As String Implements DTO.IAccountCardType.JC
        Get
            Return "JC"
        End Get
    End Property

    Public ReadOnly Property MC As String Implements DTO.IAccountCardType.MC
        Get
            Return "MC"
        End Get
    End Property

    Public ReadOnly Property VS As String Implements DTO.IAccountCardType.VS
        Get
            Return "VS"
        End Get
    End Property

    Public ReadOnly Property XX As String Implements DTO.IAccountCardType.XX
        Get
            Return "XX"
        End Get
    End Property
End Class
