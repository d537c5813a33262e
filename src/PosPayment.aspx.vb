Imports System.Web
Imports System.Web.Services
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports Newtonsoft.Json

Partial Class Common_PosPayment
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page method for the browser. It stores a new POS payment record and loads the first gateway
    ''' row for the session's hospital and the given pgId. It then hands the gathered values to the
    ''' provider routine and returns the provider's reply. Status starts as "Initiating" and stays
    ''' so for any provider other than "PINELABS". Every exit path, success or exception, strips
    ''' SecurityToken and PostUrl before returning.
    ''' </summary>
    <WebMethod()>
    Public Shared Function PaymentRequest(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim ResponseDataDict As New Dictionary(Of String, String)
        Dim Gf As New GenFunction
        Try
            Dim paymentBLL As New OnlinePaymentBLL
            Dim portalUserBLL As New PortalUserBLL
            Dim details As New OnlinePaymentDto
            Dim dtGateways As DataTable

            ' UserCode and HoCode come from the ASP.NET session, so the method relies on session
            ' state being available to the page method.
            details.UserCode = HttpContext.Current.Session("UserCode")
            ' Val reads only the leading numeric part of the text, so "150.75" gives 150.75,
            ' "12abc" gives 12 and a non-numeric value gives 0. A missing "amount" key throws
            ' KeyNotFoundException, which the catch block turns into Status "Failed".
            details.Amount = CDec(Val(paramData("amount")))
            details.MultiHospitalCode = HttpContext.Current.Session("HoCode")
            details.TransactionType = "POS"
            details.TransactionInfo = "Device: " & paramData("deviceId")
            details.PtNo = paramData("ptno")
            details.PortalUser = 0
            details.TransactionFrom = paramData("module")
            details.PgSlno = paramData("pgId")

            ' SavePayment returns the DTO that is used from here on, and its OpcKey becomes the
            ' TransId sent to the provider. The save runs before the gateway lookup, so a missing
            ' configuration throws only after the record has been written.
            details = paymentBLL.SavePayment(details)
            ' Only the first returned row is used below, even if the lookup yields several.
            dtGateways = portalUserBLL.GetSavedGateways(details.MultiHospitalCode, paramData("pgId"), "P")

            Dim Provider As String
            If (dtGateways.Rows.Count > 0) Then
                ' Appending "" turns a DBNull column into an empty string, so a null column never
                ' throws here.
                ResponseDataDict.Add("MerchantId", (dtGateways.Rows(0).Item("PGC_MERCHANTKEY") & ""))
                ResponseDataDict.Add("SecurityToken", (dtGateways.Rows(0).Item("PGC_HASHKEY") & ""))
                ResponseDataDict.Add("PostUrl", (dtGateways.Rows(0).Item("PGC_SENTURL") & ""))
                ResponseDataDict.Add("PosProvider", (dtGateways.Rows(0).Item("PGC_SERVICEPROVIDER") & ""))
                ' Provider is assigned only in this branch; the Else branch throws, so Provider is
                ' always set when the Select Case below runs.
                Provider = dtGateways.Rows(0).Item("PGC_SERVICEPROVIDER") & ""
            Else
                Throw New Exception("Payment Gateway configuration not found")
            End If

            ResponseDataDict.Add("TransId", details.OpcKey)
            ResponseDataDict.Add("Status", "Initiating")
            ' The decimal amount is sent to the provider routine as text, and that routine parses
            ' it again with Val.
            ResponseDataDict.Add("Amount", CStr(details.Amount))
            ResponseDataDict.Add("DeviceId", paramData("deviceId"))
            ResponseDataDict.Add("PosStoreCode", paramData("posStoreCode"))
            ResponseDataDict.Add("User", paramData("user"))

            ' The match is exact and case-sensitive, so "PineLabs" would skip the provider call
            ' and return Status "Initiating".
            Select Case Provider
                Case "PINELABS"
                    ResponseDataDict = Common_PosPayment.PaymentRequest_PineLabs(ResponseDataDict)
                    ' The provider reference is stored against OpcKey only when the device upload
                    ' was accepted. A "Failed" result leaves the record without a reference.
                    If (ResponseDataDict("Status") = "Initiated") Then
                        paymentBLL.UpdateTransactionReference(details.OpcKey, ResponseDataDict("TransRefId"))
                    End If
            End Select

            ' These two entries hold the gateway hash key and the provider base URL. They are only
            ' needed by the server-side provider call and are removed so they are not returned to
            ' the browser. Remove on an absent key does nothing.
            ResponseDataDict.Remove("SecurityToken")
            ResponseDataDict.Remove("PostUrl")
            Return ResponseDataDict

        Catch ex As Exception
            ' The exception may occur before or after Status was added, so both cases are handled.
            ' Any keys already added, such as MerchantId or TransId, are still returned alongside
            ' "Failed".
            If ResponseDataDict.ContainsKey("Status") Then
                ResponseDataDict("Status") = "Failed"
            Else
                ResponseDataDict.Add("Status", "Failed")
            End If
            Gf.AddToLogFile(ex.Message, ex, "", "")
            ResponseDataDict.Remove("SecurityToken")
            ResponseDataDict.Remove("PostUrl")
            Return ResponseDataDict
        End Try

    End Function

    ''' <summary>
    ''' Page method that polls the provider for a transaction identified by the client-supplied
    ''' transRefId. When the provider returns anything other than "Not Paid", it writes the outcome
    ''' to the payment record through UpdateOnlinePayment, keyed by the client's transId. The
    ''' gateway row must also carry a non-empty SW_CODE, otherwise the method reports "Failed".
    ''' </summary>
    <WebMethod()>
    Public Shared Function PaymentStatus(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim ResponseDataDict As New Dictionary(Of String, String)
        Dim Gf As New GenFunction
        Try
            Dim paymentBLL As New OnlinePaymentBLL
            Dim portalUserBLL As New PortalUserBLL
            Dim details As New OnlinePaymentDto
            Dim dtGateways As DataTable

            ' Starts empty so the check below fails whenever SW_CODE is absent or DBNull.
            Dim swCode As String = ""

            details.UserCode = HttpContext.Current.Session("UserCode")
            details.MultiHospitalCode = HttpContext.Current.Session("HoCode")
            details.TransactionType = "POS"
            details.TransactionInfo = "Device: " & paramData("deviceId")
            details.PortalUser = 0
            ' Unlike PaymentRequest, no record is created here; the DTO only supplies the hospital
            ' code for the gateway lookup.
            dtGateways = portalUserBLL.GetSavedGateways(details.MultiHospitalCode, paramData("pgId"), "P")

            Dim Provider As String
            If (dtGateways.Rows.Count > 0) Then
                ResponseDataDict.Add("MerchantId", (dtGateways.Rows(0).Item("PGC_MERCHANTKEY") & ""))
                ResponseDataDict.Add("SecurityToken", (dtGateways.Rows(0).Item("PGC_HASHKEY") & ""))
                ResponseDataDict.Add("PostUrl", (dtGateways.Rows(0).Item("PGC_SENTURL") & ""))
                ResponseDataDict.Add("PosProvider", (dtGateways.Rows(0).Item("PGC_SERVICEPROVIDER") & ""))
                Provider = dtGateways.Rows(0).Item("PGC_SERVICEPROVIDER") & ""
                swCode = dtGateways.Rows(0).Item("SW_CODE") & ""
            Else
                Throw New Exception("Payment Gateway configuration not found")
            End If

            ' A gateway row without a swiping-machine code is treated like a missing configuration
            ' and ends in the catch block.
            If (String.IsNullOrEmpty(swCode)) Then
                Throw New Exception("Swiping machine not set against Payment Gateway")
            End If

            ResponseDataDict.Add("Status", "Checking")
            ResponseDataDict.Add("DeviceId", paramData("deviceId"))
            ResponseDataDict.Add("PosStoreCode", paramData("posStoreCode"))
            ' The lowercase key "transRefId" is what PaymentStatus_PineLabs reads and, on code 0,
            ' overwrites.
            ResponseDataDict.Add("transRefId", paramData("transRefId"))
            ResponseDataDict.Add("swCode", swCode)

            Select Case Provider
                Case "PINELABS"
                    ResponseDataDict = Common_PosPayment.PaymentStatus_PineLabs(ResponseDataDict)

                    ' "Success", "Invalid Transaction" and "Failed" all lead to an update. Only
                    ' "Not Paid" leaves the record untouched so the client can poll again.
                    If (Not ResponseDataDict("Status") = "Not Paid") Then
                        Dim pgInfo As New PGInfo
                        Dim responseInfo As New PaymentResponseInfo

                        pgInfo.GatewayId = paramData("pgId")
                        responseInfo.OrderId = paramData("transId")
                        ' Only "Success" counts as a successful response; for example, "Invalid
                        ' Transaction" records ResponseStatus False.
                        responseInfo.ResponseStatus = (ResponseDataDict("Status") = "Success")
                        ' These lookups need ResponseMsg, TransactionLogId and PaymentMode to
                        ' exist. When PaymentStatus_PineLabs ended in its own catch block they are
                        ' absent, so the lookup throws and the outer handler returns "Failed"
                        ' without calling UpdateOnlinePayment.
                        responseInfo.ResponseMessage = ResponseDataDict("ResponseMsg")
                        responseInfo.PGTransactionId = ResponseDataDict("TransactionLogId")
                        responseInfo.OrderInfo2 = ResponseDataDict("PaymentMode")
                        ' On non-zero provider codes the provider routine writes "TransRefId" with
                        ' a capital T, a separate key in this case-sensitive dictionary, so this
                        ' reads the value the client sent.
                        responseInfo.PGReceiptNo = ResponseDataDict("transRefId")
                        paymentBLL.UpdateOnlinePayment(pgInfo, responseInfo)
                    End If
            End Select

            ResponseDataDict.Remove("SecurityToken")
            ResponseDataDict.Remove("PostUrl")
            Return ResponseDataDict

        Catch ex As Exception
            If ResponseDataDict.ContainsKey("Status") Then
                ResponseDataDict("Status") = "Failed"
            Else
                ResponseDataDict.Add("Status", "Failed")
            End If
            Gf.AddToLogFile(ex.Message, ex, "", "")
            ResponseDataDict.Remove("SecurityToken")
            ResponseDataDict.Remove("PostUrl")
            Return ResponseDataDict
        End Try

    End Function

    ''' <summary>
    ''' Page method that asks the provider to cancel a transaction given by transRefId and amount.
    ''' It touches no payment record; the provider routine's Status is returned as is, after the
    ''' gateway secrets are removed.
    ''' </summary>
    <WebMethod()>
    Public Shared Function CancelPayment(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim ResponseDataDict As New Dictionary(Of String, String)
        Dim Gf As New GenFunction
        Try
            Dim portalUserBLL As New PortalUserBLL
            Dim details As New OnlinePaymentDto
            Dim dtGateways As DataTable

            details.UserCode = HttpContext.Current.Session("UserCode")
            details.MultiHospitalCode = HttpContext.Current.Session("HoCode")
            details.TransactionType = "POS"
            details.TransactionInfo = "Device: " & paramData("deviceId")
            details.PortalUser = 0
            dtGateways = portalUserBLL.GetSavedGateways(details.MultiHospitalCode, paramData("pgId"), "P")

            Dim Provider As String
            If (dtGateways.Rows.Count > 0) Then
                ResponseDataDict.Add("MerchantId", (dtGateways.Rows(0).Item("PGC_MERCHANTKEY") & ""))
                ResponseDataDict.Add("SecurityToken", (dtGateways.Rows(0).Item("PGC_HASHKEY") & ""))
                ResponseDataDict.Add("PostUrl", (dtGateways.Rows(0).Item("PGC_SENTURL") & ""))
                ResponseDataDict.Add("PosProvider", (dtGateways.Rows(0).Item("PGC_SERVICEPROVIDER") & ""))
                Provider = dtGateways.Rows(0).Item("PGC_SERVICEPROVIDER") & ""
            Else
                Throw New Exception("Payment Gateway configuration not found")
            End If

            ResponseDataDict.Add("Status", "Checking")
            ' Val then CStr turns the amount into a Double's text, for example "150.75", which
            ' PaymentCancel_PineLabs parses again.
            ResponseDataDict.Add("Amount", CStr(Val(paramData("amount"))))
            ResponseDataDict.Add("DeviceId", paramData("deviceId"))
            ResponseDataDict.Add("PosStoreCode", paramData("posStoreCode"))
            ResponseDataDict.Add("transRefId", paramData("transRefId"))

            Select Case Provider
                Case "PINELABS"
                    ResponseDataDict = Common_PosPayment.PaymentCancel_PineLabs(ResponseDataDict)
            End Select

            ResponseDataDict.Remove("SecurityToken")
            ResponseDataDict.Remove("PostUrl")
            Return ResponseDataDict

        Catch ex As Exception
            If ResponseDataDict.ContainsKey("Status") Then
                ResponseDataDict("Status") = "Failed"
            Else
                ResponseDataDict.Add("Status", "Failed")
            End If
            Gf.AddToLogFile(ex.Message, ex, "", "")
            ResponseDataDict.Remove("SecurityToken")
            ResponseDataDict.Remove("PostUrl")
            Return ResponseDataDict
        End Try

    End Function

#Region "Pine Labs"
    ''' <summary>
    ''' Builds the device upload request from the dictionary prepared by PaymentRequest, posts it as
    ''' JSON and records the result in the same dictionary instance, which is also the return value.
    ''' Callers read Status ("Initiated" or "Failed"), TransRefId and ResponseMsg. Any exception,
    ''' including a missing key or a non-numeric MerchantId, is logged and returned as Status
    ''' "Failed".
    ''' </summary>
    Public Shared Function PaymentRequest_PineLabs(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim Gf As New GenFunction
        Try
            Dim request As New PineLabPayRequest, response As PineLabPayResponse

            With request
                ' TransId carries the OpcKey of the stored payment record.
                .TransactionNumber = paramData("TransId")
                .SequenceNumber = 1
                .AllowedPaymentMode = 0
                .MerchantStorePosCode = paramData("PosStoreCode")
                ' The amount is sent in hundredths, for example "150.75" gives 150.75 * 100 =
                ' 15075.
                .Amount = Val(paramData("Amount")) * 100
                .UserID = paramData("User")
                ' CLng throws on an empty or non-numeric merchant key, which ends in the catch
                ' block.
                .MerchantID = CLng(paramData("MerchantId"))
                .SecurityToken = paramData("SecurityToken")
                .IMEI = paramData("DeviceId")
                .AutoCancelDurationInMinutes = 5
            End With

            Dim jsonRequest As String = JsonConvert.SerializeObject(request)
            Dim jsonResponse As String = ""
            Dim headers As New Dictionary(Of String, String)
            headers.Add("Content-Type", "application/json")

            ' The configured base URL gets the upload path appended. SendRequest's Boolean decides
            ' the branch, and jsonResponse is read only when it returns True.
            If (Gf.SendRequest(paramData("PostUrl") & "/V1/UploadBilledTransaction", jsonRequest, "POST", jsonResponse, headers)) Then
                response = JsonConvert.DeserializeObject(Of PineLabPayResponse)(jsonResponse)

                ' Code 0 is the only code treated as accepted. Any other code keeps the provider
                ' message but sets TransRefId to "0" and Status to "Failed".
                If (response.ResponseCode = 0) Then
                    ' The Dictionary indexer adds the key when it is missing, so assigning
                    ' TransRefId and ResponseMsg cannot throw on a first write.
                    paramData("TransRefId") = CStr(response.PlutusTransactionReferenceID)
                    paramData("ResponseMsg") = response.ResponseMessage
                    If (paramData.ContainsKey("Status")) Then
                        paramData("Status") = "Initiated"
                    Else
                        paramData.Add("Status", "Initiated")
                    End If

                Else
                    paramData("TransRefId") = "0"
                    paramData("ResponseMsg") = response.ResponseMessage
                    If (paramData.ContainsKey("Status")) Then
                        paramData("Status") = "Failed"
                    Else
                        paramData.Add("Status", "Failed")
                    End If
                End If

            Else
                Throw New Exception("Send Request failed")
            End If

            Return paramData

        Catch ex As Exception
            If paramData.ContainsKey("Status") Then
                paramData("Status") = "Failed"
            Else
                paramData.Add("Status", "Failed")
            End If
            Gf.AddToLogFile(ex.Message, ex, "", "")
            Return paramData
        End Try

    End Function

    ''' <summary>
    ''' Queries the status of one cloud transaction and maps the provider's code onto Status. Code 0
    ''' gives "Success", 1001 gives "Not Paid", 1 gives "Invalid Transaction" and any other code
    ''' gives "Failed". Each mapped branch also leaves PaymentMode, TransactionLogId and PaidAmount
    ''' in the dictionary, which PaymentStatus reads afterwards.
    ''' </summary>
    Public Shared Function PaymentStatus_PineLabs(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim Gf As New GenFunction
        Try
            Dim request As New PineLabStatusRequest, response As PineLabStatusResponse

            With request
                .MerchantStorePosCode = paramData("PosStoreCode")
                .MerchantID = CLng(paramData("MerchantId"))
                .SecurityToken = paramData("SecurityToken")
                .IMEI = paramData("DeviceId")
                ' Val turns a missing-digit or non-numeric reference into 0 rather than throwing,
                ' so the provider is queried with reference 0.
                .PlutusTransactionReferenceID = CLng(Val(paramData("transRefId")))
            End With

            Dim jsonRequest As String = JsonConvert.SerializeObject(request)
            Dim jsonResponse As String = ""
            Dim headers As New Dictionary(Of String, String)
            headers.Add("Content-Type", "application/json")

            If (Gf.SendRequest(paramData("PostUrl") & "/V1/GetCloudBasedTxnStatus", jsonRequest, "POST", jsonResponse, headers)) Then
                response = JsonConvert.DeserializeObject(Of PineLabStatusResponse)(jsonResponse)

                If (response.ResponseCode = 0) Then
                    ' Only this branch writes the lowercase "transRefId", replacing the client
                    ' value with the provider's reference.
                    paramData("transRefId") = CStr(response.PlutusTransactionReferenceID)
                    paramData("ResponseMsg") = response.ResponseMessage
                    If (paramData.ContainsKey("Status")) Then
                        paramData("Status") = "Success"
                    Else
                        paramData.Add("Status", "Success")
                    End If

                    ' Only the three listed tags are copied and other tags are ignored; the Amount
                    ' tag is stored as PaidAmount. Add throws on a repeated tag, and a Nothing
                    ' TransactionData throws too; either ends in the catch block as "Failed" with
                    ' only some keys set.
                    For Each data As TransactionDatum In response.TransactionData
                        Select Case data.Tag
                            Case "PaymentMode"
                                paramData.Add("PaymentMode", data.Value)
                            Case "TransactionLogId"
                                paramData.Add("TransactionLogId", data.Value)
                            Case "Amount"
                                paramData.Add("PaidAmount", data.Value)
                        End Select
                    Next

                ElseIf (response.ResponseCode = 1001) Then
                    ' Written as "TransRefId", which is distinct from the "transRefId" key, so the
                    ' caller's lowercase value stays unchanged in this branch and the two below.
                    paramData("TransRefId") = CStr(response.PlutusTransactionReferenceID)
                    paramData("ResponseMsg") = response.ResponseMessage
                    If (paramData.ContainsKey("Status")) Then
                        paramData("Status") = "Not Paid"
                    Else
                        paramData.Add("Status", "Not Paid")
                    End If
                    ' Placeholder values keep the later lookups in PaymentStatus from failing. Add
                    ' is safe here because PaymentStatus never supplies these keys.
                    paramData.Add("PaymentMode", "")
                    paramData.Add("TransactionLogId", "")
                    paramData.Add("PaidAmount", "0")

                ElseIf (response.ResponseCode = 1) Then
                    paramData("TransRefId") = CStr(response.PlutusTransactionReferenceID)
                    paramData("ResponseMsg") = response.ResponseMessage
                    If (paramData.ContainsKey("Status")) Then
                        paramData("Status") = "Invalid Transaction"
                    Else
                        paramData.Add("Status", "Invalid Transaction")
                    End If
                    ' Same placeholders as the "Not Paid" branch, so every non-exception path
                    ' leaves the same set of keys.
                    paramData.Add("PaymentMode", "")
                    paramData.Add("TransactionLogId", "")
                    paramData.Add("PaidAmount", "0")

                Else
                    paramData("TransRefId") = CStr(response.PlutusTransactionReferenceID)
                    paramData("ResponseMsg") = response.ResponseMessage
                    If (paramData.ContainsKey("Status")) Then
                        paramData("Status") = "Failed"
                    Else
                        paramData.Add("Status", "Failed")
                    End If
                    ' Any code other than 0, 1001 and 1 falls here and is reported as "Failed"
                    ' with empty payment details.
                    paramData.Add("PaymentMode", "")
                    paramData.Add("TransactionLogId", "")
                    paramData.Add("PaidAmount", "0")

                End If

            Else
                Throw New Exception("Send Request failed")
            End If

            Return paramData

        Catch ex As Exception
            If paramData.ContainsKey("Status") Then
                paramData("Status") = "Failed"
            Else
                paramData.Add("Status", "Failed")
            End If
            Gf.AddToLogFile(ex.Message, ex, "", "")
            Return paramData
        End Try

    End Function

    ''' <summary>
    ''' Sends a cancel request for a cloud transaction and maps the provider's code onto Status.
    ''' Code 0 gives "Success", 1001 gives "Not Paid", 1 gives "Transaction Not Found" and any other
    ''' code gives "Failed to Cancel". Exceptions give "Failed", so callers see two distinct failure
    ''' labels depending on whether the provider answered.
    ''' </summary>
    Public Shared Function PaymentCancel_PineLabs(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim Gf As New GenFunction
        Try
            Dim request As New PineLabCancelRequest, response As PineLabCancelResponse

            With request
                .MerchantStorePosCode = paramData("PosStoreCode")
                .MerchantID = CLng(paramData("MerchantId"))
                .SecurityToken = paramData("SecurityToken")
                .IMEI = paramData("DeviceId")
                ' A missing or non-numeric reference becomes 0 through Val instead of throwing.
                .PlutusTransactionReferenceID = CLng(Val(paramData("transRefId")))
                ' Uses the same hundredths scaling as the payment upload, so the cancel amount
                ' matches the uploaded amount only when both requests receive the same rupee
                ' value.
                .Amount = Val(paramData("Amount")) * 100
            End With

            Dim jsonRequest As String = JsonConvert.SerializeObject(request)
            Dim jsonResponse As String = ""
            Dim headers As New Dictionary(Of String, String)
            headers.Add("Content-Type", "application/json")

            If (Gf.SendRequest(paramData("PostUrl") & "/V1/CancelTransaction", jsonRequest, "POST", jsonResponse, headers)) Then
                response = JsonConvert.DeserializeObject(Of PineLabCancelResponse)(jsonResponse)

                ' Unlike the status call, the cancel branches record only ResponseMsg and Status;
                ' no reference or payment details are copied back.
                If (response.ResponseCode = 0) Then
                    paramData("ResponseMsg") = response.ResponseMessage
                    If (paramData.ContainsKey("Status")) Then
                        paramData("Status") = "Success"
                    Else
                        paramData.Add("Status", "Success")
                    End If

                ElseIf (response.ResponseCode = 1001) Then
                    paramData("ResponseMsg") = response.ResponseMessage
                    If (paramData.ContainsKey("Status")) Then
                        paramData("Status") = "Not Paid"
                    Else
                        paramData.Add("Status", "Not Paid")
                    End If

                ElseIf (response.ResponseCode = 1) Then
                    paramData("ResponseMsg") = response.ResponseMessage
                    If (paramData.ContainsKey("Status")) Then
                        paramData("Status") = "Transaction Not Found"
                    Else
                        paramData.Add("Status", "Transaction Not Found")
                    End If

                Else
                    paramData("ResponseMsg") = response.ResponseMessage
                    If (paramData.ContainsKey("Status")) Then
                        paramData("Status") = "Failed to Cancel"
                    Else
                        paramData.Add("Status", "Failed to Cancel")
                    End If

                End If

            Else
                Throw New Exception("Send Request failed")
            End If

            Return paramData

        Catch ex As Exception
            ' The same dictionary instance is returned, so the caller's entries survive with
            ' Status forced to "Failed" and the error written to the log.
            If paramData.ContainsKey("Status") Then
                paramData("Status") = "Failed"
            Else
                paramData.Add("Status", "Failed")
            End If
            Gf.AddToLogFile(ex.Message, ex, "", "")
            Return paramData
        End Try

    End Function
#End Region

End Class
