' Declares two COM request classes derived from TransactionRequest, one for status checks and one
' for debits. Each redeclares the base request's fields as Shadows properties that only forward to
' MyBase. This keeps them declared on the derived class itself, whose own members ComClass
' exposes. Because storage stays in the base class, code holding either a base or a derived
' reference reads and writes the same values. CheckStatusRequest also adds a TransactionDate of
' its own.
Namespace LorbeVik
    ''' <summary>
    ''' The class, interface and events GUIDs are passed to ComClass directly as literals rather
    ''' than through constants.
    ''' </summary>
    <ComClass("0c69d5e2-b726-4cff-ae73-a589fb264541", "80f16457-83a8-4c2c-8082-b70e36764772", "38957542-dcba-498a-85bb-9892c799963f")>
    Public Class CheckStatusRequest
        Inherits TransactionRequest

        ''' <summary>
        ''' This auto-property stores its value in the derived class, so a reference typed as the
        ''' base TransactionRequest cannot reach it.
        ''' </summary>
        Public Property [TransactionDate]() As String

        ''' <summary>
        ''' Shadows hides the base member by name rather than overriding it, so a call through a
        ''' base-typed reference binds to the base property. Since the getter and setter forward to
        ''' MyBase, both paths still reach the same value.
        ''' </summary>
        Public Shadows Property AmountTotal() As String
            Get
                Return MyBase.AmountTotal
            End Get
            Set(value As String)
                MyBase.AmountTotal = value
            End Set
        End Property

        Public Shadows Property Cashier() As String
            Get
                Return MyBase.Cashier
            End Get
            Set(value As String)
                MyBase.Cashier = value
            End Set
        End Property

        Public Shadows Property TransactionReference() As String
            Get
                Return MyBase.TransactionReference
            End Get
            Set(value As String)
                MyBase.TransactionReference = value
            End Set
        End Property

        Public Shadows Property UniqueTransReferense() As String
            Get
                Return MyBase.UniqueTransReferense
            End Get
            Set(value As String)
                MyBase.UniqueTransReferense = value
            End Set
        End Property

        ''' <summary>
        ''' Response is where Integration reads ResultStatus after a call, so through this class it
        ''' is both sent and filled in.
        ''' </summary>
        Public Shadows Property Response() As TransactionResponse
            Get
                Return MyBase.Response
            End Get
            Set(value As TransactionResponse)
                MyBase.Response = value
            End Set
        End Property

        Public Shadows Property Source() As String
            Get
                Return MyBase.Source
            End Get
            Set(value As String)
                MyBase.Source = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Same forwarding layout as CheckStatusRequest but without a TransactionDate; its GUIDs are
    ''' again given as literals.
    ''' </summary>
    <ComClass("af3a2ff0-9ff2-4da1-a4ee-683f8e5f322c", "10cad584-1834-4a40-a57f-29a34156ee58", "02a52d50-b593-4cf5-9135-0937e832038f")>
    Public Class DebitRequest
        Inherits TransactionRequest

        Public Shadows Property AmountTotal() As String
            Get
                Return MyBase.AmountTotal
            End Get
            Set(value As String)
                MyBase.AmountTotal = value
            End Set
        End Property

        Public Shadows Property Cashier() As String
            Get
                Return MyBase.Cashier
            End Get
            Set(value As String)
                MyBase.Cashier = value
            End Set
        End Property

        Public Shadows Property TransactionReference() As String
            Get
                Return MyBase.TransactionReference
            End Get
            Set(value As String)
                MyBase.TransactionReference = value
            End Set
        End Property

        Public Shadows Property UniqueTransReferense() As String
            Get
                Return MyBase.UniqueTransReferense
            End Get
            Set(value As String)
                MyBase.UniqueTransReferense = value
            End Set
        End Property

        Public Shadows Property Response() As TransactionResponse
            Get
                Return MyBase.Response
            End Get
            Set(value As TransactionResponse)
                MyBase.Response = value
            End Set
        End Property

        Public Shadows Property Source() As String
            Get
                Return MyBase.Source
            End Get
            Set(value As String)
                MyBase.Source = value
            End Set
        End Property

    End Class
End Namespace
