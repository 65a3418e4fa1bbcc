' Wraps BrinoRel.Integration for COM callers. Each transaction method converts the COM request to
' a .NET DTO, calls the matching inner method, rebinds the caller's ByRef argument to the
' converted result and returns the response status. Create must run first, because PPIntegration
' is assigned only in GetInstance; otherwise every other call dereferences Nothing. _settings is
' shared state written by ConvertToNetSettings and by the ExportSetupParam handler, and read by
' Create. Inner events are re-raised with Me as sender and converted arguments.
Option Compare Text

Imports System.Collections.Generic

Imports LorbeVik.Extensions

Namespace LorbeVik
    <ComClass(Integration.ClassId, Integration.InterfaceId, Integration.EventsId)>
    Public Class Integration
        Implements IDisposable

        Public Const ClassId As String = "1da70f03-85f6-486c-8e22-d272ef10c9e0"
        Public Const InterfaceId As String = "8ca48165-159e-45e3-816c-24d660206f69"
        Public Const EventsId As String = "7f32742d-4007-4c13-99a6-fbf44005d139"

        ''' <summary>
        ''' WithEvents hooks the Handles clauses below to whichever instance GetInstance assigns
        ''' here.
        ''' </summary>
        Private WithEvents PPIntegration As BrinoRel.Integration
        Public Event ExportSetupParam(ByVal sender As Object, ByVal e As [Settings])
        Public Event Approved(ByVal sender As Object, ByVal e As [TransactionRequest])
        Public Event Decline(ByVal sender As Object, ByVal e As [TransactionRequest])
        Public Event ProcessPaymentsSuccess(ByVal sender As Object, ByVal e As [ProcessRequests])
        Public Event ProcessPaymentsFailed(ByVal sender As Object, ByVal e As ProcessRequests)
        ''' <summary>
        ''' Holds the .NET settings last built by ConvertToNetSettings or last exported by the inner
        ''' integration; Create passes this object to Setup.
        ''' </summary>
        Private _settings As BrinoRel.Messages.Settings

        Public Function PPIAccountCardTypes() As AccountCardTypes
            Return PPIntegration.AccountCardTypes.ToCOMAccountCardTypes
        End Function

        ''' <summary>
        ''' The inner Sale works on req, so the result reaches the caller only through the ByRef
        ''' reassignment on the next lines; the return value comes from req.Response.ResultStatus.
        ''' </summary>
        Public Function Sale(ByRef request As SaleRequest) As Boolean
            Dim req As BrinoRel.DTO.ITransactionRequest = request.ToDotNetTransaction
            PPIntegration.Sale(req)
            request = req.ToCOMTransaction
            Return req.Response.ResultStatus
        End Function

        Public Function SaleReturn(ByRef request As SaleReturnRequest) As Boolean
            Dim req As BrinoRel.DTO.ITransactionRequest = request.ToDotNetTransaction
            PPIntegration.SaleReturn(req)
            request = req.ToCOMTransaction
            Return req.Response.ResultStatus
        End Function

        Public Function Debit(ByRef request As DebitRequest) As Boolean
            Dim req As BrinoRel.DTO.ITransactionRequest = request.ToDotNetTransaction
            PPIntegration.Debit(req)
            request = req.ToCOMTransaction
            Return req.Response.ResultStatus
        End Function

        Public Function DebitReturn(ByRef request As DebitReturnRequest) As Boolean
            Dim req As BrinoRel.DTO.ITransactionRequest = request.ToDotNetTransaction
            PPIntegration.DebitReturn(req)
            request = req.ToCOMTransaction
            Return req.Response.ResultStatus
        End Function

        Public Function Void(ByRef request As VoidRequest) As Boolean
            Dim req As BrinoRel.DTO.ITransactionRequest = request.ToDotNetTransaction
            PPIntegration.Void(req)
            request = req.ToCOMTransaction
            Return req.Response.ResultStatus
        End Function

        ''' <summary>
        ''' CheckStatus, like SaleReturn, Debit, DebitReturn and Void above, differs from Sale only
        ''' in which inner method it calls.
        ''' </summary>
        Public Function CheckStatus(ByRef request As CheckStatusRequest) As Boolean
            Dim req As BrinoRel.DTO.ITransactionRequest = request.ToDotNetTransaction
            PPIntegration.CheckStatus(req)
            request = req.ToCOMTransaction
            Return req.Response.ResultStatus
        End Function

        ''' <summary>
        ''' Under Option Compare Text a Nothing string equals String.Empty, so Setup runs both when
        ''' Setupparams is empty and when it is Nothing. If an instance already exists, the settings
        ''' passed here are used only for that check.
        ''' </summary>
        Public Sub Create(ByVal settings As Settings)
            GetInstance(settings)
            If settings.Setupparams = String.Empty Then
                PPIntegration.Setup(_settings)
            End If
        End Sub

        ''' <summary>
        ''' Builds the inner integration at most once per wrapper. A second Create with a different
        ''' Name reuses the first instance and does not refresh _settings.
        ''' </summary>
        Private Sub GetInstance(ByVal settings As [Settings])
            If PPIntegration Is Nothing Then
                ' This must come first: it fills _settings, and the next line reads _settings.Name
                ' from it.
                ConvertToNetSettings(settings)
                PPIntegration = BrinoRel.IntegrationProvider.getIntegration(_settings, _settings.Name)
            End If
        End Sub

        ''' <summary>
        ''' The inner call receives the converted list, and its results are read back from that same
        ''' list. VoidDeclined defaults to False and is forwarded unchanged.
        ''' </summary>
        Public Function ProcessPayments(ByRef processrequests As ProcessRequests, Optional ByVal VoidDeclined As Boolean = False) As Boolean
            Dim Requests As List(Of BrinoRel.DTO.ITransactionRequest) = processrequests.ToDotNetProcessRequests

            ' Assigning to the function name sets the Boolean return value while the statements
            ' after it still run.
            ProcessPayments = PPIntegration.ProcessPayments(Requests, VoidDeclined)

            processrequests = Requests.ToCOMProcessRequests

        End Function

        ''' <summary>
        ''' Unlike Create, this always runs Setup and always replaces _settings, whatever
        ''' Setupparams holds.
        ''' </summary>
        Public Sub Setup(ByVal Settings As [Settings])
            PPIntegration.Setup(ConvertToNetSettings(Settings))
        End Sub

        ''' <summary>
        ''' Fetches a fresh settings object by Name from the provider, then overwrites its
        ''' Setupparams with the COM settings' serialised value. The same object is stored in
        ''' _settings and returned.
        ''' </summary>
        Public Function ConvertToNetSettings(ByVal Settings As [Settings]) As BrinoRel.Messages.Settings
            _settings = BrinoRel.IntegrationProvider.GetSettings(Settings.Name)
            _settings.Setupparams = Settings.GetSettingsValue
            Return _settings
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean = False ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Only the flag changes here; no field is released or cleared.
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' Re-raising with Me as sender lets COM clients see this wrapper, not the inner .NET
        ''' object, as the event source.
        ''' </summary>
        Private Sub PPIntegration_Approved(sender As Object, e As BrinoRel.Messages.TransactionRequest) Handles PPIntegration.Approved
            RaiseEvent Approved(Me, e.ToCOMTransaction)
        End Sub

        Private Sub PPIntegration_Decline(sender As Object, e As BrinoRel.Messages.TransactionRequest) Handles PPIntegration.Decline
            RaiseEvent Decline(Me, e.ToCOMTransaction)
        End Sub

        Private Sub PPIntegration_ExportSetupParam(sender As Object, e As BrinoRel.ISettings) Handles PPIntegration.ExportSetupParam
            ' Keeps _settings in line with what the inner integration exported, so a later Create
            ' passes those values to Setup. DirectCast throws InvalidCastException if e is any
            ' other ISettings type.
            _settings = DirectCast(e, BrinoRel.Messages.Settings)
            RaiseEvent ExportSetupParam(Me, e.ToCOMSettings())
        End Sub

        ''' <summary>
        ''' Both payment-batch events convert the whole request list back to a COM ProcessRequests
        ''' before re-raising.
        ''' </summary>
        Private Sub PPIntegration_ProcessPaymentsFailed(sender As Object, e As List(Of BrinoRel.DTO.ITransactionRequest)) Handles PPIntegration.ProcessPaymentsFailed
            RaiseEvent ProcessPaymentsFailed(Me, e.ToCOMProcessRequests)
        End Sub

        Private Sub PPIntegration_ProcessPaymentsSuccess(sender As Object, e As List(Of BrinoRel.DTO.ITransactionRequest)) Handles PPIntegration.ProcessPaymentsSuccess
            RaiseEvent ProcessPaymentsSuccess(Me, e.ToCOMProcessRequests)
        End Sub

    End Class
End Namespace
