' Lets an object validate itself with a supplied validator and return the broken rules through the
' ByRef parameter.
Namespace Validation
    Public Interface IValidatable(Of T)
        Function Validate(validator As IValidator(Of T), ByRef BrokenRules As IEnumerable(Of String)) As Boolean
    End Interface
End Namespace
