''' <summary>
''' Reaches the running site (start.sh) over HTTP and its database with Npgsql.
''' </summary>
Public Module Site
    Public ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    Private ReadOnly ConnectionString As String = If(Environment.GetEnvironmentVariable("CAS_DB"), "Host=127.0.0.1;Database=cas;Username=cas;Password=cas")

    Public Function NewHospitalCode() As String
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    ''' <summary>A client signed in through the sign-in stand-in for that hospital.</summary>
    Public Function SignIn(ByVal hoCode As String) As HttpClient
        Dim client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri(BaseUrl)}
        client.GetStringAsync("/SignIn.ashx?user=TESTER&hoCode=" & hoCode).Wait()
        Return client
    End Function

    ''' <summary>Calls a page method as the page's script does and gives its answer.</summary>
    Public Function CallMethod(ByVal client As HttpClient, ByVal method As String, ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim body As New StringContent(JsonSerializer.Serialize(New Dictionary(Of String, Object) From {{"paramData", paramData}}), Text.Encoding.UTF8, "application/json")
        Dim reply As HttpResponseMessage = client.PostAsync("/Common/PosPayment.aspx/" & method, body).Result
        Return JsonSerializer.Deserialize(Of Dictionary(Of String, Dictionary(Of String, String)))(reply.Content.ReadAsStringAsync().Result)("d")
    End Function

    ''' <summary>Adds a Pine Labs POS gateway for the hospital, with a swiping machine unless swCode is Nothing; gives its id.</summary>
    Public Function AddGateway(ByVal hoCode As String, ByVal sentUrl As String, ByVal swCode As String) As String
        Dim id As Object = Row("INSERT INTO payment_gateway (pgc_hocode, pgc_type, pgc_serviceprovider, pgc_merchantkey, pgc_hashkey, pgc_senturl) " &
                               "VALUES ($1, 'P', 'PINELABS', '4001', 'token', $2) RETURNING pgc_slno", hoCode, sentUrl)(0)
        If swCode IsNot Nothing Then Row("INSERT INTO swiping_machine VALUES ($1, $2) RETURNING sw_code", swCode, id)
        Return CStr(id)
    End Function

    ''' <summary>The first row of a query with positional parameters, Nothing when there is none.</summary>
    Public Function Row(ByVal sql As String, ParamArray values As Object()) As Object()
        Using con As New NpgsqlConnection(ConnectionString), cmd As New NpgsqlCommand(sql, con)
            For Each value As Object In values
                cmd.Parameters.Add(New NpgsqlParameter With {.Value = value})
            Next
            con.Open()
            Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                If Not reader.Read() Then Return Nothing
                Dim fields(reader.FieldCount - 1) As Object
                reader.GetValues(fields)
                Return fields
            End Using
        End Using
    End Function

    ''' <summary>The saved payment's response status, message, PG transaction id, payment mode and receipt no.</summary>
    Public Function Payment(ByVal transId As String) As Object()
        Return Row("SELECT opc_response_status, opc_response_message, opc_pg_transaction_id, opc_payment_mode, opc_pg_receipt_no FROM online_payment WHERE opc_key = $1", CInt(transId))
    End Function
End Module
