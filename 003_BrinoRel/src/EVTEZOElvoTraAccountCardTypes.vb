''' <summary>
''' Implements DTO.IAccountCardType with fixed values: each read-only property returns a string
''' equal to its own name, including the lowercase cp. Nothing is computed or stored, so every
''' instance gives the same results and instances are interchangeable. Any new member added to the
''' interface needs a matching property here for the class to compile, and the string it returns is
''' whatever callers will see for that member.
''' </summary>
Public Class EVTEZOElvoTraAccountCardTypes
    Implements DTO.IAccountCardType


    Public ReadOnly Property AX() As String Implements DTO.IAccountCardType.AX
        Get
            Return "AX"
        End Get
    End Property

    Public ReadOnly Property CK() As String Implements DTO.IAccountCardType.CK
        Get
            Return "CK"
        End Get
    End Property

    Public ReadOnly Property cp() As String Implements DTO.IAccountCardType.cp
        Get
            Return "cp"
        End Get
    End Property

    Public ReadOnly Property CU() As String Implements DTO.IAccountCardType.CU
        Get
            Return "CU"
        End Get
    End Property

    Public ReadOnly Property DC() As String Implements DTO.IAccountCardType.DC
        Get
            Return "DC"
        End Get
    End Property

    Public ReadOnly Property DN() As String Implements DTO.IAccountCardType.DN
        Get
            Return "DN"
        End Get
    End Property

    Public ReadOnly Property GC() As String Implements DTO.IAccountCardType.GC
        Get
            Return "GC"
        End Get
    End Property

    Public ReadOnly Property JC() As String Implements DTO.IAccountCardType.JC
        Get
            Return "JC"
        End Get
    End Property

    Public ReadOnly Property MC() As String Implements DTO.IAccountCardType.MC
        Get
            Return "MC"
        End Get
    End Property

    Public ReadOnly Property VS() As String Implements DTO.IAccountCardType.VS
        Get
            Return "VS"
        End Get
    End Property

    Public ReadOnly Property XX() As String Implements DTO.IAccountCardType.XX
        Get
            Return "XX"
        End Get
    End Property
End Class
