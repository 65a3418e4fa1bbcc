''' <summary>
''' Finds an integration by the name the host gives: "360Payments", "ChargeItPro" or "ElvoTra".
''' </summary>
Public Module IntegrationProvider

    ''' <summary>
    ''' The settings are of the integration's own class, which its factory and constructor expect.
    ''' </summary>
    Public Function GetSettings(ByVal name As String) As Messages.Settings
        Dim settings As Messages.Settings
        ' The three names here must match those in getIntegration, because each branch's settings
        ' class is what the same-named factory expects; change both Select Cases together.
        Select Case name
            Case "360Payments"
                settings = New EVTEZO360PaymentsIntegrationSettings With {.ProviderDescription = "360Payments card gateway"}
            Case "ChargeItPro"
                settings = New EVTEZOChargeItProIntegrationSettings With {.ProviderDescription = "ChargeItPro card terminal"}
            Case "ElvoTra"
                settings = New EVTEZOElvoTraIntegrationSettings With {.ProviderDescription = "ElvoTra pay page"}
            Case Else
                ' Both lookups build the error through UnknownIntegration, so an unknown name is
                ' reported the same way, with the name in the message.
                Throw UnknownIntegration(name)
        End Select
        ' Name is set after the Select, so every branch records the name it was looked up by.
        settings.Name = name
        Return settings
    End Function

    Public Function getIntegration(ByVal settings As Messages.Settings, ByVal name As String) As Integration
        Dim factory As IIntegrationFactory
        Select Case name
            Case "360Payments"
                factory = New EVTEZO360PaymentsIntegrationFactory
            Case "ChargeItPro"
                factory = New EVTEZOChargeItProIntegrationFactory
            Case "ElvoTra"
                factory = New EVTEZOElvoTraIntegrationFactory
            Case Else
                Throw UnknownIntegration(name)
        End Select
        ' Settings may be Nothing here. The tests build ChargeItPro with Nothing and expect the
        ' later sale, not this call, to fail with ApplicationException 0001.
        Return factory.CreateIntegration(settings)
    End Function

    Private Function UnknownIntegration(ByVal name As String) As Exception
        Return New ArgumentException("Unknown integration: " & name)
    End Function
End Module
