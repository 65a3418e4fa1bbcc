Imports Newtonsoft.Json

''' <summary>
''' Does the POS software's part: payments through LorbeVik, sign-up through GarvoTo, and the
''' finance application through Mellanix and ElbeRix. Run with no arguments for the commands.
''' </summary>
Module Program
    ''' <summary>
    ''' WithEvents lets the Handles clauses below follow whatever Integration is assigned here. Pay
    ''' assigns a new one, and VB moves the handlers to it.
    ''' </summary>
    Private WithEvents Payments As LorbeVik.Integration

    ''' <summary>
    ''' Exit codes: 0 after a command runs, 2 when the usage is printed, 1 when anything throws,
    ''' including the IndexOutOfRangeException from a missing argument.
    ''' </summary>
    Function Main(args As String()) As Integer
        Try
            ' With no arguments, the empty string falls to Case Else, so a bare run prints the
            ' usage.
            Select Case If(args.Length > 0, args(0), "")
                Case "pay"
                    Pay(args)
                Case "state", "pitch", "signup"
                    SignUp(args)
                Case "mellanix"
                    ' Call is needed because a VB statement cannot begin with New.
                    Call New Mellanix.ComServices().StartMellanix()
                Case "finance"
                    ' finance reads args(1) to args(9) as given. Fewer than ten arguments throw,
                    ' and Main returns 1.
                    Dim vehicle As New ElbeRix.Vehicle With {.year = args(1), .mileage = args(2), .vin = args(3)}
                    Dim applicant As New ElbeRix.Applicant With {.firstName = args(4), .lastName = args(5), .phone = args(6), .email = args(7), .amountRequested = args(8)}
                    Call New ElbeRix.Integration().StartIntegration(vehicle, applicant, args(9))
                Case Else
                    Console.WriteLine("Commands:")
                    Console.WriteLine("  pay NAME SETUPPARAMS sale|salereturn|debit|debitreturn|void AMOUNT [TransactionReference] [UniqueTransReferense]")
                    Console.WriteLine("  pay NAME SETUPPARAMS checkstatus AMOUNT TransactionReference UniqueTransReferense TransactionDate")
                    Console.WriteLine("  pay NAME SETUPPARAMS batch [voiddeclined] AMOUNT...")
                    Console.WriteLine("  pay NAME SETUPPARAMS cardtypes|setup")
                    Console.WriteLine("  state|signup URL providerId locationId email vin")
                    Console.WriteLine("  pitch URL providerId locationId")
                    Console.WriteLine("  mellanix")
                    Console.WriteLine("  finance year mileage vin firstName lastName phone email amountRequested accountid")
                    Return 2
            End Select
            Return 0
        Catch ex As Exception
            Console.WriteLine("Error: " & ex.Message)
            Return 1
        End Try
    End Function

    Private Sub Pay(args As String())
        ' Create runs before the Select, so every operation, setup included, uses the same created
        ' integration and the handlers below.
        Dim settings As New LorbeVik.Settings With {.Name = args(1), .Setupparams = args(2)}
        Payments = New LorbeVik.Integration
        Payments.Create(settings)
        Select Case args(3)
            Case "sale"
                Dim request As LorbeVik.SaleRequest = Fill(New LorbeVik.SaleRequest, args)
                Print(Payments.Sale(request), request)
            Case "salereturn"
                Dim request As LorbeVik.SaleReturnRequest = Fill(New LorbeVik.SaleReturnRequest, args)
                Print(Payments.SaleReturn(request), request)
            Case "debit"
                Dim request As LorbeVik.DebitRequest = Fill(New LorbeVik.DebitRequest, args)
                Print(Payments.Debit(request), request)
            Case "debitreturn"
                Dim request As LorbeVik.DebitReturnRequest = Fill(New LorbeVik.DebitReturnRequest, args)
                Print(Payments.DebitReturn(request), request)
            Case "void"
                Dim request As LorbeVik.VoidRequest = Fill(New LorbeVik.VoidRequest, args)
                Print(Payments.Void(request), request)
            Case "checkstatus"
                Dim request As LorbeVik.CheckStatusRequest = Fill(New LorbeVik.CheckStatusRequest, args)
                ' Only checkstatus reads args(7). Fill has already taken args(4) to args(6), so
                ' this form needs all eight arguments.
                request.TransactionDate = args(7)
                Print(Payments.CheckStatus(request), request)
            Case "batch"
                ' voiddeclined counts only straight after batch, and then the amounts start one
                ' place later. For example, "pay N P batch voiddeclined 10 600" gives amounts 10
                ' and 600, read from index 5.
                Dim voidDeclined As Boolean = args.Length > 4 AndAlso args(4) = "voiddeclined"
                Dim batch As New LorbeVik.ProcessRequests
                Dim amounts = args.Skip(If(voidDeclined, 5, 4)).ToList()
                For i = 1 To amounts.Count
                    ' References count from 1 as B-1, B-2 and so on, so each printed response can
                    ' be matched to its position in the batch.
                    batch.Add(New LorbeVik.SaleRequest With {.AmountTotal = amounts(i - 1), .TransactionReference = "B-" & i, .UniqueTransReferense = "B-" & i})
                Next
                Console.WriteLine("Result: " & Payments.ProcessPayments(batch, voidDeclined))
                ' Responses are read back from batch.Items after the call, and a request whose
                ' Response is Nothing prints as null.
                For Each request As LorbeVik.TransactionRequest In batch.Items
                    Print(request.Response)
                Next
            Case "cardtypes"
                Print(Payments.PPIAccountCardTypes())
            Case "setup"
                ' setup prints nothing here; any output comes through the ExportSetupParam handler
                ' below.
                Payments.Setup(settings)
            Case Else
                Throw New ArgumentException("Unknown operation: " & args(3))
        End Select
    End Sub

    ''' <summary>
    ''' Fills the fields every request kind needs. For "pay N P sale 12.50 T-1", AmountTotal is
    ''' "12.50", TransactionReference "T-1" and UniqueTransReferense "". args(4) must exist.
    ''' </summary>
    Private Function Fill(request As LorbeVik.TransactionRequest, args As String()) As LorbeVik.TransactionRequest
        request.AmountTotal = args(4)
        request.TransactionReference = If(args.Length > 5, args(5), "")
        request.UniqueTransReferense = If(args.Length > 6, args(6), "")
        Return request
    End Function

    ''' <summary>
    ''' All three commands pass args(1) to args(3) to Setup. state and signup also read args(4) and
    ''' args(5), so pitch needs only four arguments.
    ''' </summary>
    Private Sub SignUp(args As String())
        Dim client As New GarvoTo.SignUp
        client.Setup(args(1), args(2), args(3))
        ' Main sends only these three values here, so no Case Else is needed.
        Select Case args(0)
            Case "state"
                Print(client.GetState(args(4), args(5)))
            Case "pitch"
                Print(client.GetPitch())
            Case "signup"
                Print(client.Signup(args(4), args(5)))
        End Select
    End Sub

    ''' <summary>
    ''' Prints the Boolean outcome, then the request's Response rather than the request itself, so
    ''' the provider's answer is what appears as JSON.
    ''' </summary>
    Private Sub Print(result As Boolean, request As LorbeVik.TransactionRequest)
        Console.WriteLine("Result: " & result)
        Print(request.Response)
    End Sub

    ''' <summary>
    ''' Writes any value as indented JSON; Nothing prints as null.
    ''' </summary>
    Private Sub Print(value As Object)
        Console.WriteLine(JsonConvert.SerializeObject(value, Formatting.Indented))
    End Sub

    Private Sub Payments_Approved(sender As Object, e As LorbeVik.TransactionRequest) Handles Payments.Approved
        ' GetType().Name shows which request kind the event is about, for example "Event Approved:
        ' SaleRequest 12.50".
        Console.WriteLine("Event Approved: " & e.GetType().Name & " " & e.AmountTotal)
    End Sub

    Private Sub Payments_Decline(sender As Object, e As LorbeVik.TransactionRequest) Handles Payments.Decline
        Console.WriteLine("Event Decline: " & e.GetType().Name & " " & e.AmountTotal)
    End Sub

    Private Sub Payments_ExportSetupParam(sender As Object, e As LorbeVik.Settings) Handles Payments.ExportSetupParam
        ' Prints the name and parameter string as the integration exported them, without parsing.
        Console.WriteLine("Event ExportSetupParam: " & e.Name & " " & e.Setupparams)
    End Sub

    Private Sub Payments_ProcessPaymentsSuccess(sender As Object, e As LorbeVik.ProcessRequests) Handles Payments.ProcessPaymentsSuccess
        ' Both batch events report only how many requests the list holds, not how many were sent.
        Console.WriteLine("Event ProcessPaymentsSuccess: " & e.Items.Count & " requests")
    End Sub

    Private Sub Payments_ProcessPaymentsFailed(sender As Object, e As LorbeVik.ProcessRequests) Handles Payments.ProcessPaymentsFailed
        Console.WriteLine("Event ProcessPaymentsFailed: " & e.Items.Count & " requests")
    End Sub
End Module
