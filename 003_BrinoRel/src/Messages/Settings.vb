Namespace Messages
    ''' <summary>
    ''' Holds the three ISettings values. GetSettings returns integration-specific subclasses of it,
    ''' and Program and the tests fill Setupparams afterward.
    ''' </summary>
    Public Class Settings
        Implements ISettings

        Public Property Name As String Implements ISettings.Name
        Public Property ProviderDescription As String Implements ISettings.ProviderDescription
        Public Property Setupparams As String Implements ISettings.Setupparams
    End Class
End Namespace
