Option Strict On
Option Explicit On
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Services.Description

Namespace EFSnet

    ''' <summary>
    ''' SOAP client of the EFSnet2 gateway, as a web reference would generate it. PmtProcess sets
    ''' Url before each call. Every method returns the gateway's response code, 0 when approved,
    ''' and fills its ByRef arguments from the reply.
    ''' </summary>
    <WebServiceBinding(Name:="EFSnet2Soap", [Namespace]:=EFSnet2.ServiceNamespace)> _
    Public Class EFSnet2
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' This must be a Const because attribute arguments have to be compile-time constants. One
        ''' value feeds the binding, the request and response element namespaces, and the SOAPAction
        ''' of every operation, so editing it changes all of them at once.
        ''' </summary>
        Public Const ServiceNamespace As String = "urn:EFSnet2"


        ''' <summary>
        ''' Each method uses document/literal with the Wrapped style. The request therefore carries
        ''' the parameters as child elements of one element named after the operation, in the order
        ''' the VB parameters are declared. The reply is read back out of a single wrapper element.
        ''' The SOAPAction header is ServiceNamespace, a slash and the operation name, for example
        ''' "urn:EFSnet2/SystemCheck". The same attribute pattern repeats on every method below.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/SystemCheck", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function SystemCheck(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByRef ResultCode As String, ByRef ResultMessage As String) As Integer
            ' Invoke looks up this VB method by the name string, through reflection, to read its
            ' SOAP attributes, so the string must stay identical to the method name. The array
            ' needs one slot per declared parameter in declaration order, ByRef ones included, so
            ' their current values also go out in the request. A SOAP fault is raised as a
            ' SoapException and a transport failure as a WebException; either way no ByRef
            ' argument gets assigned.
            Dim results() As Object = Invoke("SystemCheck", New Object() {StoreID, StoreKey, ApplicationID, _
                ResultCode, ResultMessage})
            ' Invoke returns an Object array. Slot 0 holds the function's return value, and the
            ' later slots hold the ByRef parameters in the order declared, so ResultCode, the
            ' first ByRef here, is at index 1.
            ResultCode = CStr(results(1))
            ' ResultMessage is the second ByRef parameter, so it is at index 2. The reply is three
            ' slots: the return value plus these two strings.
            ResultMessage = CStr(results(2))
            ' Under Option Strict On, the Object slots need explicit CStr and CInt conversions.
            ' The integer is returned only after both ByRef strings are set, so a caller sees all
            ' three together.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' The full card, billing and shipping set goes in: 32 input strings and 9 ByRef outputs,
        ''' 41 parameters in all. Amounts, expiration fields and track data are plain strings. This
        ''' class does no formatting or checking, so whatever text the caller supplies is sent
        ''' unchanged.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/CreditCardAuthorize", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function CreditCardAuthorize(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
            ByVal CashierNumber As String, ByVal TransactionAmount As String, _
            ByVal SalesTaxAmount As String, ByVal Currency As String, ByVal AccountNumber As String, _
            ByVal ExpirationMonth As String, ByVal ExpirationYear As String, _
            ByVal CardVerificationValue As String, ByVal Track1 As String, ByVal Track2 As String, _
            ByVal BillingName As String, ByVal BillingAddress As String, ByVal BillingCity As String, _
            ByVal BillingState As String, ByVal BillingPostalCode As String, _
            ByVal BillingCountry As String, ByVal BillingPhone As String, ByVal BillingEmail As String, _
            ByVal ShippingName As String, ByVal ShippingAddress As String, ByVal ShippingCity As String, _
            ByVal ShippingState As String, ByVal ShippingPostalCode As String, _
            ByVal ShippingCountry As String, ByVal ShippingPhone As String, ByVal ShippingEmail As String, _
            ByVal ClientIPAddress As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
            ByRef TransactionID As String, ByRef AVSResponseCode As String, _
            ByRef CVVResponseCode As String, ByRef ApprovalNumber As String, _
            ByRef AuthorizationNumber As String, ByRef TransactionDate As String, _
            ByRef TransactionTime As String) As Integer
            ' The 41 entries must line up one-to-one with the 41 declared parameters. Swapping two
            ' neighbours, such as Track1 and Track2, still compiles but sends each value under the
            ' other's element name.
            Dim results() As Object = Invoke("CreditCardAuthorize", New Object() {StoreID, StoreKey, _
                ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
                SalesTaxAmount, Currency, AccountNumber, ExpirationMonth, ExpirationYear, _
                CardVerificationValue, Track1, Track2, BillingName, BillingAddress, BillingCity, _
                BillingState, BillingPostalCode, BillingCountry, BillingPhone, BillingEmail, ShippingName, _
                ShippingAddress, ShippingCity, ShippingState, ShippingPostalCode, ShippingCountry, _
                ShippingPhone, ShippingEmail, ClientIPAddress, ResultCode, ResultMessage, TransactionID, _
                AVSResponseCode, CVVResponseCode, ApprovalNumber, AuthorizationNumber, TransactionDate, _
                TransactionTime})
            ' The nine ByRef outputs come back at indices 1 through 9 in declaration order,
            ' starting with ResultCode.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            ' TransactionID is the third ByRef output, so it is at index 3.
            TransactionID = CStr(results(3))
            ' AVSResponseCode and CVVResponseCode fill slots 4 and 5. Among the methods here, only
            ' this one and CreditCardCharge return them.
            AVSResponseCode = CStr(results(4))
            CVVResponseCode = CStr(results(5))
            ' ApprovalNumber is the sixth ByRef parameter, so it is at index 6.
            ApprovalNumber = CStr(results(6))
            ' AuthorizationNumber is an output here, while CreditCardVoiceAuthorize takes a value
            ' of that name as an input.
            AuthorizationNumber = CStr(results(7))
            ' Date and time come back as two separate strings. Nothing here joins or parses them
            ' into a DateTime.
            TransactionDate = CStr(results(8))
            TransactionTime = CStr(results(9))
            ' This return code comes last in the method but from the first slot of the reply.
            ' Every method in the class ends the same way.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' The parameter list matches CreditCardAuthorize exactly, name for name and in the same
        ''' order. Only the operation name in the SOAPAction and the wrapper element differs.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/CreditCardCharge", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function CreditCardCharge(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
            ByVal CashierNumber As String, ByVal TransactionAmount As String, _
            ByVal SalesTaxAmount As String, ByVal Currency As String, ByVal AccountNumber As String, _
            ByVal ExpirationMonth As String, ByVal ExpirationYear As String, _
            ByVal CardVerificationValue As String, ByVal Track1 As String, ByVal Track2 As String, _
            ByVal BillingName As String, ByVal BillingAddress As String, ByVal BillingCity As String, _
            ByVal BillingState As String, ByVal BillingPostalCode As String, _
            ByVal BillingCountry As String, ByVal BillingPhone As String, ByVal BillingEmail As String, _
            ByVal ShippingName As String, ByVal ShippingAddress As String, ByVal ShippingCity As String, _
            ByVal ShippingState As String, ByVal ShippingPostalCode As String, _
            ByVal ShippingCountry As String, ByVal ShippingPhone As String, ByVal ShippingEmail As String, _
            ByVal ClientIPAddress As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
            ByRef TransactionID As String, ByRef AVSResponseCode As String, _
            ByRef CVVResponseCode As String, ByRef ApprovalNumber As String, _
            ByRef AuthorizationNumber As String, ByRef TransactionDate As String, _
            ByRef TransactionTime As String) As Integer
            ' This is the same 41-slot layout as the authorize call. No code is shared between the
            ' two methods, so a change to one list has to be made to the other by hand.
            Dim results() As Object = Invoke("CreditCardCharge", New Object() {StoreID, StoreKey, _
                ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
                SalesTaxAmount, Currency, AccountNumber, ExpirationMonth, ExpirationYear, _
                CardVerificationValue, Track1, Track2, BillingName, BillingAddress, BillingCity, _
                BillingState, BillingPostalCode, BillingCountry, BillingPhone, BillingEmail, ShippingName, _
                ShippingAddress, ShippingCity, ShippingState, ShippingPostalCode, ShippingCountry, _
                ShippingPhone, ShippingEmail, ClientIPAddress, ResultCode, ResultMessage, TransactionID, _
                AVSResponseCode, CVVResponseCode, ApprovalNumber, AuthorizationNumber, TransactionDate, _
                TransactionTime})
            ' Output indices 1 to 9 mirror CreditCardAuthorize: result code, message,
            ' TransactionID, the two response codes, ApprovalNumber, AuthorizationNumber, date,
            ' time.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            AVSResponseCode = CStr(results(4))
            CVVResponseCode = CStr(results(5))
            ApprovalNumber = CStr(results(6))
            AuthorizationNumber = CStr(results(7))
            TransactionDate = CStr(results(8))
            TransactionTime = CStr(results(9))
            ' The status integer is read from slot 0 as in every other method.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' The same card, billing and shipping fields as CreditCardAuthorize go in. In addition,
        ''' AuthorizationNumber is taken as an input placed just before ClientIPAddress. The reply
        ''' has only five strings, with no AVS, CVV, approval or authorization values.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/CreditCardVoiceAuthorize", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function CreditCardVoiceAuthorize(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
            ByVal CashierNumber As String, ByVal TransactionAmount As String, _
            ByVal SalesTaxAmount As String, ByVal Currency As String, ByVal AccountNumber As String, _
            ByVal ExpirationMonth As String, ByVal ExpirationYear As String, _
            ByVal CardVerificationValue As String, ByVal Track1 As String, ByVal Track2 As String, _
            ByVal BillingName As String, ByVal BillingAddress As String, ByVal BillingCity As String, _
            ByVal BillingState As String, ByVal BillingPostalCode As String, _
            ByVal BillingCountry As String, ByVal BillingPhone As String, ByVal BillingEmail As String, _
            ByVal ShippingName As String, ByVal ShippingAddress As String, ByVal ShippingCity As String, _
            ByVal ShippingState As String, ByVal ShippingPostalCode As String, _
            ByVal ShippingCountry As String, ByVal ShippingPhone As String, ByVal ShippingEmail As String, _
            ByVal AuthorizationNumber As String, ByVal ClientIPAddress As String, _
            ByRef ResultCode As String, ByRef ResultMessage As String, ByRef TransactionID As String, _
            ByRef TransactionDate As String, ByRef TransactionTime As String) As Integer
            ' There are 38 entries: 33 inputs, with AuthorizationNumber as the 32nd, followed by
            ' the five ByRef outputs.
            Dim results() As Object = Invoke("CreditCardVoiceAuthorize", New Object() {StoreID, StoreKey, _
                ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
                SalesTaxAmount, Currency, AccountNumber, ExpirationMonth, ExpirationYear, _
                CardVerificationValue, Track1, Track2, BillingName, BillingAddress, BillingCity, _
                BillingState, BillingPostalCode, BillingCountry, BillingPhone, BillingEmail, ShippingName, _
                ShippingAddress, ShippingCity, ShippingState, ShippingPostalCode, ShippingCountry, _
                ShippingPhone, ShippingEmail, AuthorizationNumber, ClientIPAddress, ResultCode, _
                ResultMessage, TransactionID, TransactionDate, TransactionTime})
            ' Because fewer outputs come before it, TransactionDate lands at index 4 here, not at
            ' 8 as in CreditCardAuthorize. Reusing index code from the authorize method would read
            ' the wrong slots.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            ' TransactionDate sits directly after TransactionID in this reply.
            TransactionDate = CStr(results(4))
            TransactionTime = CStr(results(5))
            ' As elsewhere, the integer comes from slot 0 after the five strings are set.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' Settle names an earlier transaction through OriginalTransactionID and
        ''' OriginalTransactionAmount instead of sending card data. It takes no TerminalID,
        ''' Currency, account, track, billing or shipping fields.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/CreditCardSettle", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function CreditCardSettle(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal ReferenceNumber As String, ByVal CashierNumber As String, _
            ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
            ByVal OriginalTransactionID As String, ByVal OriginalTransactionAmount As String, _
            ByVal ClientIPAddress As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
            ByRef TransactionID As String, ByRef ApprovalNumber As String, ByRef TransactionDate As String, _
            ByRef TransactionTime As String) As Integer
            ' There are 16 entries: 10 inputs followed by the six ByRef outputs, whose incoming
            ' values are sent as well.
            Dim results() As Object = Invoke("CreditCardSettle", New Object() {StoreID, StoreKey, _
                ApplicationID, ReferenceNumber, CashierNumber, TransactionAmount, SalesTaxAmount, _
                OriginalTransactionID, OriginalTransactionAmount, ClientIPAddress, ResultCode, _
                ResultMessage, TransactionID, ApprovalNumber, TransactionDate, TransactionTime})
            ' The reply is the return value plus six strings at indices 1 to 6.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            ' ApprovalNumber is at index 4, between TransactionID and the date. It is returned
            ' here, but not by CreditCardVoiceAuthorize.
            ApprovalNumber = CStr(results(4))
            TransactionDate = CStr(results(5))
            ' TransactionTime is the last output, at index 6.
            TransactionTime = CStr(results(6))
            ' The return value is read from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' Refund has exactly the same parameters and reply layout as CreditCardSettle; only the
        ''' operation name differs. It also refers back by OriginalTransactionID and
        ''' OriginalTransactionAmount rather than by card data.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/CreditCardRefund", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function CreditCardRefund(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal ReferenceNumber As String, ByVal CashierNumber As String, _
            ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
            ByVal OriginalTransactionID As String, ByVal OriginalTransactionAmount As String, _
            ByVal ClientIPAddress As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
            ByRef TransactionID As String, ByRef ApprovalNumber As String, ByRef TransactionDate As String, _
            ByRef TransactionTime As String) As Integer
            ' There are 16 entries in the same order as the settle call: 10 inputs, then six
            ' outputs.
            Dim results() As Object = Invoke("CreditCardRefund", New Object() {StoreID, StoreKey, _
                ApplicationID, ReferenceNumber, CashierNumber, TransactionAmount, SalesTaxAmount, _
                OriginalTransactionID, OriginalTransactionAmount, ClientIPAddress, ResultCode, _
                ResultMessage, TransactionID, ApprovalNumber, TransactionDate, TransactionTime})
            ' The outputs read back at indices 1 to 6, mirroring CreditCardSettle.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            ' ApprovalNumber is at index 4, as in settle.
            ApprovalNumber = CStr(results(4))
            TransactionDate = CStr(results(5))
            TransactionTime = CStr(results(6))
            ' The status comes from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' Credit takes card data. Unlike the charge calls, it takes no CardVerificationValue and
        ''' no shipping fields, so the billing block follows Track2 directly and ClientIPAddress
        ''' follows BillingEmail.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/CreditCardCredit", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function CreditCardCredit(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
            ByVal CashierNumber As String, ByVal TransactionAmount As String, _
            ByVal SalesTaxAmount As String, ByVal Currency As String, ByVal AccountNumber As String, _
            ByVal ExpirationMonth As String, ByVal ExpirationYear As String, ByVal Track1 As String, _
            ByVal Track2 As String, ByVal BillingName As String, ByVal BillingAddress As String, _
            ByVal BillingCity As String, ByVal BillingState As String, ByVal BillingPostalCode As String, _
            ByVal BillingCountry As String, ByVal BillingPhone As String, ByVal BillingEmail As String, _
            ByVal ClientIPAddress As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
            ByRef TransactionID As String, ByRef ApprovalNumber As String, ByRef TransactionDate As String, _
            ByRef TransactionTime As String) As Integer
            ' There are 29 entries: 23 inputs and 6 outputs. The billing block starts at the 15th
            ' entry here, one place earlier than in the charge calls, because
            ' CardVerificationValue is absent.
            Dim results() As Object = Invoke("CreditCardCredit", New Object() {StoreID, StoreKey, _
                ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
                SalesTaxAmount, Currency, AccountNumber, ExpirationMonth, ExpirationYear, Track1, Track2, _
                BillingName, BillingAddress, BillingCity, BillingState, BillingPostalCode, BillingCountry, _
                BillingPhone, BillingEmail, ClientIPAddress, ResultCode, ResultMessage, TransactionID, _
                ApprovalNumber, TransactionDate, TransactionTime})
            ' There are six outputs at indices 1 to 6, the same layout as settle and refund.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            ' ApprovalNumber is at index 4.
            ApprovalNumber = CStr(results(4))
            TransactionDate = CStr(results(5))
            TransactionTime = CStr(results(6))
            ' The return value comes from slot 0 after the outputs are copied.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' Debit charge adds CashBackAmount between SalesTaxAmount and Currency. It also sends
        ''' PINData, KeySerialNumber, SignatureData, SignatureAlgorithm and PrivateData after the
        ''' track fields. It takes no expiration month or year and no CardVerificationValue.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/DebitCardCharge", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function DebitCardCharge(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
            ByVal CashierNumber As String, ByVal TransactionAmount As String, _
            ByVal SalesTaxAmount As String, ByVal CashBackAmount As String, ByVal Currency As String, _
            ByVal AccountNumber As String, ByVal Track1 As String, ByVal Track2 As String, _
            ByVal PINData As String, ByVal KeySerialNumber As String, ByVal SignatureData As String, _
            ByVal SignatureAlgorithm As String, ByVal PrivateData As String, ByVal BillingName As String, _
            ByVal BillingAddress As String, ByVal BillingCity As String, ByVal BillingState As String, _
            ByVal BillingPostalCode As String, ByVal BillingCountry As String, _
            ByVal BillingPhone As String, ByVal BillingEmail As String, ByVal ShippingName As String, _
            ByVal ShippingAddress As String, ByVal ShippingCity As String, ByVal ShippingState As String, _
            ByVal ShippingPostalCode As String, ByVal ShippingCountry As String, _
            ByVal ShippingPhone As String, ByVal ShippingEmail As String, ByVal ClientIPAddress As String, _
            ByRef ResultCode As String, ByRef ResultMessage As String, ByRef TransactionID As String, _
            ByRef ApprovalNumber As String, ByRef AuthorizationNumber As String, _
            ByRef TransactionDate As String, ByRef TransactionTime As String) As Integer
            ' There are 42 entries: 35 inputs, with CashBackAmount as the 9th, followed by seven
            ' outputs. Currency and AccountNumber each sit one place later than in the credit-card
            ' calls.
            Dim results() As Object = Invoke("DebitCardCharge", New Object() {StoreID, StoreKey, _
                ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
                SalesTaxAmount, CashBackAmount, Currency, AccountNumber, Track1, Track2, PINData, _
                KeySerialNumber, SignatureData, SignatureAlgorithm, PrivateData, BillingName, _
                BillingAddress, BillingCity, BillingState, BillingPostalCode, BillingCountry, BillingPhone, _
                BillingEmail, ShippingName, ShippingAddress, ShippingCity, ShippingState, _
                ShippingPostalCode, ShippingCountry, ShippingPhone, ShippingEmail, ClientIPAddress, _
                ResultCode, ResultMessage, TransactionID, ApprovalNumber, AuthorizationNumber, _
                TransactionDate, TransactionTime})
            ' The seven outputs occupy indices 1 to 7.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            ' ApprovalNumber is at 4 and AuthorizationNumber at 5. Debit returns both, but no AVS
            ' or CVV codes.
            ApprovalNumber = CStr(results(4))
            AuthorizationNumber = CStr(results(5))
            ' Because AuthorizationNumber comes before it, TransactionDate is at index 6 and
            ' TransactionTime at 7.
            TransactionDate = CStr(results(6))
            TransactionTime = CStr(results(7))
            ' The status is read from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' Debit credit keeps the debit-specific fields, PINData through PrivateData. It drops
        ''' CashBackAmount and the whole shipping block.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/DebitCardCredit", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function DebitCardCredit(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
            ByVal CashierNumber As String, ByVal TransactionAmount As String, _
            ByVal SalesTaxAmount As String, ByVal Currency As String, ByVal AccountNumber As String, _
            ByVal Track1 As String, ByVal Track2 As String, ByVal PINData As String, _
            ByVal KeySerialNumber As String, ByVal SignatureData As String, _
            ByVal SignatureAlgorithm As String, ByVal PrivateData As String, ByVal BillingName As String, _
            ByVal BillingAddress As String, ByVal BillingCity As String, ByVal BillingState As String, _
            ByVal BillingPostalCode As String, ByVal BillingCountry As String, _
            ByVal BillingPhone As String, ByVal BillingEmail As String, ByVal ClientIPAddress As String, _
            ByRef ResultCode As String, ByRef ResultMessage As String, ByRef TransactionID As String, _
            ByRef ApprovalNumber As String, ByRef AuthorizationNumber As String, _
            ByRef TransactionDate As String, ByRef TransactionTime As String) As Integer
            ' There are 33 entries: 26 inputs, then seven outputs. Without CashBackAmount,
            ' Currency is the 9th entry here instead of the 10th as in DebitCardCharge.
            Dim results() As Object = Invoke("DebitCardCredit", New Object() {StoreID, StoreKey, _
                ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
                SalesTaxAmount, Currency, AccountNumber, Track1, Track2, PINData, KeySerialNumber, _
                SignatureData, SignatureAlgorithm, PrivateData, BillingName, BillingAddress, BillingCity, _
                BillingState, BillingPostalCode, BillingCountry, BillingPhone, BillingEmail, _
                ClientIPAddress, ResultCode, ResultMessage, TransactionID, ApprovalNumber, _
                AuthorizationNumber, TransactionDate, TransactionTime})
            ' The output layout at indices 1 to 7 is identical to DebitCardCharge.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            ApprovalNumber = CStr(results(4))
            ' AuthorizationNumber is at index 5, the same as in the debit charge.
            AuthorizationNumber = CStr(results(5))
            TransactionDate = CStr(results(6))
            TransactionTime = CStr(results(7))
            ' The return value comes from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' Void sends the three identifying strings that open every call, plus TransactionID. It
        ''' gets back only the result code and message.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/VoidTransaction", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function VoidTransaction(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal TransactionID As String, ByRef ResultCode As String, _
            ByRef ResultMessage As String) As Integer
            ' There are six entries: four inputs and the two ByRef outputs.
            Dim results() As Object = Invoke("VoidTransaction", New Object() {StoreID, StoreKey, _
                ApplicationID, TransactionID, ResultCode, ResultMessage})
            ' ResultCode is at index 1 and ResultMessage at index 2, the same as SystemCheck.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            ' The return value is read from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' This call sends AccountNumber, RoutingNumber, CheckNumber and MICR with Currency. It
        ''' takes no SalesTaxAmount, billing, shipping or ClientIPAddress.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/STARChek", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function STARChek(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
            ByVal CashierNumber As String, ByVal TransactionAmount As String, ByVal Currency As String, _
            ByVal AccountNumber As String, ByVal RoutingNumber As String, ByVal CheckNumber As String, _
            ByVal MICR As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
            ByRef TransactionID As String, ByRef TransactionDate As String, ByRef TransactionTime As String) As Integer
            ' There are 17 entries: 12 inputs and five outputs.
            Dim results() As Object = Invoke("STARChek", New Object() {StoreID, StoreKey, ApplicationID, _
                TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, Currency, AccountNumber, _
                RoutingNumber, CheckNumber, MICR, ResultCode, ResultMessage, TransactionID, _
                TransactionDate, TransactionTime})
            ' Five outputs come back: code, message, TransactionID, date, time.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            ' TransactionDate is at index 4, as in CreditCardVoiceAuthorize.
            TransactionDate = CStr(results(4))
            TransactionTime = CStr(results(5))
            ' The status comes from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' Gift card charge takes no Currency and no CardVerificationValue, but does send
        ''' expiration month and year and both address blocks. It adds BalanceAmount as the final
        ''' output.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/GiftCardCharge", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GiftCardCharge(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
            ByVal CashierNumber As String, ByVal TransactionAmount As String, _
            ByVal SalesTaxAmount As String, ByVal AccountNumber As String, ByVal ExpirationMonth As String, _
            ByVal ExpirationYear As String, ByVal Track1 As String, ByVal Track2 As String, _
            ByVal BillingName As String, ByVal BillingAddress As String, ByVal BillingCity As String, _
            ByVal BillingState As String, ByVal BillingPostalCode As String, _
            ByVal BillingCountry As String, ByVal BillingPhone As String, ByVal BillingEmail As String, _
            ByVal ShippingName As String, ByVal ShippingAddress As String, ByVal ShippingCity As String, _
            ByVal ShippingState As String, ByVal ShippingPostalCode As String, _
            ByVal ShippingCountry As String, ByVal ShippingPhone As String, ByVal ShippingEmail As String, _
            ByVal ClientIPAddress As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
            ByRef TransactionID As String, ByRef TransactionDate As String, _
            ByRef TransactionTime As String, ByRef BalanceAmount As String) As Integer
            ' There are 36 entries: 30 inputs and six outputs. AccountNumber follows
            ' SalesTaxAmount directly because Currency is absent.
            Dim results() As Object = Invoke("GiftCardCharge", New Object() {StoreID, StoreKey, _
                ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
                SalesTaxAmount, AccountNumber, ExpirationMonth, ExpirationYear, Track1, Track2, _
                BillingName, BillingAddress, BillingCity, BillingState, BillingPostalCode, BillingCountry, _
                BillingPhone, BillingEmail, ShippingName, ShippingAddress, ShippingCity, ShippingState, _
                ShippingPostalCode, ShippingCountry, ShippingPhone, ShippingEmail, ClientIPAddress, _
                ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime, BalanceAmount})
            ' The outputs are at indices 1 to 6, with no approval or authorization number in this
            ' reply.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            TransactionDate = CStr(results(4))
            TransactionTime = CStr(results(5))
            ' BalanceAmount is the sixth ByRef parameter, so it is at index 6. Like every field
            ' here it is a string, so any arithmetic on it needs the caller to parse it.
            BalanceAmount = CStr(results(6))
            ' The return value is read from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' Gift card refund takes the same ten inputs as CreditCardRefund. Its reply drops
        ''' ApprovalNumber and adds BalanceAmount at the end.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/GiftCardRefund", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GiftCardRefund(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal ReferenceNumber As String, ByVal CashierNumber As String, _
            ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
            ByVal OriginalTransactionID As String, ByVal OriginalTransactionAmount As String, _
            ByVal ClientIPAddress As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
            ByRef TransactionID As String, ByRef TransactionDate As String, _
            ByRef TransactionTime As String, ByRef BalanceAmount As String) As Integer
            ' There are 16 entries: 10 inputs and six outputs.
            Dim results() As Object = Invoke("GiftCardRefund", New Object() {StoreID, StoreKey, _
                ApplicationID, ReferenceNumber, CashierNumber, TransactionAmount, SalesTaxAmount, _
                OriginalTransactionID, OriginalTransactionAmount, ClientIPAddress, ResultCode, _
                ResultMessage, TransactionID, TransactionDate, TransactionTime, BalanceAmount})
            ' The result code and message are at indices 1 and 2.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            ' TransactionDate is at index 4 here, not 5 as in CreditCardRefund, because no
            ' ApprovalNumber comes before it.
            TransactionDate = CStr(results(4))
            TransactionTime = CStr(results(5))
            ' BalanceAmount is the last output, at index 6.
            BalanceAmount = CStr(results(6))
            ' The status comes from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' Gift card credit sends the card and billing fields but no shipping block, no Currency
        ''' and no CardVerificationValue.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/GiftCardCredit", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GiftCardCredit(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
            ByVal CashierNumber As String, ByVal TransactionAmount As String, _
            ByVal SalesTaxAmount As String, ByVal AccountNumber As String, ByVal ExpirationMonth As String, _
            ByVal ExpirationYear As String, ByVal Track1 As String, ByVal Track2 As String, _
            ByVal BillingName As String, ByVal BillingAddress As String, ByVal BillingCity As String, _
            ByVal BillingState As String, ByVal BillingPostalCode As String, _
            ByVal BillingCountry As String, ByVal BillingPhone As String, ByVal BillingEmail As String, _
            ByVal ClientIPAddress As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
            ByRef TransactionID As String, ByRef TransactionDate As String, _
            ByRef TransactionTime As String, ByRef BalanceAmount As String) As Integer
            ' There are 28 entries: 22 inputs and six outputs.
            Dim results() As Object = Invoke("GiftCardCredit", New Object() {StoreID, StoreKey, _
                ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
                SalesTaxAmount, AccountNumber, ExpirationMonth, ExpirationYear, Track1, Track2, _
                BillingName, BillingAddress, BillingCity, BillingState, BillingPostalCode, BillingCountry, _
                BillingPhone, BillingEmail, ClientIPAddress, ResultCode, ResultMessage, TransactionID, _
                TransactionDate, TransactionTime, BalanceAmount})
            ' The six outputs follow the same order as GiftCardCharge.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            TransactionDate = CStr(results(4))
            TransactionTime = CStr(results(5))
            ' BalanceAmount is at index 6.
            BalanceAmount = CStr(results(6))
            ' The return value is read from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' Balance inquiry takes no ReferenceNumber, TransactionAmount or SalesTaxAmount. It still
        ''' returns a TransactionID along with the balance.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/GiftCardBalanceInquiry", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GiftCardBalanceInquiry(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal TerminalID As String, ByVal CashierNumber As String, _
            ByVal AccountNumber As String, ByVal ExpirationMonth As String, ByVal ExpirationYear As String, _
            ByVal Track1 As String, ByVal Track2 As String, ByVal ClientIPAddress As String, _
            ByRef ResultCode As String, ByRef ResultMessage As String, ByRef TransactionID As String, _
            ByRef TransactionDate As String, ByRef TransactionTime As String, ByRef BalanceAmount As String) As Integer
            ' There are 17 entries: 11 inputs and six outputs. CashierNumber follows TerminalID
            ' directly because ReferenceNumber is absent.
            Dim results() As Object = Invoke("GiftCardBalanceInquiry", New Object() {StoreID, StoreKey, _
                ApplicationID, TerminalID, CashierNumber, AccountNumber, ExpirationMonth, ExpirationYear, _
                Track1, Track2, ClientIPAddress, ResultCode, ResultMessage, TransactionID, TransactionDate, _
                TransactionTime, BalanceAmount})
            ' The outputs at indices 1 to 6 follow the same layout as the other gift card calls.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            TransactionDate = CStr(results(4))
            TransactionTime = CStr(results(5))
            ' BalanceAmount is read from index 6.
            BalanceAmount = CStr(results(6))
            ' The status comes from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' Activation sends TransactionAmount but no SalesTaxAmount, billing, shipping or
        ''' ClientIPAddress.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/GiftCardActivate", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GiftCardActivate(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
            ByVal CashierNumber As String, ByVal TransactionAmount As String, _
            ByVal AccountNumber As String, ByVal ExpirationMonth As String, ByVal ExpirationYear As String, _
            ByVal Track1 As String, ByVal Track2 As String, ByRef ResultCode As String, _
            ByRef ResultMessage As String, ByRef TransactionID As String, ByRef TransactionDate As String, _
            ByRef TransactionTime As String, ByRef BalanceAmount As String) As Integer
            ' There are 18 entries: 12 inputs and six outputs.
            Dim results() As Object = Invoke("GiftCardActivate", New Object() {StoreID, StoreKey, _
                ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
                AccountNumber, ExpirationMonth, ExpirationYear, Track1, Track2, ResultCode, ResultMessage, _
                TransactionID, TransactionDate, TransactionTime, BalanceAmount})
            ' The outputs at indices 1 to 6 match the other gift card replies.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            TransactionDate = CStr(results(4))
            TransactionTime = CStr(results(5))
            ' BalanceAmount is at index 6.
            BalanceAmount = CStr(results(6))
            ' The return value is read from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' Deactivation takes the same parameters, with the same reply layout, as GiftCardActivate;
        ''' only the operation name differs.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/GiftCardDeactivate", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GiftCardDeactivate(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
            ByVal CashierNumber As String, ByVal TransactionAmount As String, _
            ByVal AccountNumber As String, ByVal ExpirationMonth As String, ByVal ExpirationYear As String, _
            ByVal Track1 As String, ByVal Track2 As String, ByRef ResultCode As String, _
            ByRef ResultMessage As String, ByRef TransactionID As String, ByRef TransactionDate As String, _
            ByRef TransactionTime As String, ByRef BalanceAmount As String) As Integer
            ' There are 18 entries in the same order as the activate call.
            Dim results() As Object = Invoke("GiftCardDeactivate", New Object() {StoreID, StoreKey, _
                ApplicationID, TerminalID, ReferenceNumber, CashierNumber, TransactionAmount, _
                AccountNumber, ExpirationMonth, ExpirationYear, Track1, Track2, ResultCode, ResultMessage, _
                TransactionID, TransactionDate, TransactionTime, BalanceAmount})
            ' Outputs are read from indices 1 to 6 as in activation.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            TransactionID = CStr(results(3))
            TransactionDate = CStr(results(4))
            TransactionTime = CStr(results(5))
            ' BalanceAmount is at index 6.
            BalanceAmount = CStr(results(6))
            ' The status comes from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' The query sends DeliveryMethod and many filter strings, including Reserved1 and
        ''' Reserved2, exactly as given. Unlike every other operation here, it has no ResultCode or
        ''' ResultMessage, so the returned integer is the only status it reports.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/QueryTransactions", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function QueryTransactions(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal DeliveryMethod As String, ByVal TransactionID As String, _
            ByVal TerminalID As String, ByVal TransactionType As String, ByVal TransactionStatus As String, _
            ByVal TransactionDateBegin As String, ByVal TransactionDateEnd As String, _
            ByVal TransactionTimeBegin As String, ByVal TransactionTimeEnd As String, _
            ByVal Reserved1 As String, ByVal Reserved2 As String, ByVal ParentTransactionID As String, _
            ByVal ReferenceNumber As String, ByVal CashierNumber As String, _
            ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
            ByVal CashBackAmount As String, ByVal Currency As String, ByVal AccountNumber As String, _
            ByVal ExpirationMonth As String, ByVal ExpirationYear As String, ByVal RoutingNumber As String, _
            ByVal CheckNumber As String, ByVal BillingName As String, ByVal BillingAddress As String, _
            ByVal BillingCity As String, ByVal BillingState As String, ByVal BillingPostalCode As String, _
            ByVal BillingCountry As String, ByVal BillingPhone As String, ByVal BillingEmail As String, _
            ByVal ShippingName As String, ByVal ShippingAddress As String, ByVal ShippingCity As String, _
            ByVal ShippingState As String, ByVal ShippingPostalCode As String, _
            ByVal ShippingCountry As String, ByVal ShippingPhone As String, ByVal ShippingEmail As String, _
            ByVal ApprovalNumber As String, ByVal ClientIPAddress As String, _
            ByVal OriginalTransactionID As String, ByVal OriginalTransactionAmount As String, _
            ByRef ItemCount As String, ByRef QueryDataSize As String, ByRef QueryData As String) As Integer
            ' There are 49 entries: 46 inputs and three outputs. This is the longest array in the
            ' class, so it is where a misplaced entry is easiest to miss.
            Dim results() As Object = Invoke("QueryTransactions", New Object() {StoreID, StoreKey, _
                ApplicationID, DeliveryMethod, TransactionID, TerminalID, TransactionType, _
                TransactionStatus, TransactionDateBegin, TransactionDateEnd, TransactionTimeBegin, _
                TransactionTimeEnd, Reserved1, Reserved2, ParentTransactionID, ReferenceNumber, _
                CashierNumber, TransactionAmount, SalesTaxAmount, CashBackAmount, Currency, AccountNumber, _
                ExpirationMonth, ExpirationYear, RoutingNumber, CheckNumber, BillingName, BillingAddress, _
                BillingCity, BillingState, BillingPostalCode, BillingCountry, BillingPhone, BillingEmail, _
                ShippingName, ShippingAddress, ShippingCity, ShippingState, ShippingPostalCode, _
                ShippingCountry, ShippingPhone, ShippingEmail, ApprovalNumber, ClientIPAddress, _
                OriginalTransactionID, OriginalTransactionAmount, ItemCount, QueryDataSize, QueryData})
            ' ItemCount is the first ByRef parameter, so it is at index 1.
            ItemCount = CStr(results(1))
            ' QueryDataSize, at index 2, is a string like ItemCount. Any numeric use requires the
            ' caller to convert it.
            QueryDataSize = CStr(results(2))
            ' QueryData arrives as one string at index 3, and this method does not parse it.
            QueryData = CStr(results(3))
            ' The return value is read from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' The totals query has exactly the same 49 parameters and reply layout as
        ''' QueryTransactions; only the operation name differs.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/QueryTransactionTotals", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function QueryTransactionTotals(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal DeliveryMethod As String, ByVal TransactionID As String, _
            ByVal TerminalID As String, ByVal TransactionType As String, ByVal TransactionStatus As String, _
            ByVal TransactionDateBegin As String, ByVal TransactionDateEnd As String, _
            ByVal TransactionTimeBegin As String, ByVal TransactionTimeEnd As String, _
            ByVal Reserved1 As String, ByVal Reserved2 As String, ByVal ParentTransactionID As String, _
            ByVal ReferenceNumber As String, ByVal CashierNumber As String, _
            ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
            ByVal CashBackAmount As String, ByVal Currency As String, ByVal AccountNumber As String, _
            ByVal ExpirationMonth As String, ByVal ExpirationYear As String, ByVal RoutingNumber As String, _
            ByVal CheckNumber As String, ByVal BillingName As String, ByVal BillingAddress As String, _
            ByVal BillingCity As String, ByVal BillingState As String, ByVal BillingPostalCode As String, _
            ByVal BillingCountry As String, ByVal BillingPhone As String, ByVal BillingEmail As String, _
            ByVal ShippingName As String, ByVal ShippingAddress As String, ByVal ShippingCity As String, _
            ByVal ShippingState As String, ByVal ShippingPostalCode As String, _
            ByVal ShippingCountry As String, ByVal ShippingPhone As String, ByVal ShippingEmail As String, _
            ByVal ApprovalNumber As String, ByVal ClientIPAddress As String, _
            ByVal OriginalTransactionID As String, ByVal OriginalTransactionAmount As String, _
            ByRef ItemCount As String, ByRef QueryDataSize As String, ByRef QueryData As String) As Integer
            ' There are 49 entries in the same order as QueryTransactions. The two lists must be
            ' edited together.
            Dim results() As Object = Invoke("QueryTransactionTotals", New Object() {StoreID, StoreKey, _
                ApplicationID, DeliveryMethod, TransactionID, TerminalID, TransactionType, _
                TransactionStatus, TransactionDateBegin, TransactionDateEnd, TransactionTimeBegin, _
                TransactionTimeEnd, Reserved1, Reserved2, ParentTransactionID, ReferenceNumber, _
                CashierNumber, TransactionAmount, SalesTaxAmount, CashBackAmount, Currency, AccountNumber, _
                ExpirationMonth, ExpirationYear, RoutingNumber, CheckNumber, BillingName, BillingAddress, _
                BillingCity, BillingState, BillingPostalCode, BillingCountry, BillingPhone, BillingEmail, _
                ShippingName, ShippingAddress, ShippingCity, ShippingState, ShippingPostalCode, _
                ShippingCountry, ShippingPhone, ShippingEmail, ApprovalNumber, ClientIPAddress, _
                OriginalTransactionID, OriginalTransactionAmount, ItemCount, QueryDataSize, QueryData})
            ' ItemCount is at index 1, as in QueryTransactions.
            ItemCount = CStr(results(1))
            QueryDataSize = CStr(results(2))
            ' QueryData is the last output, at index 3.
            QueryData = CStr(results(3))
            ' The return value comes from slot 0.
            Return CInt(results(0))
        End Function

        ''' <summary>
        ''' The reversal identifies its target by ReferenceNumber and TransactionAmount, so it needs
        ''' no TransactionID from an earlier reply.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/TimeOutReversal", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, _
            Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function TimeOutReversal(ByVal StoreID As String, ByVal StoreKey As String, _
            ByVal ApplicationID As String, ByVal ReferenceNumber As String, _
            ByVal TransactionAmount As String, ByRef ResultCode As String, ByRef ResultMessage As String) As Integer
            ' There are seven entries: five inputs and the two ByRef outputs.
            Dim results() As Object = Invoke("TimeOutReversal", New Object() {StoreID, StoreKey, _
                ApplicationID, ReferenceNumber, TransactionAmount, ResultCode, ResultMessage})
            ' The reply is the same three-slot layout as SystemCheck and VoidTransaction.
            ResultCode = CStr(results(1))
            ResultMessage = CStr(results(2))
            ' The status comes from slot 0.
            Return CInt(results(0))
        End Function

    End Class

End Namespace
