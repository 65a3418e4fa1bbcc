Imports BrinoRel

Namespace LorbeVik
''' <summary>
''' Setupparams is passed through as one unparsed string.
''' </summary>
<ComClass("319cdc36-4f56-4448-8c17-ac77958bc45f", "87f0d71a-a6f1-44ee-a4b7-928f12d3f44e", "31edbb9d-21e6-4eb5-a912-ea927fa2f333")>
Public Class Settings
    Implements ISettings

    ''' <summary>
    ''' Name and ProviderDescription are stored as assigned, with no checks, and GetSettingsValue
    ''' does not read them.
    ''' </summary>
    Public Property Name As String Implements ISettings.Name
    Public Property ProviderDescription As String Implements ISettings.ProviderDescription
    Public Property Setupparams As String Implements ISettings.Setupparams

    ''' <summary>
    ''' Returns Setupparams exactly as held, so the result is Nothing until that property has been
    ''' assigned.
    ''' </summary>
    Public Function GetSettingsValue() As String
        Return Setupparams
    End Function

End Class


End Namespace
