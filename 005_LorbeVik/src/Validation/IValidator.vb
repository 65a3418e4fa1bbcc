' Validator contract: isValid gives a pass or fail result for an entity, and BrokenRules lists the
' messages of the rules it fails.
Imports System.Collections.Generic

Namespace LorbeVik.Validation
    Public Interface IValidator(Of T)

        Function isValid(ByVal entity As T) As Boolean

        Function BrokenRules(ByVal entity As T) As IEnumerable(Of String)

    End Interface
End Namespace
