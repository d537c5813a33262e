''' <summary>
''' The page and its three page methods, through the running site, its database and the Pine Labs
''' stand-in of stubs/.
''' </summary>
Public Class PosPaymentTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own random hospital code
    ''' and signed-in client, and the rows it queries by that code belong to it alone.
    ''' </summary>
    Private ReadOnly HoCode As String = NewHospitalCode()
    Private ReadOnly Client As HttpClient = SignIn(HoCode)
    Private ReadOnly CloudUrl As String = BaseUrl & "/PineLabs.ashx"

    Private Function Bill(ByVal pgId As String, ByVal amount As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"amount", amount}, {"deviceId", "DEV1"}, {"ptno", "PT1"}, {"module", "OPD"},
                                                       {"pgId", pgId}, {"posStoreCode", "STORE1"}, {"user", "TESTER"}}
    End Function

    ''' <summary>
    ''' Builds the PaymentStatus and CancelPayment parameters from a PaymentRequest answer: its
    ''' Amount, its TransId (the opc_key that Payment looks up) and its TransRefId (the cloud's
    ''' reference).
    ''' </summary>
    Private Function Transaction(ByVal pgId As String, ByVal started As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"amount", started("Amount")}, {"deviceId", "DEV1"}, {"pgId", pgId}, {"posStoreCode", "STORE1"},
                                                       {"transId", started("TransId")}, {"transRefId", started("TransRefId")}}
    End Function

    <Fact>
    Public Sub Page_RendersForm1()
        Assert.Contains("id=""form1""", New HttpClient().GetStringAsync(BaseUrl & "/Common/PosPayment.aspx").Result)
    End Sub

    <Fact>
    Public Sub PaymentRequest_GatewayOfAnotherHospital_FailsAfterSavingPayment()
        ' The gateway belongs to a different hospital from the signed-in one. The request fails,
        ' yet a payment row under the session's hospital already holds 120.50.
        Dim pgId As String = AddGateway(NewHospitalCode(), CloudUrl, "SW-" & HoCode)
        Assert.Equal("Failed", CallMethod(Client, "PaymentRequest", Bill(pgId, "120.50"))("Status"))
        Assert.Equal(120.5D, CDec(Row("SELECT opc_amount FROM online_payment WHERE opc_hocode = $1", HoCode)(0)))
    End Sub

    <Fact>
    Public Sub PaymentRequest_CloudUnreachable_FailsAndLogs()
        Dim pgId As String = AddGateway(HoCode, "http://127.0.0.1:1", Nothing)
        Dim logFile As String = Path.Combine(AppContext.BaseDirectory, "../../../../src/Logs/Log_" & Now.ToString("yyyyMMdd") & ".txt")
        ' The log's text from before the call is kept, and only what follows its length is
        ' searched, so entries written earlier the same day cannot satisfy the assertion.
        Dim logged As String = If(File.Exists(logFile), File.ReadAllText(logFile), "")
        Dim answer As Dictionary(Of String, String) = CallMethod(Client, "PaymentRequest", Bill(pgId, "120.50"))
        Assert.Equal("Failed", answer("Status"))
        Assert.NotNull(Payment(answer("TransId")))
        Assert.Contains("Send Request failed", File.ReadAllText(logFile).Substring(logged.Length))
    End Sub

    <Fact>
    Public Sub PaymentRequest_UploadsBill_OrFailsOnZeroAmount()
        Dim pgId As String = AddGateway(HoCode, CloudUrl, "SW-" & HoCode)
        Dim answer As Dictionary(Of String, String) = CallMethod(Client, "PaymentRequest", Bill(pgId, "120.50"))
        Assert.Equal("Initiated", answer("Status"))
        Assert.NotNull(Payment(answer("TransId")))
        Assert.NotEqual("0", answer("TransRefId"))

        ' For a zero amount the stub answers ResponseCode 2 with reference 0, and the page is
        ' expected to report this as Failed with TransRefId 0.
        answer = CallMethod(Client, "PaymentRequest", Bill(pgId, "0"))
        Assert.Equal("Failed", answer("Status"))
        Assert.Equal("0", answer("TransRefId"))
    End Sub

    <Fact>
    Public Sub PaymentStatus_NotPaidUntilTerminalPays_ThenSuccessAndNoCancel()
        Dim pgId As String = AddGateway(HoCode, CloudUrl, "SW-" & HoCode)
        Dim started As Dictionary(Of String, String) = CallMethod(Client, "PaymentRequest", Bill(pgId, "120.50"))
        ' The stub still holds the bill as Waiting and answers 1001, so the status is Not Paid and
        ' opc_response_status stays NULL.
        Assert.Equal("Not Paid", CallMethod(Client, "PaymentStatus", Transaction(pgId, started))("Status"))
        Assert.Equal(DBNull.Value, Payment(started("TransId"))(0))

        Client.GetStringAsync("/PineLabs.ashx/Terminal/Pay?ref=" & started("TransRefId") & "&mode=UPI").Wait()
        ' A second payment is given the first payment's reference. Its status call must leave its
        ' own row unrecorded, because UpdateOnlinePayment also requires the stored receipt number
        ' to match.
        Dim other As Dictionary(Of String, String) = CallMethod(Client, "PaymentRequest", Bill(pgId, "5000"))
        other("TransRefId") = started("TransRefId")
        CallMethod(Client, "PaymentStatus", Transaction(pgId, other))
        Assert.Equal(DBNull.Value, Payment(other("TransId"))(0))

        Dim answer As Dictionary(Of String, String) = CallMethod(Client, "PaymentStatus", Transaction(pgId, started))
        Assert.Equal("Success", answer("Status"))
        Assert.Equal("UPI", answer("PaymentMode"))
        ' 12050 is 120.50 × 100. The stub echoes back the amount it was sent, so the page must
        ' have uploaded the bill's amount multiplied by 100.
        Assert.Equal("12050", answer("PaidAmount"))
        ' Payment returns these five columns: status true, the answer's message, the terminal's
        ' TransactionLogId as the PG transaction id, the mode UPI, and the cloud reference as the
        ' receipt number.
        Assert.Equal(New Object() {True, answer("ResponseMsg"), answer("TransactionLogId"), "UPI", started("TransRefId")}, Payment(started("TransId")))

        ' The stub cancels only Waiting bills, so this Paid bill gets ResponseCode 2, which is
        ' reported as Failed to Cancel.
        Assert.Equal("Failed to Cancel", CallMethod(Client, "CancelPayment", Transaction(pgId, started))("Status"))
    End Sub

    <Fact>
    Public Sub PaymentStatus_WithoutSwipingMachine_Fails()
        Dim pgId As String = AddGateway(HoCode, CloudUrl, Nothing)
        Dim started As Dictionary(Of String, String) = CallMethod(Client, "PaymentRequest", Bill(pgId, "120.50"))
        Assert.Equal("Failed", CallMethod(Client, "PaymentStatus", Transaction(pgId, started))("Status"))
        Assert.Equal(DBNull.Value, Payment(started("TransId"))(0))
    End Sub

    <Fact>
    Public Sub CancelPayment_WaitingBill_ThenStatusFailedAndRecorded()
        Dim pgId As String = AddGateway(HoCode, CloudUrl, "SW-" & HoCode)
        Dim started As Dictionary(Of String, String) = CallMethod(Client, "PaymentRequest", Bill(pgId, "120.50"))
        ' Cancelling at the uploaded amount succeeds while the bill is waiting. Afterwards the
        ' stub answers status with code 2, so the status is Failed and false is stored.
        Assert.Equal("Success", CallMethod(Client, "CancelPayment", Transaction(pgId, started))("Status"))
        Assert.Equal("Failed", CallMethod(Client, "PaymentStatus", Transaction(pgId, started))("Status"))
        Assert.Equal(False, Payment(started("TransId"))(0))
    End Sub

    <Fact>
    Public Sub UnknownReference_NotFoundOnCancel_InvalidOnStatus()
        Dim pgId As String = AddGateway(HoCode, CloudUrl, "SW-" & HoCode)
        Dim started As Dictionary(Of String, String) = CallMethod(Client, "PaymentRequest", Bill(pgId, "120.50"))
        ' Reference 1 was never issued, because stub references start above 1000. The cloud
        ' therefore answers TRANSACTION NOT FOUND to both calls, and no answer is saved.
        started("TransRefId") = "1"
        Assert.Equal("Transaction Not Found", CallMethod(Client, "CancelPayment", Transaction(pgId, started))("Status"))
        Assert.Equal("Invalid Transaction", CallMethod(Client, "PaymentStatus", Transaction(pgId, started))("Status"))
        Assert.Equal(DBNull.Value, Payment(started("TransId"))(0))
    End Sub
End Class
