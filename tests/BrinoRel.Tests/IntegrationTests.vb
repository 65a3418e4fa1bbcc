Imports System.Windows.Forms
Imports BrinoRel.Messages
Imports Xunit

''' <summary>
''' Each integration is made through IntegrationProvider, as LorbeVik makes it, and runs on its
''' provider's stand-in.
''' </summary>
Public Class IntegrationTests
    ''' <summary>
    ''' Setupparams that make 360Payments act as a chip card. The receipt test checks the EMV lines
    ''' it adds, and the conversion test changes its CardType.
    ''' </summary>
    Private Const ChipCard As String = "{""EntryMethod"":""Chip"",""CardType"":""Amex"",""CardHolder"":""DANA REYES"",""CardNumber"":""371449635398431""}"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so these lists and fields start empty every time
    ''' and need no reset.
    ''' </summary>
    Private ReadOnly approved As New List(Of TransactionRequest)
    Private ReadOnly declined As New List(Of TransactionRequest)
    ''' <summary>
    ''' These stay Nothing unless the matching batch event fires, which lets a test assert with
    ''' Assert.Null that the other event never fired.
    ''' </summary>
    Private succeeded As List(Of DTO.ITransactionRequest)
    Private failed As List(Of DTO.ITransactionRequest)

    ''' <summary>
    ''' Builds the integration through IntegrationProvider as the host does, and wires the four
    ''' result events, not ExportSetupParam, to the fields above.
    ''' </summary>
    Private Function Create(name As String, Optional setupparams As String = "") As Integration
        Dim settings As Settings = IntegrationProvider.GetSettings(name)
        settings.Setupparams = setupparams
        Dim integration As Integration = IntegrationProvider.getIntegration(settings, name)
        ' Approved and Decline append, so events add up across calls in one test. The batch events
        ' overwrite, keeping only the last list.
        AddHandler integration.Approved, Sub(sender, e) approved.Add(e)
        AddHandler integration.Decline, Sub(sender, e) declined.Add(e)
        AddHandler integration.ProcessPaymentsSuccess, Sub(sender, e) succeeded = e
        AddHandler integration.ProcessPaymentsFailed, Sub(sender, e) failed = e
        Return integration
    End Function

    Private Shared Function Batch(ParamArray amounts As String()) As List(Of DTO.ITransactionRequest)
        ' Each request is a SaleRequest with only an amount; both references stay Nothing unless a
        ' test sets them afterward.
        Return amounts.Select(Function(amount) CType(New SaleRequest With {.AmountTotal = amount}, DTO.ITransactionRequest)).ToList()
    End Function

    ''' <summary>
    ''' Answers each abort prompt that shows while the batch runs.
    ''' </summary>
    Private Shared Function ProcessAnswering(answer As DialogResult, integration As Integration, requests As List(Of DTO.ITransactionRequest)) As Boolean
        ' With VoidDeclined, ProcessPayments can show a modal prompt. Its message loop raises
        ' Application.Idle, and setting DialogResult on a modal form closes it with that answer.
        Dim handler As EventHandler = Sub(sender, e)
                                          ' The open forms are copied with ToList first, so the
                                          ' loop does not walk the live collection while forms
                                          ' close.
                                          For Each prompt As Form In Application.OpenForms.Cast(Of Form).ToList()
                                              prompt.DialogResult = answer
                                          Next
                                      End Sub
        AddHandler Application.Idle, handler
        Try
            ' Always passes True for VoidDeclined; tests that expect no prompt call
            ' ProcessPayments directly.
            Return integration.ProcessPayments(requests, True)
        Finally
            ' Removed in Finally, so a failing batch cannot leave the handler answering prompts in
            ' a later test.
            RemoveHandler Application.Idle, handler
        End Try
    End Function

    <Fact>
    Public Sub ASaleUpToTheLimitIsApprovedAndAboveItDeclined()
        Dim integration = Create("360Payments")
        Dim sale As New SaleRequest With {.AmountTotal = "12.50", .UniqueTransReferense = "S-1"}
        Dim tooMuch As New SaleRequest With {.AmountTotal = "600", .UniqueTransReferense = "S-2"}

        ' 360Payments approves 12.50 and declines 600, so its limit lies between them. Each call
        ' raises exactly one event.
        Assert.True(integration.Sale(sale))
        Assert.False(integration.Sale(tooMuch))

        Assert.Same(sale, Assert.Single(approved))
        Assert.Same(tooMuch, Assert.Single(declined))
        ' The sale's UniqueTransReferense comes back as UniqueTransID, and with empty setupparams
        ' the card type is VS.
        Assert.Equal("S-1", sale.Response.UniqueTransID)
        Assert.Equal("VS", sale.Response.AccountCardType)
        Assert.Equal("CreditSale", sale.Response.TransactionType)
        Assert.Equal("12.50", sale.Response.ApprovedAmount)
        Assert.False(tooMuch.Response.ResultStatus)
    End Sub

    <Fact>
    Public Sub AnElvoTraSaleRunsOnThePayPage()
        ' ElvoTra needs setup parameters; with empty ones the sale throws the 0002 error checked
        ' in MissingSettingsStopASale.
        Dim integration = Create("ElvoTra", "{""MerchantId"":""M1"",""RegisterId"":""R1"",""currency"":1}")
        Dim sale As New SaleRequest With {.AmountTotal = "12.50", .TransactionReference = "T-1"}

        Assert.True(integration.Sale(sale))

        Assert.Same(sale, Assert.Single(approved))
        ' ElvoTra issues its own ID, so only the EV prefix is checked, unlike 360Payments, which
        ' returns the reference it was given.
        Assert.StartsWith("EV", sale.Response.UniqueTransID)
        Assert.Equal("VS", sale.Response.AccountCardType)
        Assert.Equal("CreditSale", sale.Response.TransactionType)
        Assert.Equal("12.50", sale.Response.ApprovedAmount)
        Assert.Equal("************1111", sale.Response.MaskedAccount)
    End Sub

    <Fact>
    Public Sub AKeptSaleIsVoidedOnce()
        Dim integration = Create("ChargeItPro")
        Dim sale As New SaleRequest With {.AmountTotal = "20.00", .TransactionReference = "T-2"}
        integration.Sale(sale)
        ' Both voids target the sale by the UniqueTransID that ChargeItPro returned.
        Dim void As New VoidRequest With {.UniqueTransReferense = sale.Response.UniqueTransID}
        Dim again As New VoidRequest With {.UniqueTransReferense = sale.Response.UniqueTransID}

        Assert.True(integration.Void(void))
        ' A second void of the same ID returns False and raises Decline; it does not throw.
        Assert.False(integration.Void(again))

        Assert.Equal("Void", void.Response.TransactionType)
        Assert.Same(again, Assert.Single(declined))
    End Sub

    <Fact>
    Public Sub CheckStatusFindsTheSaleByReferenceAndDate()
        Dim integration = Create("360Payments")
        integration.Sale(New SaleRequest With {.AmountTotal = "30.00", .UniqueTransReferense = "S-3"})
        ' Today's date in yyyy-MM-dd matches the sale just made. The missing request has an
        ' unknown reference and no date.
        Dim found As New CheckStatusRequest With {.TransactionReference = "S-3", .UniqueTransReferense = "S-3", .TransactionDate = Date.Now.ToString("yyyy-MM-dd")}
        Dim missing As New CheckStatusRequest With {.TransactionReference = "S-404", .UniqueTransReferense = "S-404"}

        Assert.True(integration.CheckStatus(found))
        Assert.False(integration.CheckStatus(missing))

        Assert.Equal("S-3", found.Response.UniqueTransID)
        Assert.Equal("30.00", found.Response.ApprovedAmount)
        ' ChargeItPro keeps the base CheckStatus, so the call throws NotSupportedException.
        Assert.Throws(Of NotSupportedException)(Function() Create("ChargeItPro").CheckStatus(found))
    End Sub

    <Fact>
    Public Sub ABatchOfApprovalsRaisesProcessPaymentsSuccess()
        Dim requests = Batch("10.00", "20.00")

        ' Without VoidDeclined no prompt appears, so ProcessPayments is called directly.
        Assert.True(Create("ChargeItPro").ProcessPayments(requests))

        Assert.Same(requests, succeeded)
        Assert.All(requests, Sub(request) Assert.True(request.Response.ResultStatus))
        Assert.Null(failed)
    End Sub

    <Fact>
    Public Sub ADeclineStopsTheBatchAndRaisesProcessPaymentsFailed()
        Dim requests = Batch("10.00", "600.00", "20.00")

        ' The 600 decline at index 1 stops the batch: index 0 keeps its approval, index 2 is never
        ' sent, and only the failure event fires.
        Assert.False(Create("360Payments").ProcessPayments(requests))

        Assert.Same(requests, failed)
        Assert.True(requests(0).Response.ResultStatus)
        Assert.False(requests(1).Response.ResultStatus)
        Assert.Null(requests(2).Response)
        Assert.Null(succeeded)
    End Sub

    <Fact>
    Public Sub WithVoidDeclinedAnsweredNoTheBatchGoesOn()
        Dim requests = Batch("10.00", "600.00", "20.00")

        ' Answering No after the 600 decline lets the batch go on, so the 20.00 sale is sent and
        ' the call returns True.
        Assert.True(ProcessAnswering(DialogResult.No, Create("ElvoTra", "{""MerchantId"":""M1"",""RegisterId"":""R1""}"), requests))

        Assert.True(requests(2).Response.ResultStatus)
        Assert.Same(requests, succeeded)
    End Sub

    <Fact>
    Public Sub WithVoidDeclinedAnsweredYesTheApprovalsAreVoidedByTheirReference()
        ' named(0) carries its own reference and unnamed(0) has none; both batches are answered
        ' Yes.
        Dim named = Batch("10.00", "600.00", "20.00")
        named(0).UniqueTransReferense = "S-5"
        Dim unnamed = Batch("10.00", "600.00", "20.00")

        Assert.False(ProcessAnswering(DialogResult.Yes, Create("360Payments"), named))
        Assert.False(ProcessAnswering(DialogResult.Yes, Create("ChargeItPro"), unnamed))

        ' The 360Payments void uses the request's own reference, S-5. The ChargeItPro void uses
        ' the UniqueTransID the provider returned, because that request had no reference.
        Dim voids = approved.OfType(Of VoidRequest)().ToList()
        Assert.Equal(2, voids.Count)
        Assert.Equal("S-5", voids(0).UniqueTransReferense)
        Assert.Equal(unnamed(0).Response.UniqueTransID, voids(1).UniqueTransReferense)
        Assert.True(voids(1).Response.ResultStatus)
        ' Voiding after the decline ends the batch, so the third request is never sent.
        Assert.Null(named(2).Response)
        Assert.Same(unnamed, failed)
    End Sub

    <Fact>
    Public Sub WithVoidDeclinedRequestsNotYetSentAreLeftOut()
        ' A decline before any approval asks nothing, and the batch goes on.
        For Each name In {"360Payments", "ChargeItPro"}
            Dim requests = Batch("600.00", "10.00")
            ' With nothing approved before the decline, there is no prompt to answer, and 10.00 is
            ' sent after 600.00.
            Assert.True(ProcessAnswering(DialogResult.Yes, Create(name), requests))
            Assert.True(requests(1).Response.ResultStatus)
        Next
        Dim elvoTra = Batch("10.00", "600.00", "20.00")
        ' ElvoTra's void carries the approval's TransactionReference, so B-1 is set here and
        ' looked for on the void.
        elvoTra(0).TransactionReference = "B-1"

        Assert.False(ProcessAnswering(DialogResult.Yes, Create("ElvoTra", "{""MerchantId"":""M1"",""RegisterId"":""R1""}"), elvoTra))

        Assert.Equal("B-1", approved.OfType(Of VoidRequest)().Single().TransactionReference)
        Assert.Null(elvoTra(2).Response)
        Assert.Same(elvoTra, failed)
    End Sub

    <Fact>
    Public Sub AnAmountOrAReferenceThatIsMissingIsRefused()
        Dim integration = Create("360Payments")

        ' Each refusal throws a plain Exception, and the message prefix depends on the operation:
        ' none for Sale, 0004 for DebitReturn, 0003 for a void without a reference.
        Assert.Equal("Invalid amount. Please enter a valid amount.", Assert.Throws(Of Exception)(Function() integration.Sale(New SaleRequest With {.AmountTotal = "ten"})).Message)
        Assert.Equal("0004-Invalid amount. Please enter a valid amount.", Assert.Throws(Of Exception)(Function() integration.DebitReturn(New DebitReturnRequest With {.AmountTotal = "0"})).Message)
        Assert.Equal("0003-Missing Unique Transaction Reference.", Assert.Throws(Of Exception)(Function() integration.Void(New VoidRequest With {.AmountTotal = "10"})).Message)
        ' None of the refused requests raised Approved.
        Assert.Empty(approved)
    End Sub

    <Fact>
    Public Sub MissingSettingsStopASale()
        ' A Nothing settings object is accepted when the integration is created; only the sale
        ' fails, with 0001. An ElvoTra with empty setup parameters fails with 0002.
        Dim noSettings = IntegrationProvider.getIntegration(Nothing, "ChargeItPro")
        Dim notSetUp = Create("ElvoTra")

        Assert.Equal("0001-Integration Settings Not Set", Assert.Throws(Of ApplicationException)(Function() noSettings.Sale(New SaleRequest With {.AmountTotal = "10"})).Message)
        Assert.Equal("0002-Integration Settings Not Set", Assert.Throws(Of ApplicationException)(Function() notSetUp.Sale(New SaleRequest With {.AmountTotal = "10"})).Message)
    End Sub

    <Fact>
    Public Sub TheReceiptShowsTheEMVTagsOnlyForAChipCard()
        ' Same amount on two new 360Payments integrations, one with empty setupparams and one with
        ' ChipCard, so only the entry method differs.
        Dim swiped As New SaleRequest With {.AmountTotal = "15.00", .UniqueTransReferense = "S-6"}
        Dim chip As New SaleRequest With {.AmountTotal = "15.00", .UniqueTransReferense = "S-7"}
        Create("360Payments").Sale(swiped)
        Create("360Payments", ChipCard).Sale(chip)

        Assert.Contains("Entry:       Swiped", swiped.Response.Receipt)
        Assert.DoesNotContain("AID:", swiped.Response.Receipt)
        Assert.Contains("Entry:       Chip", chip.Response.Receipt)
        Assert.Contains("AID:         A0000000031010", chip.Response.Receipt)
        Assert.Contains("TSI:         E800", chip.Response.Receipt)
        ' The chip receipt ends with the CardHolder from ChipCard, then CRLF and "Approved" after
        ' 15 spaces.
        Assert.EndsWith("DANA REYES" & vbCrLf & StrDup(15, " ") & "Approved", chip.Response.Receipt)
    End Sub

    <Fact>
    Public Sub GatewayCardAndTransactionTypesAreConverted()
        Dim amex As New SaleReturnRequest With {.AmountTotal = "15.00", .UniqueTransReferense = "S-8"}
        Dim other As New SaleRequest With {.AmountTotal = "15.00", .UniqueTransReferense = "S-9"}
        ' ChipCard's CardType Amex becomes AX, and a SaleReturn becomes CreditReturn. A type with
        ' no code, Maestro, passes through unchanged.
        Create("360Payments", ChipCard).SaleReturn(amex)
        Create("360Payments", ChipCard.Replace("Amex", "Maestro")).Sale(other)

        Assert.Equal("AX", amex.Response.AccountCardType)
        Assert.Equal("CreditReturn", amex.Response.TransactionType)
        Assert.Equal("Maestro", other.Response.AccountCardType)
    End Sub

    <Fact>
    Public Sub AnUnknownIntegrationNameIsRefused()
        ' Both lookups refuse an unknown name with an ArgumentException that contains it;
        ' getIntegration does so even with valid Settings.
        Assert.Contains("Nope", Assert.Throws(Of ArgumentException)(Function() IntegrationProvider.GetSettings("Nope")).Message)
        Assert.Contains("Nope", Assert.Throws(Of ArgumentException)(Function() IntegrationProvider.getIntegration(New Settings, "Nope")).Message)
    End Sub
End Class
