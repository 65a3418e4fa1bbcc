''' <summary>
''' Adds no members; it gives the ElvoTra integration its own Messages.Settings type.
''' </summary>
Public Class EVTEZOElvoTraIntegrationSettings
    Inherits Messages.Settings

End Class
