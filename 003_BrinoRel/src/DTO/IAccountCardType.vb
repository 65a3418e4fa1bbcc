Namespace DTO
    ''' <summary>
    ''' One read-only code string per property, eleven in all. Extensions.ToCOMAccountCardTypes
    ''' copies each by name, so a property added here needs a matching line there.
    ''' </summary>
    Public Interface IAccountCardType
        ReadOnly Property AX As String
        ReadOnly Property CK As String
        ReadOnly Property cp As String
        ReadOnly Property CU As String
        ReadOnly Property DC As String
        ReadOnly Property DN As String
        ReadOnly Property GC As String
        ReadOnly Property JC As String
        ReadOnly Property MC As String
        ReadOnly Property VS As String
        ReadOnly Property XX As String
    End Interface
End Namespace
