''' <summary>
''' STAND-IN for the Pine Labs cloud and the card terminal that it commands, neither of which can be
''' had here. A gateway whose PGC_SENTURL is http://127.0.0.1:PORT/PineLabs.ashx reaches it at
''' /PineLabs.ashx/V1/UploadBilledTransaction, /V1/GetCloudBasedTxnStatus and /V1/CancelTransaction.
''' The uploaded bills are kept in memory; GET /PineLabs.ashx/Terminal/Pay?ref=REFERENCE&amp;mode=MODE
''' plays the card being paid on the terminal for a waiting bill.
''' </summary>
Public Class PineLabsCloud
    Implements IHttpHandler

    Private Class Bill
        Public Amount As Double
        Public State As String
        Public PaymentMode As String
        Public TransactionLogId As Long
    End Class

    Private Shared ReadOnly Bills As New Dictionary(Of Long, Bill)
    Private Shared LastNumber As Long = 1000

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim body As JObject = Nothing
        If context.Request.HttpMethod = "POST" Then body = JObject.Parse(New IO.StreamReader(context.Request.InputStream).ReadToEnd())
        Dim reply As Object
        SyncLock Bills
            Select Case context.Request.PathInfo
                Case "/V1/UploadBilledTransaction"
                    ' This stub reads only Amount from the upload and ignores the rest of the
                    ' body, including the merchant id and security token. The real Pine Labs cloud
                    ' rejects an upload whose credentials do not match the merchant.
                    Dim amount As Double = Val(body.Value(Of String)("Amount"))
                    If amount > 0 Then
                        LastNumber += 1
                        Bills(LastNumber) = New Bill With {.Amount = amount, .State = "Waiting"}
                        reply = New With {.ResponseCode = 0, .ResponseMessage = "APPROVED", .PlutusTransactionReferenceID = LastNumber}
                    Else
                        reply = New With {.ResponseCode = 2, .ResponseMessage = "INVALID AMOUNT", .PlutusTransactionReferenceID = 0}
                    End If
                Case "/V1/GetCloudBasedTxnStatus"
                    Dim reference As Long = body.Value(Of Long)("PlutusTransactionReferenceID")
                    Dim bill As Bill = Nothing
                    If Not Bills.TryGetValue(reference, bill) Then
                        reply = New With {.ResponseCode = 1, .ResponseMessage = "TRANSACTION NOT FOUND", .PlutusTransactionReferenceID = reference}
                    ElseIf bill.State = "Waiting" Then
                        reply = New With {.ResponseCode = 1001, .ResponseMessage = "TXN UPLOADED", .PlutusTransactionReferenceID = reference}
                    ElseIf bill.State = "Paid" Then
                        reply = New With {.ResponseCode = 0, .ResponseMessage = "TXN APPROVED", .PlutusTransactionReferenceID = reference,
                            .TransactionData = {New With {.Tag = "PaymentMode", .Value = bill.PaymentMode},
                                                New With {.Tag = "TransactionLogId", .Value = CStr(bill.TransactionLogId)},
                                                New With {.Tag = "Amount", .Value = CStr(bill.Amount)}}}
                    Else
                        reply = New With {.ResponseCode = 2, .ResponseMessage = "TXN CANCELLED", .PlutusTransactionReferenceID = reference}
                    End If
                Case "/V1/CancelTransaction"
                    Dim bill As Bill = Nothing
                    If Not Bills.TryGetValue(body.Value(Of Long)("PlutusTransactionReferenceID"), bill) Then
                        reply = New With {.ResponseCode = 1, .ResponseMessage = "TRANSACTION NOT FOUND"}
                    ElseIf bill.State = "Waiting" AndAlso Math.Round(bill.Amount) = Math.Round(body.Value(Of Double)("Amount")) Then
                        bill.State = "Cancelled"
                        reply = New With {.ResponseCode = 0, .ResponseMessage = "TXN CANCELLED"}
                    Else
                        reply = New With {.ResponseCode = 2, .ResponseMessage = "CANNOT CANCEL: TXN " & bill.State.ToUpper() & " FOR " & bill.Amount}
                    End If
                Case "/Terminal/Pay"
                    Dim bill As Bill = Nothing
                    If Bills.TryGetValue(CLng(Val(context.Request.QueryString("ref"))), bill) AndAlso bill.State = "Waiting" Then
                        LastNumber += 1
                        bill.State = "Paid"
                        bill.PaymentMode = If(context.Request.QueryString("mode"), "CARD")
                        bill.TransactionLogId = LastNumber
                        reply = New With {.Paid = True, .PaymentMode = bill.PaymentMode, .TransactionLogId = bill.TransactionLogId}
                    Else
                        reply = New With {.Paid = False}
                    End If
                Case Else
                    context.Response.StatusCode = 404
                    Return
            End Select
        End SyncLock
        context.Response.ContentType = "application/json"
        context.Response.Write(JsonConvert.SerializeObject(reply))
    End Sub
End Class
