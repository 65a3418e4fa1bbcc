' Converts payment results from three sources into the shared TransactionResponse: the cipeinet
' ResultsFields used by EVTEZOChargeItProIntegration, a 360Payments response and an ElvoTra
' response. For the 360Payments response it also builds the receipt text, using an EMV layout when
' an AID is present and a swiped layout otherwise. Both of those responses go through the same
' card and transaction type mappings, while ElvoTra keeps its own receipt. ToVoidRequest and
' CopyTransactionRequest turn an existing request into a void of it, as VoidTransactions does
' after a declined batch.
Imports _360Payments
Imports BrinoRel.DTO
Imports BrinoRel.Messages
Imports cipeinet

Namespace Extensions
Friend Module Extensions

    <System.Runtime.CompilerServices.Extension>
    Function ToTransactionResponse(ResultsFields As ResultsFields, ApprovedAmount As String) As TransactionResponse
        Dim t As New TransactionResponse
        With ResultsFields
            t.UniqueTransID = .UniqueTransID
            t.AccountCardType = .AccountCardType
            t.ApprovalNumberResult = .ApprovalNumberResult
            t.BillingName = .BillingName
            t.MaskedAccount = .MaskedAccount
            t.TransactionType = .TransactionType
            t.ResultStatus = .ResultStatus
            t.Receipt = .Receipt
            t.ApprovedAmount = ApprovedAmount
        End With
        Return t
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function ToTransactionResponse(ResultsFields As _360Payments.Messages.TransactionResponse) As TransactionResponse
        Dim t As New TransactionResponse
        With ResultsFields
            t.UniqueTransID = .RefID
            t.AccountCardType = Convert360CardTypeToEVTEZO(.CardType)
            t.ApprovalNumberResult = .AuthCode
            t.BillingName = .Name
            t.MaskedAccount = StrDup(12, "*") & .Last4
            t.TransactionType = Convert360TransactionTypeToEVTEZO(.TransType)
            t.ResultStatus = .ResultCode = "Approved"
            t.Receipt = CreateReceipt(ResultsFields)
            t.ApprovedAmount = .AmountString
        End With
        Return t
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function ToTransactionResponse(Response As ElvoTra.Messages.TransactionResponse) As TransactionResponse
        Dim t As New TransactionResponse
        With Response
            t.UniqueTransID = .transactionId
            t.AccountCardType = Convert360CardTypeToEVTEZO(.cardType)
            t.ApprovalNumberResult = .approvalCode
            t.BillingName = .cardHolder
            t.MaskedAccount = StrDup(12, "*") & .lastFourDigits
            t.TransactionType = Convert360TransactionTypeToEVTEZO(.operationType)
            t.ResultStatus = .status = "APPROVED"
            t.Receipt = .receipt
            t.ApprovedAmount = (.amountInCents / 100).ToString("0.00")
        End With
        Return t
    End Function

    ''' <summary>
    ''' The EMV AID picks the layout: an empty or Nothing AID gives the swiped receipt.
    ''' </summary>
    Private Function CreateReceipt(ResultsFields As _360Payments.Messages.TransactionResponse) As String
        If String.IsNullOrEmpty(ResultsFields.EMV_AID) Then
            Return CreateSwipedReceipt(ResultsFields)
        Else
            Return CreateEMVReceipt(ResultsFields)
        End If
    End Function

    ''' <summary>
    ''' Known 360Payments card names map to EVTEZO360PaymentsAccountCardTypes codes; any other
    ''' value, including an ElvoTra card type that matches none of them, is returned unchanged.
    ''' </summary>
    Private Function Convert360CardTypeToEVTEZO(ByVal cardType As String)
        Dim cardTypes As New EVTEZO360PaymentsAccountCardTypes
        Select Case cardType
            Case "Visa"
                Return cardTypes.VS
            Case "MasterCard"
                Return cardTypes.MC
            Case "Discover"
                Return cardTypes.DC
            Case "Amex"
                Return cardTypes.AX
            Case "JCB"
                Return cardTypes.JC
            Case "DinersClub"
                Return cardTypes.DN
            Case Else
                Return cardType
        End Select
    End Function

    ''' <summary>
    ''' Matching uses the lower-cased value, so "Sale" and "SALE" both give "CreditSale", while
    ''' unmatched values keep their original casing. A Nothing value throws, because ToLower is
    ''' called on it.
    ''' </summary>
    Private Function Convert360TransactionTypeToEVTEZO(ByVal transactionType As String)
        Select Case transactionType.ToLower
            Case "sale"
                Return "CreditSale"
            Case "refund"
                Return "CreditReturn"
            Case "void"
                Return "Void"
            Case Else
                Return transactionType
        End Select
    End Function


    ''' <summary>
    ''' Builds a fixed-width text receipt in which each label is followed by spaces so the values
    ''' line up. For example, "Date:" (5 characters) plus 8 spaces and "Transaction:" (12) plus 1
    ''' both put the value after 13 characters. It ends with the agreement text, the signature line,
    ''' the cardholder name and the result code.
    ''' </summary>
    Private Function CreateSwipedReceipt(ResultsFields As _360Payments.Messages.TransactionResponse)
        Dim s As String = ""
        With ResultsFields
            s += "Transaction:" & StrDup(1, " "c) & .RefID & vbCrLf
            s += "Date:" & StrDup(8, " "c) & .TransactionDate & vbCrLf
            s += "Type:" & StrDup(8, " "c) & .TransType & vbCrLf & vbCrLf
            s += "TOTAL: " & StrDup(20, " "c) & .AmountString & vbCrLf & vbCrLf
            s += "Card:" & StrDup(8, " "c) & .CardType & vbCrLf
            s += "Account:" & StrDup(4, " "c) & StrDup(12, "*") & .Last4 & vbCrLf
            s += "Entry:" & StrDup(7, " "c) & .EntryMethod & vbCrLf
            s += "Approval:" & StrDup(4, " "c) & .AuthCode & vbCrLf
            s += vbCrLf
            s += "   I AGREE TO PAY ABOVE" & vbCrLf
            s += "   TOTAL AMOUNT ACCORDING" & vbCrLf
            s += "   TO CARD ISSUER AGREEMENT" & vbCrLf & vbCrLf
            s += "X_______________________________" & vbCrLf
            s += .Name & vbCrLf & StrDup(15, " ") & .ResultCode
        End With
        Return s
    End Function

    ''' <summary>
    ''' Uses the swiped layout plus an AID line; the TVR, TSI, ARC and ATC lines appear only when
    ''' those values are non-empty.
    ''' </summary>
    Private Function CreateEMVReceipt(ResultsFields As _360Payments.Messages.TransactionResponse)
        Dim s As String = ""
        With ResultsFields
            s += "Transaction:" & StrDup(1, " "c) & .RefID & vbCrLf
            s += "Date:" & StrDup(8, " "c) & .TransactionDate & vbCrLf
            s += "Type:" & StrDup(8, " "c) & .TransType & vbCrLf & vbCrLf
            s += "TOTAL: " & StrDup(20, " "c) & .AmountString & vbCrLf & vbCrLf
            s += "Card:" & StrDup(8, " "c) & .CardType & vbCrLf
            s += "Account:" & StrDup(4, " "c) & StrDup(12, "*") & .Last4 & vbCrLf
            s += "Entry:" & StrDup(7, " "c) & .EntryMethod & vbCrLf
            s += "Approval:" & StrDup(4, " "c) & .AuthCode & vbCrLf
            s += "AID:" & StrDup(9, " "c) & .EMV_AID & vbCrLf

            If Not String.IsNullOrEmpty(ResultsFields.EMV_TVR) Then
                s += "TVR:" & StrDup(9, " "c) & .EMV_TVR & vbCrLf
            End If

            If Not String.IsNullOrEmpty(ResultsFields.EMV_TSI) Then
                s += "TSI:" & StrDup(9, " "c) & .EMV_TSI & vbCrLf
            End If

            If Not String.IsNullOrEmpty(ResultsFields.EMV_ARC) Then
                s += "ARC:" & StrDup(9, " "c) & .EMV_ARC & vbCrLf
            End If

            If Not String.IsNullOrEmpty(ResultsFields.EMV_ATC) Then
                s += "ATC:" & StrDup(9, " "c) & .EMV_ATC & vbCrLf
            End If

            s += vbCrLf
            s += "   I AGREE TO PAY ABOVE" & vbCrLf
            s += "   TOTAL AMOUNT ACCORDING" & vbCrLf
            s += "   TO CARD ISSUER AGREEMENT" & vbCrLf & vbCrLf
            s += "X_______________________________" & vbCrLf
            s += .Name & vbCrLf & StrDup(15, " ") & .ResultCode
        End With
        Return s
    End Function
    <System.Runtime.CompilerServices.Extension>
    Public Function ToVoidRequest(t As ITransactionRequest) As VoidRequest
        Dim r As New VoidRequest
        CopyTransactionRequest(t, r)
        If r.UniqueTransReferense = String.Empty Then
            r.UniqueTransReferense = t.Response.UniqueTransID
        Else
            r.UniqueTransReferense = t.UniqueTransReferense
        End If
        Return r
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Sub CopyTransactionRequest(source As ITransactionRequest, ByRef dest As ITransactionRequest)
        With dest
            .AmountTotal = source.AmountTotal
            .Cashier = source.Cashier
            .TransactionReference = source.TransactionReference
            .UniqueTransReferense = source.UniqueTransReferense
            .Response = source.Response
            .Source = source.Source
        End With
    End Sub

    <System.Runtime.CompilerServices.Extension>
    Public Function CreateTransactionRequest(t As ITransactionRequest) As ITransactionRequest
        If TypeOf t Is SaleRequest Then
            Return New SaleRequest
        ElseIf TypeOf t Is SaleReturnRequest Then
            Return New SaleReturnRequest
        ElseIf TypeOf t Is DebitRequest Then
            Return New DebitRequest
        ElseIf TypeOf t Is DebitReturnRequest Then
            Return New DebitReturnRequest
        ElseIf TypeOf t Is VoidRequest Then
            Return New VoidRequest
        Else
            Throw New Exception("Invalid transaction type.")
        End If
    End Function

End Module
End Namespace
