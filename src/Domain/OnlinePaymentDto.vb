Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' A payment as it is saved in table online_payment. OpcKey is its key, given by SavePayment.
    ''' </summary>
    Public Class OnlinePaymentDto
        Public Property OpcKey As Long
        Public Property UserCode As String
        Public Property Amount As Decimal
        Public Property MultiHospitalCode As String
        Public Property TransactionType As String
        Public Property TransactionInfo As String
        Public Property PtNo As String
        Public Property PortalUser As Integer
        Public Property TransactionFrom As String
        Public Property PgSlno As Integer
    End Class

    ''' <summary>
    ''' The gateway that answered for a payment.
    ''' </summary>
    Public Class PGInfo
        Public Property GatewayId As Integer
    End Class

    ''' <summary>
    ''' A gateway's answer for the payment whose key is OrderId; OrderInfo2 carries the payment mode.
    ''' </summary>
    Public Class PaymentResponseInfo
        Public Property OrderId As Long
        Public Property ResponseStatus As Boolean
        Public Property ResponseMessage As String
        Public Property PGTransactionId As String
        Public Property OrderInfo2 As String
        Public Property PGReceiptNo As String
    End Class

End Namespace
