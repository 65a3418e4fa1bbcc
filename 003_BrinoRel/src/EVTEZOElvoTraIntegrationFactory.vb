''' <summary>
''' Builds an EVTEZOElvoTraIntegration behind IIntegrationFactory; the settings passed in must be an
''' EVTEZOElvoTraIntegrationSettings at runtime, because that is the constructor's parameter type.
''' </summary>
Public Class EVTEZOElvoTraIntegrationFactory
    Implements IIntegrationFactory

    Public Function CreateIntegration(Settings As Messages.Settings) As Integration Implements IIntegrationFactory.CreateIntegration
        Return New EVTEZOElvoTraIntegration(Settings)
    End Function
End Class
