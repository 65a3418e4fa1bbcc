' Defines a validator that gives a pass/fail check for an entity and, separately, its broken rules
' as strings.
Namespace Validation
    Public Interface IValidator(Of T)
        Function isValid(entity As T) As Boolean
        Function BrokenRules(entity As T) As IEnumerable(Of String)
    End Interface
End Namespace
