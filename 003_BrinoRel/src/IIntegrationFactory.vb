''' <summary>
''' Builds an Integration from settings. IntegrationProvider.getIntegration picks one factory per
''' integration name.
''' </summary>
Public Interface IIntegrationFactory
    Function CreateIntegration(Settings As Messages.Settings) As Integration
End Interface
