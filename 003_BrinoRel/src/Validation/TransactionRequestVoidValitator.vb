Namespace Validation
    ''' <summary>
    ''' A void, or a status check, must name the transaction it is about.
    ''' </summary>
    Public Class TransactionRequestVoidValitator
        Implements IValidator(Of DTO.ITransactionRequest)

        ''' <summary>
        ''' Valid exactly when BrokenRules returns nothing.
        ''' </summary>
        Public Function isValid(entity As DTO.ITransactionRequest) As Boolean Implements IValidator(Of DTO.ITransactionRequest).isValid
            Return Not BrokenRules(entity).Any()
        End Function

        Public Function BrokenRules(entity As DTO.ITransactionRequest) As IEnumerable(Of String) Implements IValidator(Of DTO.ITransactionRequest).BrokenRules
            Dim rules As New List(Of String)
            ' Only the reference is checked, never the amount. A void with AmountTotal "10" and no
            ' reference still fails, and Nothing and "" both count as missing.
            If String.IsNullOrEmpty(entity.UniqueTransReferense) Then
                rules.Add("UniqueTransReferense must not be empty.")
            End If
            Return rules
        End Function
    End Class
End Namespace
