' Builds a Mellanix qualify-amount request from an ElbeRix vehicle, applicant and account id, then
' hands it to a Mellanix transaction processor to show the application form.
Imports Mellanix.Requests
Imports Mellanix.Services
<ComClass()>
Public Class Integration
    Private _advangewonProcessor As TransactionProcessor
    Private _applRequest As ApplicationQualifyAmountRequest

    Public Sub StartIntegration(vehicle As Vehicle, applicant As Applicant, accountid As String)
        ' Each call replaces the processor and request kept from any earlier call.
        _advangewonProcessor = New TransactionProcessor
        _applRequest = New ApplicationQualifyAmountRequest(ToMellanixVehicle(vehicle), ToMellanixApplicant(applicant), accountid)

        _advangewonProcessor.ShowApplicationForm(_applRequest)
    End Sub

End Class
