Namespace Validation
    ''' <summary>
    ''' The result of Integration.ValidateTransaction: the flag plus the broken-rule messages.
    ''' </summary>
    Public Class ValidationData
        Public Property Valid As Boolean
        Public Property BrokenRules As IEnumerable(Of String)
    End Class
End Namespace
