''' <summary>
''' Holds an applicant's name, phone, email and requested amount as strings in a COM-visible class;
''' StartIntegration passes it through ToMellanixApplicant, which copies all five values into a
''' Mellanix.Core.Applicant for the qualify-amount request.
''' </summary>
<ComClass()>
Public Class Applicant
    Private _email As String

    Private _firstName As String

    Private _lastName As String

    Private _phone As String

    Private _amountRequested As String

    Public Property firstName() As String
        Get
            Return _firstName
        End Get
        Set(ByVal value As String)
            _firstName = value
        End Set
    End Property

    Public Property email() As String
        Get
            Return _email
        End Get
        Set(ByVal value As String)
            _email = value
        End Set
    End Property

    Public Property lastName() As String
        Get
            Return _lastName
        End Get
        Set(ByVal value As String)
            _lastName = value
        End Set
    End Property

    Public Property phone() As String
        Get
            Return _phone
        End Get
        Set(ByVal value As String)
            _phone = value
        End Set
    End Property

    ''' <summary>
    ''' The amount is kept as text with no parsing or range check, so whatever string is set here
    ''' reaches the Mellanix applicant unchanged.
    ''' </summary>
    Public Property amountRequested() As String
        Get
            Return _amountRequested
        End Get
        Set(ByVal value As String)
            _amountRequested = value
        End Set
    End Property
End Class
