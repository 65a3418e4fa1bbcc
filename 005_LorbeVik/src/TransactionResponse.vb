' Holds the result of one transaction, implementing BrinoRel.DTO.ITransaction with plain
' auto-properties: card type, approval number, masked account, receipt text, approved amount and a
' success flag. TransactionRequest.Response holds an instance of it.
Imports System.Xml.Serialization
Imports BrinoRel
Imports BrinoRel.DTO


Namespace LorbeVik
<ComClass("48b872b1-5c07-4ccf-810b-e71cb3ba9712", "0378dae6-b746-412c-b0cf-2cc6a3278e8d", "f690057d-5fc5-469c-b22f-71af5bccdb95")>
Public Class TransactionResponse
    Implements BrinoRel.DTO.ITransaction

    Public Property AccountCardType As String Implements ITransaction.AccountCardType
    Public Property ApprovalNumberResult As String Implements ITransaction.ApprovalNumberResult
    Public Property BillingName As String Implements ITransaction.BillingName
    Public Property MaskedAccount As String Implements ITransaction.MaskedAccount
    Public Property TransactionType As String Implements ITransaction.TransactionType
    Public Property UniqueTransID As String Implements ITransaction.UniqueTransID
    Public Property ResultStatus As Boolean Implements ITransaction.ResultStatus

    ''' <summary>
    ''' A public parameterless constructor, which COM needs to create the class. Every string starts
    ''' as Nothing and ResultStatus starts as False.
    ''' </summary>
    Public Sub New()
    End Sub


    Public Property Receipt As String Implements ITransaction.Receipt


    Public Property ApprovedAmount As String Implements ITransaction.ApprovedAmount
End Class

End Namespace
