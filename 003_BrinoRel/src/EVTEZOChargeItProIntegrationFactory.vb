Public Class EVTEZOChargeItProIntegrationFactory
    Implements IIntegrationFactory


    ''' <summary>
    ''' The settings must be a EVTEZOChargeItProIntegrationSettings. The implicit narrowing
    ''' conversion fails at run time for any other Settings type.
    ''' </summary>
    Public Function CreateIntegration(Settings As Messages.Settings) As Integration Implements IIntegrationFactory.CreateIntegration
        Return New EVTEZOChargeItProIntegration(Settings)
    End Function
End Class
