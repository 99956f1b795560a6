' Sends one card transaction to a remote payment gateway and fills the inherited Response from its
' reply. Process runs a fixed sequence: PreValidate checks the fields that the transaction type
' needs, and SetupGateway loads the request fields into propertyList and the code-to-text table
' into rtnCodeDesc. BuildURL and PostIt then send the fields to the endpoint returned by checkURL,
' and ParseResponse reads the comma-separated reply. Authorisation types send card, customer and
' address data, while capture and credit types send only merchant, amount, currency and the
' earlier transaction ID. Both tables are instance state filled with Hashtable.Add, so an instance
' is meant for a single Process call.
Imports System.Web
''' <summary>
''' Summary of LocalGateway.
''' </summary>
Public Class LocalGateway
    Inherits GatewayBase

    ''' <summary>
    ''' Built-in endpoint, handed to CheckURL together with the merchant's configured live URL.
    ''' </summary>
    Private Const gatewayURL As String = "https://select.worldpay.com/wcc/authorise"
    ''' <summary>
    ''' Request fields keyed by the gateway's parameter names. SetupGateway fills them and BuildURL
    ''' turns them into the posted request string.
    ''' </summary>
    Private propertyList As New Hashtable
    ''' <summary>
    ''' Maps a reply's third field to readable text. SetupGateway fills it, so ParseResponse depends
    ''' on SetupGateway having run first.
    ''' </summary>
    Private rtnCodeDesc As New Hashtable

    Public Sub New()

    End Sub


    ' **********************************************
    ' Encoding may be needed	
    Private Shadows Function checkURL(ByVal userURL As String, ByVal constURL As String) As String
        ' The result of the base CheckURL is used as the post target in Process.
        Return MyBase.CheckURL(userURL, constURL)
    End Function


    ''' <summary>
    ''' Returns False as soon as validation or parsing fails. On a validation failure nothing is
    ''' posted and Errors carries the reason; a reply with fewer than three fields returns False
    ''' without setting any message.
    ''' </summary>
    Public Overrides Function Process() As Boolean
        If Not PreValidate() Then
            Return False
        End If

        SetupGateway()
        ' Only Merchant.URL_Live is offered as the user URL, so test and live requests go to the
        ' same endpoint. Test mode changes only the testMode field added in SetupGateway.
        Dim returnString As String = PostIt(BuildURL(Me.propertyList), checkURL(Me.Merchant.URL_Live, gatewayURL))
        If Not ParseResponse(returnString) Then
            Return False
        End If
        Return True
    End Function


    Private Overloads Function PreValidate() As Boolean

        ' Each row pairs a value (column 0) with the label used for it (column 1) and is passed to
        ' the base preValidate. VB upper bounds are inclusive, so ReDim Fields(8, 1) gives nine
        ' rows of two columns.
        Dim Fields(,) As String
        Select Case Me.Transaction.Type
            Case TransactionTypes.Auth_Only, TransactionTypes.Auth_Capture
                ReDim Fields(8, 1)

                Fields(0, 0) = Me.Merchant.ID
                Fields(0, 1) = "Merchant.ID"

                Fields(1, 0) = Me.Merchant.Password
                Fields(1, 1) = "Merchant.Password"

                Fields(2, 0) = Me.Transaction.Amount.ToString()
                Fields(2, 1) = "Transaction.Amount"

                Fields(3, 0) = Me.Transaction.CurrencyCode
                Fields(3, 1) = "Transaction.CurrencyCode"

                Fields(4, 0) = Me.Transaction.OrderID
                Fields(4, 1) = "Transaction.OrderID"

                Fields(5, 0) = Me.CreditCard.Number
                Fields(5, 1) = "CreditCard.Number"

                Fields(6, 0) = Me.CreditCard.ExpMonth
                Fields(6, 1) = "CreditCard.ExpMonth"

                Fields(7, 0) = Me.CreditCard.ExpYear
                Fields(7, 1) = "CreditCard.ExpYear"

                Fields(8, 0) = Me.CreditCard.NameOnCard
                Fields(8, 1) = "CreditCard.NameOnCard"
                Return MyBase.preValidate(Fields)
            ' Capture and credit need 5 fields, including Transaction.ID. No card or customer
            ' data is checked here.
            Case TransactionTypes.Capture_Only, TransactionTypes.Prior_Auth_Capture, TransactionTypes.Credit

                ReDim Fields(4, 1)

                Fields(0, 0) = Me.Merchant.ID
                Fields(0, 1) = "Merchant.ID"

                Fields(1, 0) = Me.Merchant.Password
                Fields(1, 1) = "Merchant.Password"

                Fields(2, 0) = Me.Transaction.Amount.ToString()
                Fields(2, 1) = "Transaction.Amount"

                Fields(3, 0) = Me.Transaction.CurrencyCode
                Fields(3, 1) = "Transaction.CurrencyCode"

                Fields(4, 0) = Me.Transaction.ID
                Fields(4, 1) = "Transaction.ID"

                Return MyBase.preValidate(Fields)
            ' Any type not listed above, including Void, stops here before anything is sent.
            Case Else
                Me.Errors._Message = "Not a valid Transaction Method"
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Keys are added with Hashtable.Add, which throws on a key that is already present. A second
    ''' call on the same instance would therefore fail at "instId".
    ''' </summary>
    Private Sub SetupGateway()
        Select Case Me.Transaction.Type
            Case TransactionTypes.Auth_Only, TransactionTypes.Auth_Capture
                Me.propertyList.Add("instId", Me.Merchant.ID)
                Me.propertyList.Add("authPW", Me.Merchant.Password)
                Me.propertyList.Add("amount", Me.Transaction.Amount)
                Me.propertyList.Add("currency", Me.Transaction.CurrencyCode)
                Me.propertyList.Add("cardName", Me.CreditCard.NameOnCard)
                Me.propertyList.Add("cardNo", Me.CreditCard.Number)
                Me.propertyList.Add("cardExpMonth", Me.CreditCard.ExpMonth)
                Me.propertyList.Add("cardExpYear", Me.CreditCard.ExpYear)
                Me.propertyList.Add("cartId", Me.Transaction.OrderID)
                ' The two authorisation types differ only in the authMode value sent.
                If Me.Transaction.Type = TransactionTypes.Auth_Capture Then
                    Me.propertyList.Add("authMode", "A")
                ElseIf Me.Transaction.Type = TransactionTypes.Auth_Only Then
                    Me.propertyList.Add("authMode", "E")
                End If
                ' The field is omitted entirely in live mode rather than sent with another value.
                If Me.Transaction.Test = True Then
                    Me.propertyList.Add("testMode", "100")
                End If
                Me.propertyList.Add("desc", Me.Transaction.Description)
                ' Parts are joined with fixed separators, so empty parts leave extra spaces. For
                ' example, Street1 "1 High St", empty Street2, City "Leeds" and State "WY" give "1
                ' High St  Leeds, WY".
                Me.propertyList.Add("name", Me.Customer.FirstName & " " & Me.Customer.LastName)
                Me.propertyList.Add("address", Me.Address.Street1 & " " & Me.Address.Street2 & " " & Me.Address.City & ", " & Me.Address.State)
                Me.propertyList.Add("postcode", Me.Address.Zip)
                ' A three-letter code or an English country name, such as "USA" or "United
                ' Kingdom", is sent as its two-letter code; a value that names no region as it is.
                If Me.Address.Country.Trim.Length > 2 Then
                    Dim country As String = Me.Address.Country.Trim
                    For Each culture As CultureInfo In CultureInfo.GetCultures(CultureTypes.SpecificCultures)
                        ' Several cultures share a region, for example en-GB and cy-GB, so the
                        ' same region may be tested more than once until one matches.
                        Dim region As New RegionInfo(culture.Name)
                        If String.Compare(country, region.ThreeLetterISORegionName, True) = 0 OrElse String.Compare(country, region.EnglishName, True) = 0 Then
                            country = region.TwoLetterISORegionName
                            Exit For
                        End If
                    Next
                    Me.propertyList.Add("country", country)
                Else
                    Me.propertyList.Add("country", Me.Address.Country)
                End If
                Me.propertyList.Add("tel", Me.Customer.Phone)
                Me.propertyList.Add("fax", Me.Customer.Fax)
                Me.propertyList.Add("email", Me.Customer.Email)
            ' These types send only five fields plus op, and transId comes from Transaction.ID.
            ' Credit maps to a partial refund; both capture types map to a full
            ' post-authorisation.
            Case TransactionTypes.Capture_Only, TransactionTypes.Prior_Auth_Capture, TransactionTypes.Credit
                Me.propertyList.Add("instId", Me.Merchant.ID)
                Me.propertyList.Add("authPW", Me.Merchant.Password)
                Me.propertyList.Add("amount", Me.Transaction.Amount)
                Me.propertyList.Add("currency", Me.Transaction.CurrencyCode)
                Me.propertyList.Add("transId", Me.Transaction.ID)
                If Me.Transaction.Type = TransactionTypes.Credit Then
                    Me.propertyList.Add("op", "refund-partial")
                Else
                    Me.propertyList.Add("op", "postAuth-full")
                End If
        End Select

        ' Hashtable keys are compared case-sensitively and must be unique, while texts may repeat,
        ' as the two currency/amount entries do. A new code needs a new key here, or ParseResponse
        ' falls back to the raw code.
        rtnCodeDesc.Add("PMII.noInstallation", "Could not find Installation")
        rtnCodeDesc.Add("PMII.badCurrency", "Invalid currency")
        rtnCodeDesc.Add("PMII.badParameters", "Invalid parameters passed")
        rtnCodeDesc.Add("PMII.badCurrencyAmount", "Could not retrieve currency/amount")
        rtnCodeDesc.Add("PMII.badAcqAmount", "Could not retrieve currency/amount")
        rtnCodeDesc.Add("PMII.badPayMethodAndAcqAmount", "Sorry, the merchant doesn't have any suitable accounts for this purchase")
        rtnCodeDesc.Add("PMII.badPaymentMethod", "Sorry, we cannot process that payment. Please contact your card issuer for advice. ")
        rtnCodeDesc.Add("cardbe.msg.unknown", "Sorry, there has been a problem processing this transaction. Please contact the merchant with the following information: unknown internal problem")
        rtnCodeDesc.Add("cardbe.msg.commsFail", "Sorry, there has been a communications problem. Please contact the merchant with the following information: status Z internal problem")
        rtnCodeDesc.Add("cardbe.msg.authorised", "Thank you. Your payment was successful.")
        rtnCodeDesc.Add("cardbe.msg.error", "Sorry, there has been a problem processing this transaction. Please contact the merchant with the following information: status E internal error")
        rtnCodeDesc.Add("cardbe.msg.internalError", "Sorry, there has been a problem processing this transaction. Please check that you have entered the correct card details or try again with a different card.")
        rtnCodeDesc.Add("cardbe.msg.declined", "Declined. Sorry this transaction has been declined by your card issuer. No further information was passed to WorldPay as part of your confidentiality agreement with your card issuer. You may wish to try another card.")
        rtnCodeDesc.Add("cardbe.msg.cardTypeUnknown", "Sorry, your card type has not been recognised. Please check your card details and re-enter below.")
        rtnCodeDesc.Add("cardbe.msg.cardNoInvalid", "Sorry, the card number you entered is not valid. Please check your card details and re-enter below.")
        rtnCodeDesc.Add("cardbe.msg.issueNoRequired", "Please enter your issue number.")
        rtnCodeDesc.Add("cardbe.msg.issueNoNotApplicable", "An issue number is not required for your card type. Please check your card details and re-enter below.")
        rtnCodeDesc.Add("cardbe.msg.unacceptableCardType", "Sorry, this card type is not accepted.  Please click start again and try another card.")
        rtnCodeDesc.Add("cardbe.msg.testCardAuth", "A test card has just authorised. If you received this message in error, please contact your card issuer.")
        rtnCodeDesc.Add("cardbe.msg.ceilingLimit", "Sorry, there has been a problem processing this transaction. Please contact the merchant with the following information: ceiling limit reached")
        rtnCodeDesc.Add("cardbe.msg.knownTestCard", "You have entered the details of a known test card. If you received this message in error, please contact your card issuer.")
        rtnCodeDesc.Add("cardbe.msg.invalidExpiryDate", "Sorry, the expiry date entered is incorrect. Please check your card details and try again.")
        rtnCodeDesc.Add("cardbe.msg.invalidStartDate", "Sorry, the start date entered is incorrect. Please check your card details and try again.")
        rtnCodeDesc.Add("cardbe.msg.invalidZeroAmount", "Sorry, there was an error passing purchase instructions to WorldPay. Please report this error to the store.")
        rtnCodeDesc.Add("cardbe.msg.invalidIssueNumber", "Your issue number is incorrect. Please check your card details and try again.")
        rtnCodeDesc.Add("cardbe.msg.bankReferral", "This transaction was not authorised by your card issuer. This authorisation request was denied as further identity checks cannot be carried out on an internet transaction. You may wish to try another card.")
        rtnCodeDesc.Add("cardbe.msg.bankDeclined", "Declined. Sorry this transaction has been declined by your card issuer. No further information was passed to WorldPay as part of your confidentiality agreement with your card issuer. You may wish to try another card.")
        rtnCodeDesc.Add("cardbe.msg.tryAnotherCard", "This transaction has been declined by your card issuer. You may wish to try another card.")
        rtnCodeDesc.Add("cardbe.msg.unknownStatus", "Sorry, there has been a problem processing this transaction. Please try again or contact the merchant with the following information: unknown status")
        rtnCodeDesc.Add("cardbe.msg.testSuccess", "This transaction has been authorised.")
        rtnCodeDesc.Add("cardbe.msg.testFailure", "This transaction has been declined. Please contact your card issuer for advice.")
        rtnCodeDesc.Add("cardbe.msg.wafBlocked", "This transaction has been declined. You may wish to try another card, or contact the merchant with the following information: WorldAlert check")
        rtnCodeDesc.Add("cardbe.msg.nullWPEFTResponse", "Sorry, there has been a problem processing this transaction. Please contact the merchant with the following information: null WPEFT response")
    End Sub

    Private Shadows Function BuildURL(ByVal list As Hashtable) As String
        Return MyBase.BuildURL(list)
    End Function


    Private Shadows Function PostIt(ByVal RequestString As String, ByVal gatewayURL As String) As String
        ' HttpContext.Current is Nothing outside an ASP.NET request, so tracing is skipped there
        ' and the post still happens.
        If System.Web.HttpContext.Current IsNot Nothing Then
            System.Web.HttpContext.Current.Trace.Write("Posting request to " & gatewayURL)
        End If
        Return MyBase.PostIt(RequestString, gatewayURL)
    End Function

    Private Function ParseResponse(ByVal theResponse As String) As Boolean

        If System.Web.HttpContext.Current IsNot Nothing Then
            System.Web.HttpContext.Current.Trace.Write(theResponse)
        End If

        Try
            ' The reply is read positionally: approval code, transaction ID, response code. For
            ' example, "A,12345,cardbe.msg.authorised" gives ApprovalCode "A", TransactionID
            ' "12345" and the text "Thank you. Your payment was successful."
            Dim responseParts() As String = Split(theResponse, ",")

            ' A reply with fewer than three parts, such as an empty string or a single message,
            ' leaves Response untouched and returns False.
            If responseParts.Length > 2 Then
                Me.Response._ApprovalCode = Trim(responseParts(0))
                Me.Response._TransactionID = Trim(responseParts(1))
                Me.Response._ResponseCode = Trim(responseParts(2))

                Dim strStatus As String
                ' VB Trim removes only spaces, so line feeds are stripped separately to let a code
                ' at the end of a line still match its key.
                strStatus = rtnCodeDesc(Replace(Trim(responseParts(2)), vbLf, ""))
                ' A missing key returns Nothing, and in VB Nothing = "" is True, so the first test
                ' already covers it. For example, "D,0,XYZ" gives ResponseText "XYZ".
                If strStatus = "" Or strStatus Is Nothing Then
                    strStatus = responseParts(2)
                End If

                Me.Response._ResponseText = strStatus

                ' The untrimmed first part is compared, so approval needs it to be exactly "A".
                ' Any other value, such as "D", leaves Approved False.
                If responseParts(0) = "A" Then
                    Me.Response._Approved = True
                Else
                    Me.Response._Approved = False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            ' Any exception during parsing marks the response unapproved and puts the exception
            ' text into Errors. ProcessCard later shows that text with an "ERROR: " prefix.
            Me.Response._Approved = False
            Me.Errors._Message = ex.Message
            Return False
        End Try
        Return True
    End Function
End Class
