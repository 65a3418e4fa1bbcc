Imports LorbeVik
Imports Xunit

''' <summary>
''' Drives LorbeVik.Integration as the POS software does, on the 360Payments stand-in.
''' </summary>
Public Class IntegrationTests
    ''' <summary>
    ''' WithEvents with the Handles clauses below wires the three event handlers to this field.
    ''' xUnit creates a new class instance for each Fact, so the lists start empty in every test.
    ''' </summary>
    Private WithEvents Payments As New Integration
    Private ReadOnly exported As New List(Of Settings)
    Private ReadOnly approved As New List(Of TransactionRequest)
    ''' <summary>
    ''' This field holds only the last ProcessPaymentsSuccess argument. It stays Nothing if the
    ''' event never fires, so the Count check at the end would then throw NullReferenceException.
    ''' </summary>
    Private succeeded As ProcessRequests

    Private Sub Payments_ExportSetupParam(sender As Object, e As Settings) Handles Payments.ExportSetupParam
        exported.Add(e)
    End Sub

    Private Sub Payments_Approved(sender As Object, e As TransactionRequest) Handles Payments.Approved
        approved.Add(e)
    End Sub

    Private Sub Payments_ProcessPaymentsSuccess(sender As Object, e As ProcessRequests) Handles Payments.ProcessPaymentsSuccess
        succeeded = e
    End Sub

    <Fact>
    Public Sub CreateWithEmptySetupparamsExportsTheProvidersSetup()
        ' With empty Setupparams, the test expects Create to raise ExportSetupParam exactly once,
        ' with a setup string that includes a swiped entry method.
        Payments.Create(New Settings With {.Name = "360Payments", .Setupparams = ""})

        Dim settings = Assert.Single(exported)
        Assert.Equal("360Payments", settings.Name)
        Assert.Contains("""EntryMethod"":""Swiped""", settings.Setupparams)
    End Sub

    <Fact>
    Public Sub ASaleComesBackWithTheConvertedResponse()
        Payments.Create(New Settings With {.Name = "360Payments", .Setupparams = ""})
        Dim sale As New SaleRequest With {.AmountTotal = "12.50", .Cashier = "C1", .TransactionReference = "T-1", .UniqueTransReferense = "S-1"}

        Assert.True(Payments.Sale(sale))

        Assert.Equal("C1", sale.Cashier)
        Assert.Equal("S-1", sale.Response.UniqueTransID)
        Assert.Equal("VS", sale.Response.AccountCardType)
        Assert.Equal("12.50", sale.Response.ApprovedAmount)
        ' This checks that the Response seen through the ITransactionRequest interface is the same
        ' object as the class property, not a separate copy.
        Assert.Same(sale.Response, DirectCast(sale, BrinoRel.DTO.ITransactionRequest).Response)
        ' Approved must fire exactly once. Assert.IsType demands the exact SaleRequest type, not
        ' merely a TransactionRequest.
        Dim event_ = Assert.IsType(Of SaleRequest)(Assert.Single(approved))
        Assert.Equal("S-1", event_.Response.UniqueTransID)
    End Sub

    <Fact>
    Public Sub ABatchComesBackAsProcessRequestsWithEachResponse()
        Payments.Create(New Settings With {.Name = "360Payments", .Setupparams = ""})
        Dim batch As New ProcessRequests
        batch.Add(New SaleRequest With {.AmountTotal = "10.00", .UniqueTransReferense = "S-2"})
        batch.Add(New DebitRequest With {.AmountTotal = "20.00", .UniqueTransReferense = "S-3"})

        Assert.True(Payments.ProcessPayments(batch))

        ' The batch items are read back through a VB Collection in insertion order, so index 0 and
        ' index 1 must still be the sale and the debit after processing.
        Dim items = CType(batch.Items, Collection).Cast(Of TransactionRequest).ToList()
        Assert.IsType(Of SaleRequest)(items(0))
        Assert.IsType(Of DebitRequest)(items(1))
        Assert.Equal({"S-2", "S-3"}, items.Select(Function(item) item.Response.UniqueTransID))
        ' Two requests went in, so the batch passed to ProcessPaymentsSuccess must report two
        ' items.
        Assert.Equal(2, succeeded.Items.Count)
    End Sub
End Class
