Imports Mellanix.Core
Module Extensions

    ''' <summary>
    ''' Unqualified Vehicle and Applicant mean the ElbeRix classes, hence the full Mellanix names.
    ''' Only these fields are copied; a Nothing argument throws.
    ''' </summary>
    Public Function ToMellanixVehicle(_vehicle As Vehicle) As Mellanix.Core.Vehicle
        Dim result As New Mellanix.Core.Vehicle
        With _vehicle
            result.year = .year
            result.mileage = .mileage
            result.vin = .vin
        End With
        Return result
    End Function

    Public Function ToMellanixApplicant(_applicant As Applicant) As Mellanix.Core.Applicant
        Dim result As New Mellanix.Core.Applicant
        With _applicant
            result.firstName = .firstName
            result.lastName = .lastName
            result.phone = .phone
            result.email = .email
            result.amountRequested = .amountRequested
        End With
        Return result
    End Function

End Module
