' Contract for an object that checks itself with a supplied validator and returns broken rules
' through a ByRef sequence.
Imports System.Collections.Generic

Namespace LorbeVik.Validation
    Public Interface IValidatable(Of T)
        Function Validate(ByVal validator As IValidator(Of T), ByRef BrokenRules As IEnumerable(Of String)) As Boolean
    End Interface
End Namespace
