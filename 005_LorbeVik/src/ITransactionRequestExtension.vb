' Request objects for sale, sale return, debit return and void transactions carry the cashier,
' total, references and source of a transaction through BrinoRel.DTO.ITransactionRequest, and hold
' the response that comes back. Each is exposed to COM. TransactionRequest is the only place the
' values are stored. Each of the four subclasses redeclares the same properties with Shadows and
' forwards every get and set to MyBase, so a value set through a subclass, the base class or the
' interface lands in one place. The response is kept in two fields, typed as ITransaction and as
' TransactionResponse, and both setters keep them in step.
Imports BrinoRel
Imports BrinoRel.DTO
Imports System.Xml.Serialization


Namespace LorbeVik

''' <summary>
''' The three GUIDs are the ComClass class, interface and event IDs. Each request class has its own
''' set, and COM clients bind to these values.
''' </summary>
<ComClass("1a83f58a-ca3d-481b-8440-4af8b4241185", "ca283647-7c3c-4462-90b4-c00ac07ec217", "bf2219fe-03d4-43bc-ad68-c9d2fa5c59f9")>
Public Class DebitReturnRequest
    Inherits TransactionRequest

    ''' <summary>
    ''' Each property is redeclared with Shadows so that it is a member of this class itself, which
    ''' is what ComClass exposes. Both accessors only read or write the base property, so a
    ''' base-typed reference sees the same value.
    ''' </summary>
    Public Shadows Property AmountTotal As String
        Get
            Return MyBase.AmountTotal
        End Get
        Set(ByVal value As String)
            MyBase.AmountTotal = value
        End Set
    End Property

    Public Shadows Property Cashier As String
        Get
            Return MyBase.Cashier
        End Get
        Set(ByVal value As String)
            MyBase.Cashier = value
        End Set
    End Property

    Public Shadows Property TransactionReference As String
        Get
            Return MyBase.TransactionReference
        End Get
        Set(ByVal value As String)
            MyBase.TransactionReference = value
        End Set
    End Property

    Public Shadows Property UniqueTransReferense As String
        Get
            Return MyBase.UniqueTransReferense
        End Get
        Set(ByVal value As String)
            MyBase.UniqueTransReferense = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this also sets ITransactionRequest.Response.
    ''' </summary>
    Public Shadows Property Response As TransactionResponse
        Get
            Return MyBase.Response
        End Get
        Set(ByVal value As TransactionResponse)
            ' This goes through the base setter, so the interface-typed field is updated too.
            ' Setting the response through an ITransactionRequest reference skips this property
            ' and reaches the base's private implementation instead.
            MyBase.Response = value
        End Set
    End Property

    Public Shadows Property Source As String
        Get
            Return MyBase.Source
        End Get
        Set(ByVal value As String)
            MyBase.Source = value
        End Set
    End Property

End Class
''' <summary>
''' Base of the request classes and the only place their values are stored.
''' </summary>
<ComClass()>
Public Class TransactionRequest
    Implements BrinoRel.DTO.ITransactionRequest

    ''' <summary>
    ''' Misc maps to no interface member and is not redeclared in the subclasses.
    ''' </summary>
    Public Property Misc As String
    Public Property AmountTotal As String Implements ITransactionRequest.AmountTotal
    Public Property Cashier As String Implements ITransactionRequest.Cashier
    Public Property TransactionReference As String Implements ITransactionRequest.TransactionReference
    Public Property UniqueTransReferense As String Implements ITransactionRequest.UniqueTransReferense
    ''' <summary>
    ''' Interface-typed copy of the response. It can hold any ITransaction, while _Response holds
    ''' the object only when it is a LorbeVik.TransactionResponse.
    ''' </summary>
    Private _ResponseNet As ITransaction
    ''' <summary>
    ''' This is private so it does not clash with the public Response of the narrower type. It is
    ''' reachable only through an ITransactionRequest reference.
    ''' </summary>
    Private Property ITransactionRequest_Response As ITransaction Implements ITransactionRequest.Response
        Get
            Return _ResponseNet
        End Get
        Set(ByVal value As ITransaction)
            _ResponseNet = value
            ' TryCast yields Nothing for any other ITransaction implementation. After such an
            ' object is set here, the public Response reads Nothing while the interface Response
            ' still returns the object. Setting Nothing clears both fields.
            _Response = TryCast(value, TransactionResponse)
        End Set
    End Property

    ''' <summary>
    ''' This writes both fields, so ITransactionRequest.Response reads the same response.
    ''' </summary>
    Public Property Response As TransactionResponse

        Get
            Return _Response
        End Get
        Set(ByVal value As TransactionResponse)
            _Response = value
            ' A TransactionResponse is always an ITransaction, so after this assignment both
            ' fields refer to the same object.
            _ResponseNet = value
        End Set
    End Property

    ''' <summary>
    ''' Narrow-typed backing field for the public Response; both setters write it.
    ''' </summary>
    Private _Response As LorbeVik.TransactionResponse
    ''' <summary>
    ''' Like the other string properties, this starts as Nothing. Nothing here checks its format or
    ''' content.
    ''' </summary>
    Public Property Source As String Implements ITransactionRequest.Source

End Class

''' <summary>
''' Same forwarding layer as DebitReturnRequest, with its own COM IDs. A SaleRequest used as a
''' TransactionRequest or ITransactionRequest reads the same values.
''' </summary>
<ComClass("9fc0f6ff-2b16-4520-b5df-6646cbffe508", "18e4ff88-0857-4f7f-98e6-f4696fdb0c75", "1983592f-45c6-45d8-818d-e51bad423f68")>
Public Class SaleRequest
    Inherits TransactionRequest

    Public Shadows Property AmountTotal As String
        Get
            Return MyBase.AmountTotal
        End Get
        Set(ByVal value As String)
            MyBase.AmountTotal = value
        End Set
    End Property

    Public Shadows Property Cashier As String
        Get
            Return MyBase.Cashier
        End Get
        Set(ByVal value As String)
            MyBase.Cashier = value
        End Set
    End Property

    Public Shadows Property TransactionReference As String
        Get
            Return MyBase.TransactionReference
        End Get
        Set(ByVal value As String)
            MyBase.TransactionReference = value
        End Set
    End Property

    Public Shadows Property UniqueTransReferense As String
        Get
            Return MyBase.UniqueTransReferense
        End Get
        Set(ByVal value As String)
            MyBase.UniqueTransReferense = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the base setter, which also keeps the interface-typed response in step.
    ''' </summary>
    Public Shadows Property Response As TransactionResponse
        Get
            Return MyBase.Response
        End Get
        Set(ByVal value As TransactionResponse)
            MyBase.Response = value
        End Set
    End Property

    Public Shadows Property Source As String
        Get
            Return MyBase.Source
        End Get
        Set(ByVal value As String)
            MyBase.Source = value
        End Set
    End Property

End Class
''' <summary>
''' Same forwarding layer under separate COM IDs. The kind of transaction is carried only by the
''' type, since no property here differs from the base.
''' </summary>
<ComClass("9fcb909d-7775-4b8e-8274-b181a3be3d46", "01740488-b51d-4680-a4a6-095331de9f50", "42563613-e1e7-4e81-a3ec-5e4b89cee619")>
Public Class SaleReturnRequest
    Inherits TransactionRequest

    Public Shadows Property AmountTotal As String
        Get
            Return MyBase.AmountTotal
        End Get
        Set(ByVal value As String)
            MyBase.AmountTotal = value
        End Set
    End Property

    Public Shadows Property Cashier As String
        Get
            Return MyBase.Cashier
        End Get
        Set(ByVal value As String)
            MyBase.Cashier = value
        End Set
    End Property

    Public Shadows Property TransactionReference As String
        Get
            Return MyBase.TransactionReference
        End Get
        Set(ByVal value As String)
            MyBase.TransactionReference = value
        End Set
    End Property

    Public Shadows Property UniqueTransReferense As String
        Get
            Return MyBase.UniqueTransReferense
        End Get
        Set(ByVal value As String)
            MyBase.UniqueTransReferense = value
        End Set
    End Property

    Public Shadows Property Response As TransactionResponse
        Get
            Return MyBase.Response
        End Get
        Set(ByVal value As TransactionResponse)
            MyBase.Response = value
        End Set
    End Property

    Public Shadows Property Source As String
        Get
            Return MyBase.Source
        End Get
        Set(ByVal value As String)
            MyBase.Source = value
        End Set
    End Property

End Class

''' <summary>
''' The amounts and references here are plain strings and are not parsed, so any format a caller
''' sets is passed on unchanged.
''' </summary>
<ComClass("de974b04-61b6-4913-a096-e30b534df13c", "7ff98370-a1a4-4c42-90fa-eac62c7d91fc", "1e013037-46d4-4e8c-9bcc-6db2f91bee9b")>
Public Class VoidRequest
    Inherits TransactionRequest

    Public Shadows Property AmountTotal As String
        Get
            Return MyBase.AmountTotal
        End Get
        Set(ByVal value As String)
            MyBase.AmountTotal = value
        End Set
    End Property

    Public Shadows Property Cashier As String
        Get
            Return MyBase.Cashier
        End Get
        Set(ByVal value As String)
            MyBase.Cashier = value
        End Set
    End Property

    Public Shadows Property TransactionReference As String
        Get
            Return MyBase.TransactionReference
        End Get
        Set(ByVal value As String)
            MyBase.TransactionReference = value
        End Set
    End Property

    Public Shadows Property UniqueTransReferense As String
        Get
            Return MyBase.UniqueTransReferense
        End Get
        Set(ByVal value As String)
            MyBase.UniqueTransReferense = value
        End Set
    End Property

    Public Shadows Property Response As TransactionResponse
        Get
            Return MyBase.Response
        End Get
        Set(ByVal value As TransactionResponse)
            MyBase.Response = value
        End Set
    End Property

    Public Shadows Property Source As String
        Get
            Return MyBase.Source
        End Get
        Set(ByVal value As String)
            MyBase.Source = value
        End Set
    End Property

End Class

End Namespace
