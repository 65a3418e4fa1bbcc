Imports BrinoRel.DTO

Namespace LorbeVik
    ''' <summary>
    ''' Conversions between the COM classes the POS software uses and the payment library's own.
    ''' </summary>
    Module Extensions

        ''' <summary>
        ''' Picks the library request class that matches the COM request's runtime type, so
        ''' ToCOMTransaction can map it back to the same kind. An unlisted type throws before
        ''' anything is copied.
        ''' </summary>
        <Extension>
        Public Function ToDotNetTransaction(ByVal request As TransactionRequest) As ITransactionRequest
            Dim result As BrinoRel.Messages.TransactionRequest
            If TypeOf request Is SaleRequest Then
                result = New BrinoRel.Messages.SaleRequest
            ElseIf TypeOf request Is SaleReturnRequest Then
                result = New BrinoRel.Messages.SaleReturnRequest
            ElseIf TypeOf request Is DebitRequest Then
                result = New BrinoRel.Messages.DebitRequest
            ElseIf TypeOf request Is DebitReturnRequest Then
                result = New BrinoRel.Messages.DebitReturnRequest
            ElseIf TypeOf request Is VoidRequest Then
                result = New BrinoRel.Messages.VoidRequest
            ElseIf TypeOf request Is CheckStatusRequest Then
                ' CheckStatusRequest is the only kind with an extra field, so its date is set
                ' here; CopyTransactionRequest handles only the shared fields.
                result = New BrinoRel.Messages.CheckStatusRequest With {.TransactionDate = DirectCast(request, CheckStatusRequest).TransactionDate}
            Else
                Throw New Exception("Invalid transaction type.")
            End If
            CopyTransactionRequest(request, result)
            ' Response is assigned as it stands and is not converted. In the other direction,
            ' ToCOMResponse builds a new object instead.
            result.Response = request.Response
            Return result
        End Function

        ''' <summary>
        ''' The response is set through ITransactionRequest.Response, so that the COM Response and
        ''' the interface's hold the same copy.
        ''' </summary>
        <Extension>
        Public Function ToCOMTransaction(ByVal request As ITransactionRequest) As TransactionRequest
            Dim result As TransactionRequest
            If TypeOf request Is BrinoRel.Messages.SaleRequest Then
                result = New SaleRequest
            ElseIf TypeOf request Is BrinoRel.Messages.SaleReturnRequest Then
                result = New SaleReturnRequest
            ElseIf TypeOf request Is BrinoRel.Messages.DebitRequest Then
                result = New DebitRequest
            ElseIf TypeOf request Is BrinoRel.Messages.DebitReturnRequest Then
                result = New DebitReturnRequest
            ElseIf TypeOf request Is BrinoRel.Messages.VoidRequest Then
                result = New VoidRequest
            ElseIf TypeOf request Is BrinoRel.Messages.CheckStatusRequest Then
                result = New CheckStatusRequest With {.TransactionDate = DirectCast(request, BrinoRel.Messages.CheckStatusRequest).TransactionDate}
            Else
                Throw New Exception("Invalid transaction type.")
            End If
            CopyTransactionRequest(request, result)
            ' An unanswered request keeps Nothing. Calling ToCOMResponse on Nothing would fail at
            ' its first property read.
            If request.Response IsNot Nothing Then
                DirectCast(result, ITransactionRequest).Response = request.Response.ToCOMResponse
            End If
            Return result
        End Function

        <Extension>
        Public Function ToDotNetProcessRequests(ByVal processrequests As ProcessRequests) As List(Of ITransactionRequest)
            Dim result As New List(Of ITransactionRequest)
            ' Items are read as TransactionRequest, so an item of another type stops the
            ' conversion with an InvalidCastException. Order is kept, so index i of the result
            ' matches item i.
            For Each item As TransactionRequest In processrequests.Items
                result.Add(item.ToDotNetTransaction)
            Next
            Return result
        End Function

        <Extension>
        Public Function ToCOMProcessRequests(ByVal processrequests As List(Of ITransactionRequest)) As ProcessRequests
            ' Each request becomes a new COM object, so the returned ProcessRequests holds fresh
            ' objects, not the ones originally passed in by the host.
            Dim result As New ProcessRequests
            For Each item As ITransactionRequest In processrequests
                result.Add(item.ToCOMTransaction)
            Next
            Return result
        End Function

        <Extension>
        Public Function ToCOMAccountCardTypes(ByVal cardTypes As IAccountCardType) As AccountCardTypes
            ' Copies all eleven codes by name into a new COM object; the COM class must expose the
            ' same property names.
            Return New AccountCardTypes With {
                .AX = cardTypes.AX, .CK = cardTypes.CK, .cp = cardTypes.cp, .CU = cardTypes.CU,
                .DC = cardTypes.DC, .DN = cardTypes.DN, .GC = cardTypes.GC, .JC = cardTypes.JC,
                .MC = cardTypes.MC, .VS = cardTypes.VS, .XX = cardTypes.XX
            }
        End Function

        <Extension>
        Public Function ToCOMSettings(ByVal settings As BrinoRel.ISettings) As Settings
            ' Copies the three ISettings values into a new COM Settings.
            Return New Settings With {
                .Name = settings.Name,
                .ProviderDescription = settings.ProviderDescription,
                .Setupparams = settings.Setupparams
            }
        End Function

        <Extension>
        Private Function ToCOMResponse(ByVal response As ITransaction) As TransactionResponse
            ' Private, so only ToCOMTransaction calls it, and only when Response is set. Each of
            ' the nine ITransaction values goes into a new COM response.
            Return New TransactionResponse With {
                .AccountCardType = response.AccountCardType,
                .ApprovalNumberResult = response.ApprovalNumberResult,
                .BillingName = response.BillingName,
                .MaskedAccount = response.MaskedAccount,
                .TransactionType = response.TransactionType,
                .UniqueTransID = response.UniqueTransID,
                .ResultStatus = response.ResultStatus,
                .Receipt = response.Receipt,
                .ApprovedAmount = response.ApprovedAmount
            }
        End Function

        ''' <summary>
        ''' Copies the fields both kinds of request share, the response aside.
        ''' </summary>
        Private Sub CopyTransactionRequest(ByVal source As ITransactionRequest, ByVal dest As ITransactionRequest)
            ' Response is left to the callers, which treat it differently in each direction.
            ' TransactionDate is not shared and is set when the destination is created.
            dest.AmountTotal = source.AmountTotal
            dest.Cashier = source.Cashier
            dest.TransactionReference = source.TransactionReference
            dest.UniqueTransReferense = source.UniqueTransReferense
            dest.Source = source.Source
        End Sub

    End Module
End Namespace
