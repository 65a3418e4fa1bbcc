' Collects transaction request items for COM callers. Add takes any Object, and each read of Items
' returns a new VB Collection filled from the private list.
Imports System.Collections.Generic

Namespace LorbeVik
    <ComClass(ProcessRequests.ClassId, ProcessRequests.InterfaceId, ProcessRequests.EventsId)>
    Public Class ProcessRequests

        Public Const ClassId As String = "c3427b2c-878b-44c5-89ac-cde33ac6d9bd"
        Public Const InterfaceId As String = "985b3dc8-2d8c-49b6-ba1d-27c528f3dcaf"
        Public Const EventsId As String = "32245167-ec1f-4442-8075-804b6a942e84"

        Private _Items As New List(Of Object)
        Public ReadOnly Property Items() As Object
            Get
                Return GetCollectionItems()
            End Get
        End Property

        Public Sub Add(ByVal requestitem As Object)
            _Items.Add(requestitem)
        End Sub

        Private Function GetCollectionItems() As Collection
            Dim tcol As New Collection

            ' The typed loop variable casts each stored item to ITransactionRequest. An item of
            ' another type passes Add but throws InvalidCastException here, when Items is read.
            For Each tm As BrinoRel.DTO.ITransactionRequest In _Items
                tcol.Add(tm)
            Next 'tm 

            Return tcol

        End Function

    End Class
End Namespace
