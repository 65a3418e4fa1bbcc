' Defines a COM-visible bag of eleven string properties, each a plain get/set over its own private
' field with no checks or conversion. Integration.PPIAccountCardTypes returns one of these, built
' from the wrapped integration's card types by the ToCOMAccountCardTypes extension.
Namespace LorbeVik

    ''' <summary>
    ''' ComClass makes the public properties below callable from COM clients through a generated
    ''' class interface.
    ''' </summary>
    <ComClass()>
    Public Class AccountCardTypes

        Public Const ClassId As String = "7b379f22-7a31-43d3-827c-153b2de9cd4c"
        Public Const InterfaceId As String = "d26f7ec5-67e2-4414-8f73-0e39f95ac06b"
        Public Const EventsId As String = "9e55082c-33b1-41e1-bdfe-b41ca275a22e"

        ''' <summary>
        ''' Every field starts as Nothing, so a property read before anything has set it returns
        ''' Nothing.
        ''' </summary>
        Private _Ax As String
        Private _CK As String
        Private _cp As String
        Private _CU As String
        Private _DC As String
        Private _DN As String
        Private _GC As String
        Private _JC As String
        Private _MC As String
        Private _VS As String
        Private _XX As String

        ''' <summary>
        ''' Property AX reads and writes _Ax; the differing case between property and field is
        ''' allowed because VB ignores case in names.
        ''' </summary>
        Property AX() As String
            Get
                Return _Ax
            End Get
            Set(value As String)
                _Ax = value
            End Set
        End Property
        Property CK() As String
            Get
                Return _CK
            End Get
            Set(value As String)
                _CK = value
            End Set
        End Property
        Property cp() As String
            Get
                Return _cp
            End Get
            Set(value As String)
                _cp = value
            End Set
        End Property
        Property CU() As String
            Get
                Return _CU
            End Get
            Set(value As String)
                _CU = value
            End Set
        End Property
        Property DC() As String
            Get
                Return _DC
            End Get
            Set(value As String)
                _DC = value
            End Set
        End Property
        Property DN() As String
            Get
                Return _DN
            End Get
            Set(value As String)
                _DN = value
            End Set
        End Property
        Property GC() As String
            Get
                Return _GC
            End Get
            Set(value As String)
                _GC = value
            End Set
        End Property
        Property JC() As String
            Get
                Return _JC
            End Get
            Set(value As String)
                _JC = value
            End Set
        End Property
        Property MC() As String
            Get
                Return _MC
            End Get
            Set(value As String)
                _MC = value
            End Set
        End Property
        Property VS() As String
            Get
                Return _VS
            End Get
            Set(value As String)
                _VS = value
            End Set
        End Property
        ''' <summary>
        ''' XX follows the same pattern as the others: the value passes through unchanged, and
        ''' setting Nothing is accepted.
        ''' </summary>
        Property XX() As String
            Get
                Return _XX
            End Get
            Set(value As String)
                _XX = value
            End Set
        End Property

    End Class

End Namespace
