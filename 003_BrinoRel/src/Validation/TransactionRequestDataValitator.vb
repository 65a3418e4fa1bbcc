Namespace Validation
    ''' <summary>
    ''' The amount of a sale, return or debit must be a number above zero.
    ''' </summary>
    Public Class TransactionRequestDataValitator
        Implements IValidator(Of DTO.ITransactionRequest)

        ''' <summary>
        ''' Valid exactly when BrokenRules is empty, so the two answers cannot disagree for one
        ''' request.
        ''' </summary>
        Public Function isValid(entity As DTO.ITransactionRequest) As Boolean Implements IValidator(Of DTO.ITransactionRequest).isValid
            Return Not BrokenRules(entity).Any()
        End Function

        Public Function BrokenRules(entity As DTO.ITransactionRequest) As IEnumerable(Of String) Implements IValidator(Of DTO.ITransactionRequest).BrokenRules
            Dim rules As New List(Of String)
            Dim amount As Decimal
            ' Both failures give the same single message: "ten" or Nothing does not parse, while
            ' "0" parses to 0 and fails the amount <= 0 test.
            If Not Decimal.TryParse(entity.AmountTotal, amount) OrElse amount <= 0 Then
                rules.Add("AmountTotal must be a number above zero.")
            End If
            Return rules
        End Function
    End Class
End Namespace
