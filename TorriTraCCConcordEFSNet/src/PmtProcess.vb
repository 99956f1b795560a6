' Wraps the EFSnet2 web service proxy so that callers run payment operations by setting String
' properties on one object and then calling one method per operation. Each method creates a fresh
' proxy and points it at LiveURL only when Mode is LiveMode, and at TestURL otherwise. It then
' passes the current property values as request arguments and private fields as the trailing
' result arguments, and stores the converted return value in ResponseCode. Request and result
' values share one instance, so a value left by one call, such as TransactionID, is what a later
' call like VoidTransaction sends unless the caller overwrites it first.
Option Strict On
Option Explicit On

''' <summary>
''' Holds no connection between calls, because every operation builds and discards its own proxy.
''' Only this object's fields carry state from one call to the next, so changes to TestURL, LiveURL
''' or Mode take effect on the next call.
''' </summary>
Public Class PmtProcess

    ''' <summary>
    ''' Both endpoints are read when each operation runs, not when the instance is created.
    ''' Replacing one through TestURL or LiveURL therefore redirects every later call that selects
    ''' it.
    ''' </summary>
    Private m_TestURL As String = "https://testefsnet.concordebiz.com/EFSnet2.wsdl"
    Private m_LiveURL As String = "https://efsnet.concordebiz.com/EFSnet2.wsdl"

    ''' <summary>
    ''' Every request and result value is a String that starts empty. An input the caller never sets
    ''' is sent as an empty string rather than Nothing, but a setter given Nothing stores Nothing,
    ''' and that is what gets sent.
    ''' </summary>
    Private m_AccountNumber As String = ""
    Private m_ApplicationID As String = ""
    Private m_ApprovalNumber As String = ""
    Private m_ApprovedAmount As String = ""
    Private m_ApprovedCount As String = ""
    Private m_AuthorizationNumber As String = ""
    Private m_AVSResponseCode As String = ""
    ''' <summary>
    ''' Only the gift card operations pass this field. After any other call it still holds whatever
    ''' the last gift card call left in it.
    ''' </summary>
    Private m_BalanceAmount As String = ""
    Private m_BillingAddress As String = ""
    Private m_BillingCity As String = ""
    Private m_BillingCountry As String = ""
    Private m_BillingEmail As String = ""
    Private m_BillingName As String = ""
    Private m_BillingPhone As String = ""
    Private m_BillingPostalCode As String = ""
    Private m_BillingState As String = ""
    Private m_CardVerificationValue As String = ""
    Private m_CashBackAmount As String = ""
    Private m_CashierNumber As String = ""
    Private m_CheckNumber As String = ""
    Private m_ClientIPAddress As String = ""
    Private m_Currency As String = ""
    Private m_CVVResponseCode As String = ""
    Private m_DeclinedCount As String = ""
    ''' <summary>
    ''' Sent only by QueryTransactions and QueryTransactionTotals. Every other operation ignores it.
    ''' </summary>
    Private m_DeliveryMethod As String = ""
    Private m_ErrorCount As String = ""
    Private m_ExpirationMonth As String = ""
    Private m_ExpirationYear As String = ""
    Private m_ItemCount As String = ""
    Private m_KeySerialNumber As String = ""
    Private m_MICR As String = ""
    Private m_OriginalTransactionAmount As String = ""
    Private m_OriginalTransactionID As String = ""
    Private m_ParentTransactionID As String = ""
    Private m_PendingCount As String = ""
    ''' <summary>
    ''' PINData, KeySerialNumber, SignatureData, SignatureAlgorithm and PrivateData are sent only by
    ''' DebitCardCharge and DebitCardCredit.
    ''' </summary>
    Private m_PINData As String = ""
    Private m_PrivateData As String = ""
    ''' <summary>
    ''' QueryData, QueryDataSize and ItemCount are the result fields of the two query operations and
    ''' are passed by no other call.
    ''' </summary>
    Private m_QueryData As String = ""
    Private m_QueryDataSize As String = ""
    Private m_ReferenceNumber As String = ""
    ''' <summary>
    ''' Set from each operation's return value through the ResponseCode property rather than as an
    ''' argument. It is the one result that every operation produces in the same way.
    ''' </summary>
    Private m_ResponseCode As String = ""
    ''' <summary>
    ''' ResultCode and ResultMessage are trailing result fields in every operation except the two
    ''' query calls. After a query, both still hold whatever the previous call left.
    ''' </summary>
    Private m_ResultCode As String = ""
    Private m_ResultMessage As String = ""
    Private m_RoutingNumber As String = ""
    Private m_SalesTaxAmount As String = ""
    Private m_ShippingAddress As String = ""
    Private m_ShippingCity As String = ""
    Private m_ShippingCountry As String = ""
    Private m_ShippingEmail As String = ""
    Private m_ShippingName As String = ""
    Private m_ShippingPhone As String = ""
    Private m_ShippingPostalCode As String = ""
    Private m_ShippingState As String = ""
    Private m_SignatureAlgorithm As String = ""
    Private m_SignatureData As String = ""
    Private m_StoreID As String = ""
    ''' <summary>
    ''' StoreID, StoreKey and ApplicationID are always the first three arguments, in that order, for
    ''' every operation.
    ''' </summary>
    Private m_StoreKey As String = ""
    Private m_TerminalID As String = ""
    Private m_Track1 As String = ""
    Private m_Track2 As String = ""
    Private m_TransactionAmount As String = ""
    Private m_TransactionCount As String = ""
    Private m_TransactionDate As String = ""
    Private m_TransactionDateBegin As String = ""
    Private m_TransactionDateEnd As String = ""
    ''' <summary>
    ''' Passed as a result field by most operations, but sent as a request value through the
    ''' TransactionID property by VoidTransaction and both queries. An ID left by an earlier call is
    ''' resent unless the caller replaces it.
    ''' </summary>
    Private m_TransactionID As String = ""
    Private m_TransactionTime As String = ""
    Private m_TransactionTimeBegin As String = ""
    Private m_TransactionTimeEnd As String = ""
    Private m_TransactionType As String = ""
    Private m_TransactionStatus As String = ""
    Private m_UsedCount As String = ""
    ''' <summary>
    ''' Defaults to TestMode, so a new instance uses the test endpoint until Mode is set to
    ''' LiveMode.
    ''' </summary>
    Private m_mode As ProcessingMode = ProcessingMode.TestMode

    ''' <summary>
    ''' Each property is a plain pass-through to its field, with no validation, trimming or
    ''' formatting. Amounts, dates, times and expiry values reach the service exactly as the caller
    ''' set them.
    ''' </summary>
    Public Property AccountNumber() As String
        Get
            Return m_AccountNumber
        End Get
        Set(ByVal Value As String)
            m_AccountNumber = Value
        End Set
    End Property

    Public Property ApplicationID() As String
        Get
            Return m_ApplicationID
        End Get
        Set(ByVal Value As String)
            m_ApplicationID = Value
        End Set
    End Property

    Public Property ApprovalNumber() As String
        Get
            Return m_ApprovalNumber
        End Get
        Set(ByVal Value As String)
            m_ApprovalNumber = Value
        End Set
    End Property

    Public Property ApprovedAmount() As String
        Get
            Return m_ApprovedAmount
        End Get
        Set(ByVal Value As String)
            m_ApprovedAmount = Value
        End Set
    End Property

    Public Property ApprovedCount() As String
        Get
            Return m_ApprovedCount
        End Get
        Set(ByVal Value As String)
            m_ApprovedCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Written as a result field by CreditCardAuthorize, CreditCardCharge and both debit card
    ''' calls, but sent as a request value by CreditCardVoiceAuthorize. Set it explicitly before a
    ''' voice authorization so that a number from an earlier call is not sent by accident.
    ''' </summary>
    Public Property AuthorizationNumber() As String
        Get
            Return m_AuthorizationNumber
        End Get
        Set(ByVal Value As String)
            m_AuthorizationNumber = Value
        End Set
    End Property

    Public Property AVSResponseCode() As String
        Get
            Return m_AVSResponseCode
        End Get
        Set(ByVal Value As String)
            m_AVSResponseCode = Value
        End Set
    End Property

    Public Property BalanceAmount() As String
        Get
            Return m_BalanceAmount
        End Get
        Set(ByVal Value As String)
            m_BalanceAmount = Value
        End Set
    End Property

    Public Property BillingAddress() As String
        Get
            Return m_BillingAddress
        End Get
        Set(ByVal Value As String)
            m_BillingAddress = Value
        End Set
    End Property

    Public Property BillingCity() As String
        Get
            Return m_BillingCity
        End Get
        Set(ByVal Value As String)
            m_BillingCity = Value
        End Set
    End Property

    Public Property BillingCountry() As String
        Get
            Return m_BillingCountry
        End Get
        Set(ByVal Value As String)
            m_BillingCountry = Value
        End Set
    End Property

    Public Property BillingEmail() As String
        Get
            Return m_BillingEmail
        End Get
        Set(ByVal Value As String)
            m_BillingEmail = Value
        End Set
    End Property

    Public Property BillingName() As String
        Get
            Return m_BillingName
        End Get
        Set(ByVal Value As String)
            m_BillingName = Value
        End Set
    End Property

    Public Property BillingPhone() As String
        Get
            Return m_BillingPhone
        End Get
        Set(ByVal Value As String)
            m_BillingPhone = Value
        End Set
    End Property

    Public Property BillingPostalCode() As String
        Get
            Return m_BillingPostalCode
        End Get
        Set(ByVal Value As String)
            m_BillingPostalCode = Value
        End Set
    End Property

    Public Property BillingState() As String
        Get
            Return m_BillingState
        End Get
        Set(ByVal Value As String)
            m_BillingState = Value
        End Set
    End Property

    Public Property CardVerificationValue() As String
        Get
            Return m_CardVerificationValue
        End Get
        Set(ByVal Value As String)
            m_CardVerificationValue = Value
        End Set
    End Property

    Public Property CashBackAmount() As String
        Get
            Return m_CashBackAmount
        End Get
        Set(ByVal Value As String)
            m_CashBackAmount = Value
        End Set
    End Property

    Public Property CashierNumber() As String
        Get
            Return m_CashierNumber
        End Get
        Set(ByVal Value As String)
            m_CashierNumber = Value
        End Set
    End Property

    Public Property CheckNumber() As String
        Get
            Return m_CheckNumber
        End Get
        Set(ByVal Value As String)
            m_CheckNumber = Value
        End Set
    End Property

    Public Property ClientIPAddress() As String
        Get
            Return m_ClientIPAddress
        End Get
        Set(ByVal Value As String)
            m_ClientIPAddress = Value
        End Set
    End Property

    Public Property Currency() As String
        Get
            Return m_Currency
        End Get
        Set(ByVal Value As String)
            m_Currency = Value
        End Set
    End Property

    Public Property CVVResponseCode() As String
        Get
            Return m_CVVResponseCode
        End Get
        Set(ByVal Value As String)
            m_CVVResponseCode = Value
        End Set
    End Property

    Public Property DeclinedCount() As String
        Get
            Return m_DeclinedCount
        End Get
        Set(ByVal Value As String)
            m_DeclinedCount = Value
        End Set
    End Property

    Public Property DeliveryMethod() As String
        Get
            Return m_DeliveryMethod
        End Get
        Set(ByVal Value As String)
            m_DeliveryMethod = Value
        End Set
    End Property

    Public Property ErrorCount() As String
        Get
            Return m_ErrorCount
        End Get
        Set(ByVal Value As String)
            m_ErrorCount = Value
        End Set
    End Property

    Public Property ExpirationMonth() As String
        Get
            Return m_ExpirationMonth
        End Get
        Set(ByVal Value As String)
            m_ExpirationMonth = Value
        End Set
    End Property

    Public Property ExpirationYear() As String
        Get
            Return m_ExpirationYear
        End Get
        Set(ByVal Value As String)
            m_ExpirationYear = Value
        End Set
    End Property

    Public Property ItemCount() As String
        Get
            Return m_ItemCount
        End Get
        Set(ByVal Value As String)
            m_ItemCount = Value
        End Set
    End Property

    Public Property KeySerialNumber() As String
        Get
            Return m_KeySerialNumber
        End Get
        Set(ByVal Value As String)
            m_KeySerialNumber = Value
        End Set
    End Property

    Public Property MICR() As String
        Get
            Return m_MICR
        End Get
        Set(ByVal Value As String)
            m_MICR = Value
        End Set
    End Property

    Public Property OriginalTransactionAmount() As String
        Get
            Return m_OriginalTransactionAmount
        End Get
        Set(ByVal Value As String)
            m_OriginalTransactionAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed only through its property, never among the trailing result fields. The caller must
    ''' set it, together with OriginalTransactionAmount, before CreditCardSettle, CreditCardRefund
    ''' or GiftCardRefund, and both queries send it as well.
    ''' </summary>
    Public Property OriginalTransactionID() As String
        Get
            Return m_OriginalTransactionID
        End Get
        Set(ByVal Value As String)
            m_OriginalTransactionID = Value
        End Set
    End Property

    Public Property ParentTransactionID() As String
        Get
            Return m_ParentTransactionID
        End Get
        Set(ByVal Value As String)
            m_ParentTransactionID = Value
        End Set
    End Property

    Public Property PendingCount() As String
        Get
            Return m_PendingCount
        End Get
        Set(ByVal Value As String)
            m_PendingCount = Value
        End Set
    End Property

    Public Property PINData() As String
        Get
            Return m_PINData
        End Get
        Set(ByVal Value As String)
            m_PINData = Value
        End Set
    End Property

    Public Property PrivateData() As String
        Get
            Return m_PrivateData
        End Get
        Set(ByVal Value As String)
            m_PrivateData = Value
        End Set
    End Property

    Public Property QueryData() As String
        Get
            Return m_QueryData
        End Get
        Set(ByVal Value As String)
            m_QueryData = Value
        End Set
    End Property

    Public Property QueryDataSize() As String
        Get
            Return m_QueryDataSize
        End Get
        Set(ByVal Value As String)
            m_QueryDataSize = Value
        End Set
    End Property

    Public Property ReferenceNumber() As String
        Get
            Return m_ReferenceNumber
        End Get
        Set(ByVal Value As String)
            m_ReferenceNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Every operation assigns its converted return value here. Reading it after a call gives that
    ''' call's result as text; if the proxy call throws, the assignment never happens and the
    ''' previous value stays.
    ''' </summary>
    Public Property ResponseCode() As String
        Get
            Return m_ResponseCode
        End Get
        Set(ByVal Value As String)
            m_ResponseCode = Value
        End Set
    End Property

    Public Property ResultCode() As String
        Get
            Return m_ResultCode
        End Get
        Set(ByVal Value As String)
            m_ResultCode = Value
        End Set
    End Property

    Public Property ResultMessage() As String
        Get
            Return m_ResultMessage
        End Get
        Set(ByVal Value As String)
            m_ResultMessage = Value
        End Set
    End Property

    Public Property RoutingNumber() As String
        Get
            Return m_RoutingNumber
        End Get
        Set(ByVal Value As String)
            m_RoutingNumber = Value
        End Set
    End Property

    Public Property SalesTaxAmount() As String
        Get
            Return m_SalesTaxAmount
        End Get
        Set(ByVal Value As String)
            m_SalesTaxAmount = Value
        End Set
    End Property

    Public Property ShippingAddress() As String
        Get
            Return m_ShippingAddress
        End Get
        Set(ByVal Value As String)
            m_ShippingAddress = Value
        End Set
    End Property

    Public Property ShippingCity() As String
        Get
            Return m_ShippingCity
        End Get
        Set(ByVal Value As String)
            m_ShippingCity = Value
        End Set
    End Property

    Public Property ShippingCountry() As String
        Get
            Return m_ShippingCountry
        End Get
        Set(ByVal Value As String)
            m_ShippingCountry = Value
        End Set
    End Property

    Public Property ShippingEmail() As String
        Get
            Return m_ShippingEmail
        End Get
        Set(ByVal Value As String)
            m_ShippingEmail = Value
        End Set
    End Property

    Public Property ShippingName() As String
        Get
            Return m_ShippingName
        End Get
        Set(ByVal Value As String)
            m_ShippingName = Value
        End Set
    End Property

    Public Property ShippingPhone() As String
        Get
            Return m_ShippingPhone
        End Get
        Set(ByVal Value As String)
            m_ShippingPhone = Value
        End Set
    End Property

    Public Property ShippingPostalCode() As String
        Get
            Return m_ShippingPostalCode
        End Get
        Set(ByVal Value As String)
            m_ShippingPostalCode = Value
        End Set
    End Property

    Public Property ShippingState() As String
        Get
            Return m_ShippingState
        End Get
        Set(ByVal Value As String)
            m_ShippingState = Value
        End Set
    End Property

    Public Property SignatureAlgorithm() As String
        Get
            Return m_SignatureAlgorithm
        End Get
        Set(ByVal Value As String)
            m_SignatureAlgorithm = Value
        End Set
    End Property

    Public Property SignatureData() As String
        Get
            Return m_SignatureData
        End Get
        Set(ByVal Value As String)
            m_SignatureData = Value
        End Set
    End Property

    Public Property StoreID() As String
        Get
            Return m_StoreID
        End Get
        Set(ByVal Value As String)
            m_StoreID = Value
        End Set
    End Property

    Public Property StoreKey() As String
        Get
            Return m_StoreKey
        End Get
        Set(ByVal Value As String)
            m_StoreKey = Value
        End Set
    End Property

    Public Property TerminalID() As String
        Get
            Return m_TerminalID
        End Get
        Set(ByVal Value As String)
            m_TerminalID = Value
        End Set
    End Property

    Public Property Track1() As String
        Get
            Return m_Track1
        End Get
        Set(ByVal Value As String)
            m_Track1 = Value
        End Set
    End Property

    Public Property Track2() As String
        Get
            Return m_Track2
        End Get
        Set(ByVal Value As String)
            m_Track2 = Value
        End Set
    End Property

    Public Property TransactionAmount() As String
        Get
            Return m_TransactionAmount
        End Get
        Set(ByVal Value As String)
            m_TransactionAmount = Value
        End Set
    End Property

    Public Property TransactionCount() As String
        Get
            Return m_TransactionCount
        End Get
        Set(ByVal Value As String)
            m_TransactionCount = Value
        End Set
    End Property

    Public Property TransactionDate() As String
        Get
            Return m_TransactionDate
        End Get
        Set(ByVal Value As String)
            m_TransactionDate = Value
        End Set
    End Property

    Public Property TransactionDateBegin() As String
        Get
            Return m_TransactionDateBegin
        End Get
        Set(ByVal Value As String)
            m_TransactionDateBegin = Value
        End Set
    End Property

    Public Property TransactionDateEnd() As String
        Get
            Return m_TransactionDateEnd
        End Get
        Set(ByVal Value As String)
            m_TransactionDateEnd = Value
        End Set
    End Property

    Public Property TransactionID() As String
        Get
            Return m_TransactionID
        End Get
        Set(ByVal Value As String)
            m_TransactionID = Value
        End Set
    End Property

    Public Property TransactionTime() As String
        Get
            Return m_TransactionTime
        End Get
        Set(ByVal Value As String)
            m_TransactionTime = Value
        End Set
    End Property

    Public Property TransactionTimeBegin() As String
        Get
            Return m_TransactionTimeBegin
        End Get
        Set(ByVal Value As String)
            m_TransactionTimeBegin = Value
        End Set
    End Property

    Public Property TransactionTimeEnd() As String
        Get
            Return m_TransactionTimeEnd
        End Get
        Set(ByVal Value As String)
            m_TransactionTimeEnd = Value
        End Set
    End Property

    Public Property TransactionType() As String
        Get
            Return m_TransactionType
        End Get
        Set(ByVal Value As String)
            m_TransactionType = Value
        End Set
    End Property

    Public Property TransactionStatus() As String
        Get
            Return m_TransactionStatus
        End Get
        Set(ByVal Value As String)
            m_TransactionStatus = Value
        End Set
    End Property

    Public Property UsedCount() As String
        Get
            Return m_UsedCount
        End Get
        Set(ByVal Value As String)
            m_UsedCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Only LiveMode selects LiveURL. Every other value, including the TestMode default, makes each
    ''' operation use TestURL.
    ''' </summary>
    Public Property Mode() As ProcessingMode
        Get
            Return m_mode
        End Get
        Set(ByVal Value As ProcessingMode)
            m_mode = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting TestURL or LiveURL overrides the built-in endpoint for all later calls on this
    ''' instance that select it. The value is copied onto the proxy's Url as given, with no checks.
    ''' </summary>
    Public Property TestURL() As String
        Get
            Return m_TestURL
        End Get
        Set(ByVal Value As String)
            m_TestURL = Value
        End Set
    End Property

    Public Property LiveURL() As String
        Get
            Return m_LiveURL
        End Get
        Set(ByVal Value As String)
            m_LiveURL = Value
        End Set
    End Property

    ''' <summary>
    ''' Sends only the three credential arguments and gets back ResultCode and ResultMessage beside
    ''' ResponseCode. No card, amount or address data is involved, so it exercises just the
    ''' credentials and the chosen endpoint.
    ''' </summary>
    Public Sub SystemCheck()
        ' A new proxy per call means nothing set on a proxy survives to the next operation. Each
        ' method repeats the same endpoint selection before its service call.
        Dim efs As New EFSnet.EFSnet2
        ' The Url must be set before the service call below, since the proxy sends to whatever Url
        ' holds when it is invoked. With Mode left at its default, the Else branch runs and
        ' TestURL is used.
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ' Option Strict rejects implicit narrowing, so CStr converts the service's return value
        ' for the String ResponseCode. The trailing m_ fields are passed directly rather than
        ' through properties, so any result the proxy writes into a ByRef parameter lands straight
        ' in the field.
        ResponseCode = CStr(efs.SystemCheck(StoreID, StoreKey, ApplicationID, _
           m_ResultCode, m_ResultMessage))
    End Sub

    ''' <summary>
    ''' Sends the keyed card fields (AccountNumber, expiry, CardVerificationValue) and Track1 and
    ''' Track2 together, along with amounts and the billing and shipping details. Any left unset go
    ''' as empty strings.
    ''' </summary>
    Public Sub CreditCardAuthorize()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ' The argument order must match the proxy signature exactly. Every argument up to
        ' ClientIPAddress is request data, and the nine fields from m_ResultCode on are result
        ' slots. All are Strings, so a swapped pair compiles without any warning.
        ResponseCode = CStr(efs.CreditCardAuthorize(StoreID, StoreKey, _
        ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
        SalesTaxAmount, Currency, AccountNumber, ExpirationMonth, ExpirationYear, _
        CardVerificationValue, Track1, Track2, BillingName, BillingAddress, _
         BillingCity, BillingState, BillingPostalCode, BillingCountry, _
         BillingPhone, BillingEmail, ShippingName, ShippingAddress, ShippingCity, _
         ShippingState, ShippingPostalCode, ShippingCountry, ShippingPhone, _
         ShippingEmail, ClientIPAddress, m_ResultCode, m_ResultMessage, _
         m_TransactionID, m_AVSResponseCode, m_CVVResponseCode, m_ApprovalNumber, _
         m_AuthorizationNumber, m_TransactionDate, m_TransactionTime))
    End Sub

    ''' <summary>
    ''' Builds exactly the argument list of CreditCardAuthorize but calls the service's charge
    ''' operation, so it fills the same nine result fields. Edits to one list usually need matching
    ''' edits to the other.
    ''' </summary>
    Public Sub CreditCardCharge()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.CreditCardCharge(StoreID, StoreKey, _
            ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
            SalesTaxAmount, Currency, AccountNumber, ExpirationMonth, ExpirationYear, _
            CardVerificationValue, Track1, Track2, BillingName, BillingAddress, _
             BillingCity, BillingState, BillingPostalCode, BillingCountry, _
             BillingPhone, BillingEmail, ShippingName, ShippingAddress, ShippingCity, _
             ShippingState, ShippingPostalCode, ShippingCountry, ShippingPhone, _
             ShippingEmail, ClientIPAddress, m_ResultCode, m_ResultMessage, _
             m_TransactionID, m_AVSResponseCode, m_CVVResponseCode, m_ApprovalNumber, _
             m_AuthorizationNumber, m_TransactionDate, m_TransactionTime))
    End Sub

    ''' <summary>
    ''' Like CreditCardAuthorize, except AuthorizationNumber travels as input after ShippingEmail.
    ''' Its only result fields are ResultCode, ResultMessage, TransactionID, date and time, so no
    ''' AVS, CVV or approval values come back from it.
    ''' </summary>
    Public Sub CreditCardVoiceAuthorize()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ' Because AuthorizationNumber is read through its property here, a number written by an
        ' earlier authorize or charge on this instance is sent unless the caller replaces it.
        ResponseCode = CStr(efs.CreditCardVoiceAuthorize(StoreID, StoreKey, _
            ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
            SalesTaxAmount, Currency, AccountNumber, ExpirationMonth, ExpirationYear, _
            CardVerificationValue, Track1, Track2, BillingName, BillingAddress, _
             BillingCity, BillingState, BillingPostalCode, BillingCountry, _
             BillingPhone, BillingEmail, ShippingName, ShippingAddress, ShippingCity, _
             ShippingState, ShippingPostalCode, ShippingCountry, ShippingPhone, _
             ShippingEmail, AuthorizationNumber, ClientIPAddress, m_ResultCode, _
             m_ResultMessage, m_TransactionID, m_TransactionDate, m_TransactionTime))
    End Sub

    ''' <summary>
    ''' Refers to an earlier transaction through OriginalTransactionID and
    ''' OriginalTransactionAmount, and sends no card, terminal or address data. The usual order on
    ''' one instance is: authorize, copy TransactionID into OriginalTransactionID, then settle.
    ''' Settle also passes m_TransactionID as a result slot, so the earlier ID is not kept anywhere
    ''' else.
    ''' </summary>
    Public Sub CreditCardSettle()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.CreditCardSettle(StoreID, StoreKey, ApplicationID, _
            ReferenceNumber, CashierNumber, TransactionAmount, SalesTaxAmount, _
            OriginalTransactionID, OriginalTransactionAmount, ClientIPAddress, _
            m_ResultCode, m_ResultMessage, m_TransactionID, m_ApprovalNumber, _
            m_TransactionDate, m_TransactionTime))
    End Sub

    ''' <summary>
    ''' Uses the same argument list as CreditCardSettle and calls the refund operation instead. It
    ''' relies just as much on the caller setting OriginalTransactionID and
    ''' OriginalTransactionAmount first.
    ''' </summary>
    Public Sub CreditCardRefund()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.CreditCardRefund(StoreID, StoreKey, ApplicationID, _
            ReferenceNumber, CashierNumber, TransactionAmount, SalesTaxAmount, _
            OriginalTransactionID, OriginalTransactionAmount, ClientIPAddress, _
            m_ResultCode, m_ResultMessage, m_TransactionID, m_ApprovalNumber, _
            m_TransactionDate, m_TransactionTime))
    End Sub

    ''' <summary>
    ''' Sends card and billing data but no shipping fields, CardVerificationValue or original
    ''' transaction. It gets back approval number, transaction ID, date and time, and unlike
    ''' CreditCardRefund it does not point at an earlier transaction.
    ''' </summary>
    Public Sub CreditCardCredit()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.CreditCardCredit(StoreID, StoreKey, ApplicationID, _
            TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, SalesTaxAmount, _
            Currency, AccountNumber, ExpirationMonth, ExpirationYear, Track1, Track2, _
            BillingName, BillingAddress, BillingCity, BillingState, BillingPostalCode, _
            BillingCountry, BillingPhone, BillingEmail, ClientIPAddress, m_ResultCode, _
            m_ResultMessage, m_TransactionID, m_ApprovalNumber, m_TransactionDate, _
            m_TransactionTime))
    End Sub

    ''' <summary>
    ''' Adds CashBackAmount and the PINData, KeySerialNumber, SignatureData, SignatureAlgorithm and
    ''' PrivateData fields to the request, and omits expiry and CardVerificationValue. Its seven
    ''' result fields include both ApprovalNumber and AuthorizationNumber.
    ''' </summary>
    Public Sub DebitCardCharge()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.DebitCardCharge(StoreID, StoreKey, _
            ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
            SalesTaxAmount, CashBackAmount, Currency, AccountNumber, Track1, Track2, _
            PINData, KeySerialNumber, SignatureData, SignatureAlgorithm, PrivateData, _
            BillingName, BillingAddress, BillingCity, BillingState, BillingPostalCode, _
            BillingCountry, BillingPhone, BillingEmail, ShippingName, ShippingAddress, _
            ShippingCity, ShippingState, ShippingPostalCode, ShippingCountry, _
            ShippingPhone, ShippingEmail, ClientIPAddress, m_ResultCode, _
            m_ResultMessage, m_TransactionID, m_ApprovalNumber, m_AuthorizationNumber, _
            m_TransactionDate, m_TransactionTime))
    End Sub

    ''' <summary>
    ''' Mirrors DebitCardCharge without CashBackAmount or any shipping fields, and fills the same
    ''' seven result fields.
    ''' </summary>
    Public Sub DebitCardCredit()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.DebitCardCredit(StoreID, StoreKey, _
            ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
            SalesTaxAmount, Currency, AccountNumber, Track1, Track2, PINData, _
            KeySerialNumber, SignatureData, SignatureAlgorithm, PrivateData, BillingName, _
            BillingAddress, BillingCity, BillingState, BillingPostalCode, BillingCountry, _
            BillingPhone, BillingEmail, ClientIPAddress, m_ResultCode, m_ResultMessage, _
            m_TransactionID, m_ApprovalNumber, m_AuthorizationNumber, m_TransactionDate, _
            m_TransactionTime))
    End Sub

    ''' <summary>
    ''' Sends TransactionID through its property, so by default it targets whatever ID the instance
    ''' holds, which after a charge on the same instance is that charge's result field. Set
    ''' TransactionID first to void a different transaction. Only ResultCode and ResultMessage come
    ''' back besides ResponseCode.
    ''' </summary>
    Public Sub VoidTransaction()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.VoidTransaction(StoreID, StoreKey, _
            ApplicationID, TransactionID, m_ResultCode, m_ResultMessage))
    End Sub

    ''' <summary>
    ''' Sends AccountNumber with RoutingNumber, CheckNumber and MICR plus the amount and Currency.
    ''' No sales tax, expiry, track, address or ClientIPAddress values are sent, and results are
    ''' limited to the result code and message, TransactionID, date and time.
    ''' </summary>
    Public Sub STARChek()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.STARChek(StoreID, StoreKey, ApplicationID, _
            TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, Currency, _
            AccountNumber, RoutingNumber, CheckNumber, MICR, m_ResultCode, _
            m_ResultMessage, m_TransactionID, m_TransactionDate, m_TransactionTime))
    End Sub

    ''' <summary>
    ''' Like CreditCardCharge but without Currency or CardVerificationValue. Its results are the
    ''' result code and message, TransactionID, date, time and BalanceAmount, and it has no approval
    ''' or authorization number slots.
    ''' </summary>
    Public Sub GiftCardCharge()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.GiftCardCharge(StoreID, StoreKey, _
            ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
            SalesTaxAmount, AccountNumber, ExpirationMonth, ExpirationYear, _
            Track1, Track2, BillingName, BillingAddress, BillingCity, _
             BillingState, BillingPostalCode, BillingCountry, _
             BillingPhone, BillingEmail, ShippingName, ShippingAddress, ShippingCity, _
             ShippingState, ShippingPostalCode, ShippingCountry, ShippingPhone, _
             ShippingEmail, ClientIPAddress, m_ResultCode, _
            m_ResultMessage, m_TransactionID, _
            m_TransactionDate, m_TransactionTime, m_BalanceAmount))
    End Sub

    ''' <summary>
    ''' Refers to an earlier gift card transaction through OriginalTransactionID and
    ''' OriginalTransactionAmount, and sends no card data or TerminalID. The balance after the
    ''' refund comes back in BalanceAmount.
    ''' </summary>
    Public Sub GiftCardRefund()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.GiftCardRefund(StoreID, StoreKey, _
            ApplicationID, ReferenceNumber, CashierNumber, TransactionAmount, _
            SalesTaxAmount, OriginalTransactionID, OriginalTransactionAmount, _
            ClientIPAddress, m_ResultCode, m_ResultMessage, m_TransactionID, _
            m_TransactionDate, m_TransactionTime, m_BalanceAmount))
    End Sub

    ''' <summary>
    ''' Sends card and billing data without shipping fields or an original transaction, and fills
    ''' the same six result fields as GiftCardCharge.
    ''' </summary>
    Public Sub GiftCardCredit()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.GiftCardCredit(StoreID, StoreKey, _
            ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
            SalesTaxAmount, AccountNumber, ExpirationMonth, ExpirationYear, Track1, _
            Track2, BillingName, BillingAddress, BillingCity, BillingState, _
            BillingPostalCode, BillingCountry, BillingPhone, BillingEmail, ClientIPAddress, _
            m_ResultCode, m_ResultMessage, m_TransactionID, m_TransactionDate, _
            m_TransactionTime, m_BalanceAmount))
    End Sub

    ''' <summary>
    ''' Sends no amount or ReferenceNumber. The balance comes back in BalanceAmount, but
    ''' m_TransactionID is also a result slot here, so a balance check replaces the TransactionID
    ''' that a following VoidTransaction would send.
    ''' </summary>
    Public Sub GiftCardBalanceInquiry()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.GiftCardBalanceInquiry(StoreID, StoreKey, _
            ApplicationID, TerminalID, CashierNumber, AccountNumber, ExpirationMonth, _
            ExpirationYear, Track1, Track2, ClientIPAddress, m_ResultCode, _
             m_ResultMessage, m_TransactionID, m_TransactionDate, _
            m_TransactionTime, m_BalanceAmount))
    End Sub

    ''' <summary>
    ''' Sends TransactionAmount with the card fields and has no sales tax, billing or
    ''' ClientIPAddress arguments. The resulting balance is returned through BalanceAmount.
    ''' </summary>
    Public Sub GiftCardActivate()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.GiftCardActivate(StoreID, StoreKey, _
            ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
            AccountNumber, ExpirationMonth, ExpirationYear, Track1, Track2, _
            m_ResultCode, m_ResultMessage, m_TransactionID, m_TransactionDate, _
            m_TransactionTime, m_BalanceAmount))
    End Sub

    ''' <summary>
    ''' Has the same argument list as GiftCardActivate; only the service operation differs.
    ''' </summary>
    Public Sub GiftCardDeactivate()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.GiftCardDeactivate(StoreID, StoreKey, _
            ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
            AccountNumber, ExpirationMonth, ExpirationYear, Track1, Track2, _
            m_ResultCode, m_ResultMessage, m_TransactionID, m_TransactionDate, _
            m_TransactionTime, m_BalanceAmount))
    End Sub

    ''' <summary>
    ''' Sends almost every request property, including TransactionID and ApprovalNumber, which may
    ''' still hold results from an earlier call on this instance. Clear them first if they are not
    ''' meant to be sent. Results arrive in ItemCount, QueryDataSize and QueryData, and ResultCode
    ''' and ResultMessage are left untouched.
    ''' </summary>
    Public Sub QueryTransactions()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ' The two empty string literals sit at fixed positions in the proxy's parameter order, and
        ' no property feeds them, so they are always sent empty. Moving them shifts every later
        ' argument by one without any compile error.
        ResponseCode = CStr(efs.QueryTransactions(StoreID, StoreKey, _
            ApplicationID, DeliveryMethod, TransactionID, TerminalID, TransactionType, _
            TransactionStatus, TransactionDateBegin, TransactionDateEnd, _
            TransactionTimeBegin, TransactionTimeEnd, "", _
            "", ParentTransactionID, ReferenceNumber, _
            CashierNumber, TransactionAmount, SalesTaxAmount, CashBackAmount, Currency, _
            AccountNumber, ExpirationMonth, ExpirationYear, RoutingNumber, CheckNumber, _
            BillingName, BillingAddress, BillingCity, BillingState, BillingPostalCode, _
            BillingCountry, BillingPhone, BillingEmail, ShippingName, ShippingAddress, _
            ShippingCity, ShippingState, ShippingPostalCode, ShippingCountry, _
            ShippingPhone, ShippingEmail, ApprovalNumber, ClientIPAddress, _
            OriginalTransactionID, OriginalTransactionAmount, m_ItemCount, _
            m_QueryDataSize, m_QueryData))
    End Sub

    ''' <summary>
    ''' Uses the same argument list as QueryTransactions, including the two fixed empty strings, and
    ''' writes into the same three result fields. Read QueryData from one query before running the
    ''' other on the same instance.
    ''' </summary>
    Public Sub QueryTransactionTotals()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.QueryTransactionTotals(StoreID, StoreKey, _
            ApplicationID, DeliveryMethod, TransactionID, TerminalID, TransactionType, _
            TransactionStatus, TransactionDateBegin, TransactionDateEnd, _
            TransactionTimeBegin, TransactionTimeEnd, "", _
             "", ParentTransactionID, ReferenceNumber, _
            CashierNumber, TransactionAmount, SalesTaxAmount, CashBackAmount, Currency, _
            AccountNumber, ExpirationMonth, ExpirationYear, RoutingNumber, CheckNumber, _
            BillingName, BillingAddress, BillingCity, BillingState, BillingPostalCode, _
            BillingCountry, BillingPhone, BillingEmail, ShippingName, ShippingAddress, _
            ShippingCity, ShippingState, ShippingPostalCode, ShippingCountry, _
            ShippingPhone, ShippingEmail, ApprovalNumber, ClientIPAddress, _
            OriginalTransactionID, OriginalTransactionAmount, m_ItemCount, _
            m_QueryDataSize, m_QueryData))
    End Sub

    ''' <summary>
    ''' Sends only the credentials, ReferenceNumber and TransactionAmount, with no transaction ID.
    ''' The ReferenceNumber and amount still on the instance from the earlier request are what
    ''' identify it, so do not change them before calling. Only ResultCode and ResultMessage come
    ''' back.
    ''' </summary>
    Public Sub TimeOutReversal()
        Dim efs As New EFSnet.EFSnet2
        If m_mode = ProcessingMode.LiveMode Then
            efs.Url = m_LiveURL
        Else
            efs.Url = m_TestURL
        End If
        ResponseCode = CStr(efs.TimeOutReversal(StoreID, StoreKey, _
            ApplicationID, ReferenceNumber, TransactionAmount, _
            m_ResultCode, m_ResultMessage))
    End Sub
End Class
