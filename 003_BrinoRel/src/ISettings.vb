''' <summary>
''' What the host passes to an integration: the integration's name, a description, and its setup
''' parameters as one string.
''' </summary>
Public Interface ISettings
    Property Name As String
    Property ProviderDescription As String
    Property Setupparams As String
End Interface
