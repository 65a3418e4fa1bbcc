''' <summary>
''' Adds no members to Settings; its type marks settings meant for this integration.
''' </summary>
Public Class EVTEZOChargeItProIntegrationSettings
    Inherits Messages.Settings

End Class
