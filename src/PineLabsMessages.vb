' Holds the data for three request and response exchanges: making a payment, cancelling one and
' asking for its status. Each class is a plain record in which every property reads and writes its
' own private field, with no validation, conversion or side effects, so any value, including
' Nothing or a negative number, is kept as given. The Long reference ID property returned by the
' payment response has the same name and type in the cancel and status requests and the status
' response, so it can be copied between them without conversion. Variable-length results arrive as
' lists of tag and value pairs.
Imports Newtonsoft.Json.Linq
Imports CylazaFx40.Sysatro.CAS.Core
Imports CylazaFx40.Sysatro.CAS.Core.Security

''' <summary>
''' Payment request; unset String properties stay Nothing and unset numeric ones stay 0, because
''' nothing here assigns defaults.
''' </summary>
Public Class PineLabPayRequest
    Private _TransactionNumber As String
    Public Property TransactionNumber() As String
        Get
            Return _TransactionNumber
        End Get
        Set(ByVal value As String)
            _TransactionNumber = value
        End Set
    End Property
    ''' <summary>
    ''' Integer defaulting to 0; no ordering or uniqueness between requests is enforced here.
    ''' </summary>
    Private _SequenceNumber As Integer
    Public Property SequenceNumber() As Integer
        Get
            Return _SequenceNumber
        End Get
        Set(ByVal value As Integer)
            _SequenceNumber = value
        End Set
    End Property
    Private _AllowedPaymentMode As String
    Public Property AllowedPaymentMode() As String
        Get
            Return _AllowedPaymentMode
        End Get
        Set(ByVal value As String)
            _AllowedPaymentMode = value
        End Set
    End Property
    Private _MerchantStorePosCode As String
    Public Property MerchantStorePosCode() As String
        Get
            Return _MerchantStorePosCode
        End Get
        Set(ByVal value As String)
            _MerchantStorePosCode = value
        End Set
    End Property
    ''' <summary>
    ''' The amount is kept as text, exactly as assigned, with no parsing, rounding or formatting.
    ''' The cancel request holds its amount as a Double, so moving a value between the two needs an
    ''' explicit conversion, e.g. the text "150.50" into the Double 150.5.
    ''' </summary>
    Private _Amount As String
    Public Property Amount() As String
        Get
            Return _Amount
        End Get
        Set(ByVal value As String)
            _Amount = value
        End Set
    End Property
    Private _UserID As String
    Public Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal value As String)
            _UserID = value
        End Set
    End Property
    ''' <summary>
    ''' Long rather than Integer, the same type used by the cancel and status requests, so the value
    ''' can be assigned across them directly.
    ''' </summary>
    Private _MerchantID As Long
    Public Property MerchantID() As Long
        Get
            Return _MerchantID
        End Get
        Set(ByVal value As Long)
            _MerchantID = value
        End Set
    End Property
    Private _SecurityToken As String
    Public Property SecurityToken() As String
        Get
            Return _SecurityToken
        End Get
        Set(ByVal value As String)
            _SecurityToken = value
        End Set
    End Property
    Private _IMEI As String
    Public Property IMEI() As String
        Get
            Return _IMEI
        End Get
        Set(ByVal value As String)
            _IMEI = value
        End Set
    End Property
    ''' <summary>
    ''' No range check: 0 is both the default and a value that can be set on purpose, and nothing
    ''' here tells the two apart.
    ''' </summary>
    Private _AutoCancelDurationInMinutes As Integer
    Public Property AutoCancelDurationInMinutes() As Integer
        Get
            Return _AutoCancelDurationInMinutes
        End Get
        Set(ByVal value As Integer)
            _AutoCancelDurationInMinutes = value
        End Set
    End Property

End Class
''' <summary>
''' Payment response; ResponseCode is a bare Integer with no mapping to success or failure in this
''' class.
''' </summary>
Public Class PineLabPayResponse
    Private _ResponseCode As Integer
    Public Property ResponseCode() As Integer
        Get
            Return _ResponseCode
        End Get
        Set(ByVal value As Integer)
            _ResponseCode = value
        End Set
    End Property
    Private _ResponseMessage As String
    Public Property ResponseMessage() As String
        Get
            Return _ResponseMessage
        End Get
        Set(ByVal value As String)
            _ResponseMessage = value
        End Set
    End Property
    ''' <summary>
    ''' A Long that defaults to 0 until assigned, so a 0 here cannot be told apart from a value that
    ''' was never set.
    ''' </summary>
    Private _PlutusTransactionReferenceID As Long
    Public Property PlutusTransactionReferenceID() As Long
        Get
            Return _PlutusTransactionReferenceID
        End Get
        Set(ByVal value As Long)
            _PlutusTransactionReferenceID = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing until a list is assigned, so readers must check for Nothing before enumerating. The
    ''' getter returns the stored list itself, so items added through it change this object.
    ''' </summary>
    Private _AdditionalInfo As List(Of AdditionalInfo)
    Public Property AdditionalInfo() As List(Of AdditionalInfo)
        Get
            Return _AdditionalInfo
        End Get
        Set(ByVal value As List(Of AdditionalInfo))
            _AdditionalInfo = value
        End Set
    End Property
End Class
''' <summary>
''' One tag and value pair, both kept as text; duplicate tags in a list are not detected here.
''' </summary>
Public Class AdditionalInfo
    Private _Tag As String
    Public Property Tag() As String
        Get
            Return _Tag
        End Get
        Set(ByVal value As String)
            _Tag = value
        End Set
    End Property
    Private _Value As String
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            _Value = value
        End Set
    End Property
End Class


''' <summary>
''' Cancel request; it repeats the identifying fields of the payment request and adds the reference
''' ID. Each instance holds its own copies, so changing one request's fields does not affect
''' another.
''' </summary>
Public Class PineLabCancelRequest
    Private _MerchantID As Long
    Public Property MerchantID() As Long
        Get
            Return _MerchantID
        End Get
        Set(ByVal value As Long)
            _MerchantID = value
        End Set
    End Property
    Private _SecurityToken As String
    Public Property SecurityToken() As String
        Get
            Return _SecurityToken
        End Get
        Set(ByVal value As String)
            _SecurityToken = value
        End Set
    End Property
    Private _IMEI As String
    Public Property IMEI() As String
        Get
            Return _IMEI
        End Get
        Set(ByVal value As String)
            _IMEI = value
        End Set
    End Property
    Private _MerchantStorePosCode As String
    Public Property MerchantStorePosCode() As String
        Get
            Return _MerchantStorePosCode
        End Get
        Set(ByVal value As String)
            _MerchantStorePosCode = value
        End Set
    End Property
    Private _PlutusTransactionReferenceID As Long
    Public Property PlutusTransactionReferenceID() As Long
        Get
            Return _PlutusTransactionReferenceID
        End Get
        Set(ByVal value As Long)
            _PlutusTransactionReferenceID = value
        End Set
    End Property
    ''' <summary>
    ''' Double, unlike the String amount in the payment request, so binary floating-point rounding
    ''' applies to amounts that are not exact binary fractions.
    ''' </summary>
    Private _Amount As Double
    Public Property Amount() As Double
        Get
            Return _Amount
        End Get
        Set(ByVal value As Double)
            _Amount = value
        End Set
    End Property
End Class
''' <summary>
''' Cancel response; it carries only a code and a message, with no reference ID or extra data.
''' </summary>
Public Class PineLabCancelResponse
    Private _ResponseCode As Integer
    Public Property ResponseCode() As Integer
        Get
            Return _ResponseCode
        End Get
        Set(ByVal value As Integer)
            _ResponseCode = value
        End Set
    End Property
    Private _ResponseMessage As String
    Public Property ResponseMessage() As String
        Get
            Return _ResponseMessage
        End Get
        Set(ByVal value As String)
            _ResponseMessage = value
        End Set
    End Property
End Class


''' <summary>
''' Status request; the same fields as the cancel request except the amount.
''' </summary>
Public Class PineLabStatusRequest
    Private _MerchantID As Long
    Public Property MerchantID() As Long
        Get
            Return _MerchantID
        End Get
        Set(ByVal value As Long)
            _MerchantID = value
        End Set
    End Property
    Private _SecurityToken As String
    Public Property SecurityToken() As String
        Get
            Return _SecurityToken
        End Get
        Set(ByVal value As String)
            _SecurityToken = value
        End Set
    End Property
    Private _IMEI As String
    Public Property IMEI() As String
        Get
            Return _IMEI
        End Get
        Set(ByVal value As String)
            _IMEI = value
        End Set
    End Property
    Private _MerchantStorePosCode As String
    Public Property MerchantStorePosCode() As String
        Get
            Return _MerchantStorePosCode
        End Get
        Set(ByVal value As String)
            _MerchantStorePosCode = value
        End Set
    End Property
    Private _PlutusTransactionReferenceID As Long
    Public Property PlutusTransactionReferenceID() As Long
        Get
            Return _PlutusTransactionReferenceID
        End Get
        Set(ByVal value As Long)
            _PlutusTransactionReferenceID = value
        End Set
    End Property
End Class
''' <summary>
''' Status response; it echoes a reference ID and adds a list of transaction details.
''' </summary>
Public Class PineLabStatusResponse
    Private _ResponseCode As Integer
    Public Property ResponseCode() As Integer
        Get
            Return _ResponseCode
        End Get
        Set(ByVal value As Integer)
            _ResponseCode = value
        End Set
    End Property
    Private _ResponseMessage As String
    Public Property ResponseMessage() As String
        Get
            Return _ResponseMessage
        End Get
        Set(ByVal value As String)
            _ResponseMessage = value
        End Set
    End Property
    Private _PlutusTransactionReferenceID As Long
    Public Property PlutusTransactionReferenceID() As Long
        Get
            Return _PlutusTransactionReferenceID
        End Get
        Set(ByVal value As Long)
            _PlutusTransactionReferenceID = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing until assigned, like the payment response's list; the getter hands out the stored
    ''' list, not a copy.
    ''' </summary>
    Private _TransactionData As List(Of TransactionDatum)
    Public Property TransactionData() As List(Of TransactionDatum)
        Get
            Return _TransactionData
        End Get
        Set(ByVal value As List(Of TransactionDatum))
            _TransactionData = value
        End Set
    End Property

End Class
''' <summary>
''' The same tag and value shape as AdditionalInfo, but a separate type, so a list of one cannot be
''' assigned to a property expecting the other without copying each pair.
''' </summary>
Public Class TransactionDatum
    Private _Tag As String
    Public Property Tag() As String
        Get
            Return _Tag
        End Get
        Set(ByVal value As String)
            _Tag = value
        End Set
    End Property
    Private _Value As String
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            _Value = value
        End Set
    End Property
End Class
