Imports System.Windows.Forms
Imports Xunit

Public Class IntegrationTests

    <Fact>
    Public Sub StartIntegrationOpensTheFormFilledFromVehicleAndApplicant()
        Dim vehicle As New Vehicle With {.year = "2019", .mileage = "42000", .vin = "1HGCM82633A004352"}
        Dim applicant As New Applicant With {.firstName = "Dana", .lastName = "Reyes", .phone = "555-0100", .email = "dana@example.com", .amountRequested = "12000"}
        Dim shown As New Dictionary(Of String, String)
        ' The handler is declared as Nothing first so that the lambda below can refer to itself
        ' when it calls RemoveHandler.
        Dim handler As EventHandler = Nothing
        ' Idle fires repeatedly while the message loop has nothing to do. The handler waits until
        ' an ApplicationForm is open, then unhooks itself so later idle ticks do nothing. It
        ' records every TextBox text by control name and closes the form before the assertions
        ' read the dictionary.
        handler = Sub(sender, e)
                      Dim form = Application.OpenForms.OfType(Of Mellanix.Forms.ApplicationForm)().FirstOrDefault()
                      If form Is Nothing Then Return
                      RemoveHandler Application.Idle, handler
                      ' Only the form's direct child controls are scanned. A TextBox nested in a
                      ' panel or group box would not be recorded, and its lookup below would throw
                      ' KeyNotFoundException.
                      For Each control As Control In form.Controls
                          If TypeOf control Is TextBox Then shown(control.Name) = control.Text
                      Next
                      form.Close()
                  End Sub
        ' The handler is hooked before the call because the form only appears inside
        ' StartIntegration.
        AddHandler Application.Idle, handler

        Call New Integration().StartIntegration(vehicle, applicant, "77")

        Assert.Equal("2019", shown("yearTextBox"))
        Assert.Equal("42000", shown("mileageTextBox"))
        Assert.Equal("1HGCM82633A004352", shown("vinTextBox"))
        Assert.Equal("Dana", shown("firstNameTextBox"))
        Assert.Equal("Reyes", shown("lastNameTextBox"))
        Assert.Equal("555-0100", shown("phoneTextBox"))
        Assert.Equal("dana@example.com", shown("emailTextBox"))
        Assert.Equal("12000", shown("amountRequestedTextBox"))
    End Sub
End Class
