Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Saves payments and the gateways' answers in table online_payment.
    ''' </summary>
    Public Class OnlinePaymentBLL

        ''' <summary>
        ''' Inserts one row and returns the same object with OpcKey filled from RETURNING opc_key,
        ''' so the caller's reference carries the new key too. The response columns and
        ''' opc_pg_receipt_no are not written here, so they start as NULL until
        ''' UpdateTransactionReference and UpdateOnlinePayment fill them.
        ''' </summary>
        Public Function SavePayment(ByVal details As OnlinePaymentDto) As OnlinePaymentDto
            Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString),
                  cmd As New NpgsqlCommand("INSERT INTO online_payment (opc_user_code, opc_amount, opc_hocode, opc_trans_type, opc_trans_info, opc_pt_no, opc_portal_user, opc_trans_from, opc_pgc_slno) " &
                                           "VALUES (@UserCode, @Amount, @HoCode, @TransType, @TransInfo, @PtNo, @PortalUser, @TransFrom, @PgSlno) RETURNING opc_key", con)
                ' String fields go through DbValue so that Nothing is stored as NULL. Amount,
                ' PortalUser and PgSlno are value types and are always sent as given, including 0.
                cmd.Parameters.AddWithValue("UserCode", DbValue(details.UserCode))
                cmd.Parameters.AddWithValue("Amount", details.Amount)
                cmd.Parameters.AddWithValue("HoCode", DbValue(details.MultiHospitalCode))
                cmd.Parameters.AddWithValue("TransType", DbValue(details.TransactionType))
                cmd.Parameters.AddWithValue("TransInfo", DbValue(details.TransactionInfo))
                cmd.Parameters.AddWithValue("PtNo", DbValue(details.PtNo))
                cmd.Parameters.AddWithValue("PortalUser", details.PortalUser)
                cmd.Parameters.AddWithValue("TransFrom", DbValue(details.TransactionFrom))
                cmd.Parameters.AddWithValue("PgSlno", details.PgSlno)
                con.Open()
                ' ExecuteScalar gives the new key as an Object, which is converted to Long when it
                ' is assigned to OpcKey.
                details.OpcKey = cmd.ExecuteScalar()
            End Using
            Return details
        End Function

        ''' <summary>Keeps the gateway's reference of the uploaded bill on the payment, which links the two.</summary>
        Public Sub UpdateTransactionReference(ByVal orderId As Long, ByVal transRefId As String)
            ' The update matches on opc_key alone. A key that has no row updates nothing and
            ' raises no error, because the row count from ExecuteNonQuery is not checked.
            Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString),
                  cmd As New NpgsqlCommand("UPDATE online_payment SET opc_pg_receipt_no = @ReceiptNo, opc_updated = now() WHERE opc_key = @OrderId", con)
                cmd.Parameters.AddWithValue("ReceiptNo", transRefId)
                cmd.Parameters.AddWithValue("OrderId", orderId)
                con.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>Records the gateway's answer on the payment that holds this reference and gateway.</summary>
        Public Sub UpdateOnlinePayment(ByVal pgInfo As PGInfo, ByVal responseInfo As PaymentResponseInfo)
            ' The row changes only when the key, the stored receipt number and the gateway all
            ' match, so an answer that carries another payment's reference leaves both rows as
            ' they were. A PGReceiptNo of Nothing is sent as NULL, and opc_pg_receipt_no = NULL is
            ' never true in SQL, so such an answer updates no row.
            Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString),
                  cmd As New NpgsqlCommand("UPDATE online_payment SET opc_response_status = @Status, opc_response_message = @Message, opc_pg_transaction_id = @PGTransactionId, " &
                                           "opc_payment_mode = @PaymentMode, opc_updated = now() WHERE opc_key = @OrderId AND opc_pg_receipt_no = @ReceiptNo AND opc_pgc_slno = @GatewayId", con)
                cmd.Parameters.AddWithValue("GatewayId", pgInfo.GatewayId)
                ' ResponseStatus is a Boolean, so the status column holds true or false once an
                ' answer is recorded, and NULL only before that.
                cmd.Parameters.AddWithValue("Status", responseInfo.ResponseStatus)
                cmd.Parameters.AddWithValue("Message", DbValue(responseInfo.ResponseMessage))
                cmd.Parameters.AddWithValue("PGTransactionId", DbValue(responseInfo.PGTransactionId))
                cmd.Parameters.AddWithValue("PaymentMode", DbValue(responseInfo.OrderInfo2))
                cmd.Parameters.AddWithValue("ReceiptNo", DbValue(responseInfo.PGReceiptNo))
                cmd.Parameters.AddWithValue("OrderId", responseInfo.OrderId)
                con.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Maps Nothing to DBNull.Value, which Npgsql sends as SQL NULL. An empty string stays an
        ''' empty string and is not turned into NULL.
        ''' </summary>
        Private Shared Function DbValue(ByVal value As Object) As Object
            Return If(value Is Nothing, DBNull.Value, value)
        End Function
    End Class

End Namespace
