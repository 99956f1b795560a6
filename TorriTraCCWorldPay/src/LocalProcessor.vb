' Exposes the gateway as a credit card processor plugin. Each interface method passes a one-letter
' code to ProcessCard, which reads the stored settings, copies the terminal's customer, address,
' card and amount data into a new LocalGateway, chooses the transaction type and calls Process.
' The gateway's approval code, text and transaction ID are written back onto the terminal, and the
' Boolean result follows only the gateway's Response.Approved. Without a configuration provider,
' defaults apply: empty credentials, test mode and USD.
Imports TorriTra.BVC.Interfaces
Public Class LocalProcessor
    Inherits TorriTraPlugin
    Implements ICreditCardProcessor

    Public Sub New()
        _Author = "BV Software"
        _ComponentID = "6046E911-FF2D-41d6-8328-114452D2B398"
        _DisplayName = "World Pay Processor"
        ' The editor is given the same component ID as this plugin.
        _Editor = New LocalEditor
        _Editor.ComponentID = Me._ComponentID
    End Sub

    ''' <summary>
    ''' Runs the base configuration first, then the editor's. Returns True only when an editor
    ''' exists and its own Configure succeeds.
    ''' </summary>
    Public Overrides Function Configure(ByRef owner As Object, ByVal context As TorriTra.BVC.Interfaces.IConfigurationProvider) As Boolean
        MyBase.Configure(owner, context)
        If _Editor IsNot Nothing Then
            If _Editor.Configure(context) = True Then Return True
        End If
        Return False
    End Function

#Region "ICreditCardProcessor"

    ''' <summary>
    ''' The codes map to transaction types in ProcessCard's Select Case: "A" Auth_Only, "S"
    ''' Auth_Capture, "P" Prior_Auth_Capture, "V" Void, "C" Credit.
    ''' </summary>
    Public Function Authorize(ByVal terminal As TorriTra.BVC.Interfaces.ICreditCardTerminal) As Boolean Implements TorriTra.BVC.Interfaces.ICreditCardProcessor.Authorize
        Return ProcessCard("A", terminal)
    End Function

    Public Function Charge(ByVal terminal As TorriTra.BVC.Interfaces.ICreditCardTerminal) As Boolean Implements TorriTra.BVC.Interfaces.ICreditCardProcessor.Charge
        Return ProcessCard("S", terminal)
    End Function

    Public Function PostAuthorize(ByVal terminal As TorriTra.BVC.Interfaces.ICreditCardTerminal) As Boolean Implements TorriTra.BVC.Interfaces.ICreditCardProcessor.PostAuthorize
        Return ProcessCard("P", terminal)
    End Function

    Public Function Refund(ByVal terminal As TorriTra.BVC.Interfaces.ICreditCardTerminal) As Boolean Implements TorriTra.BVC.Interfaces.ICreditCardProcessor.Refund
        Return ProcessCard("C", terminal)
    End Function

    Public Function VoidCharge(ByVal terminal As TorriTra.BVC.Interfaces.ICreditCardTerminal) As Boolean Implements TorriTra.BVC.Interfaces.ICreditCardProcessor.VoidCharge
        Return ProcessCard("V", terminal)
    End Function

    ''' <summary>
    ''' This method will process credit card transactions through the gateway.  The response
    ''' code, message and transaction id are passed back to the terminal object.  If the credit
    ''' card transaction fails, an error message will be passed back to the terminal object.
    ''' </summary>
    Private Function ProcessCard(ByVal chargeType As String, ByVal terminal As TorriTra.BVC.Interfaces.ICreditCardTerminal) As Boolean
        ' Stays False on every path except an approved response.
        Dim returnValue As Boolean = False

        Try
            Dim mUsername As String = ""
            Dim mPassword As String = ""
            Dim mUserid As String = ""
            Dim mMode As String = ""
            Dim mLiveURL As String = ""
            Dim mTestURL As String = ""
            Dim mOtherURL As String = ""
            Dim mGateway As String = ""

            ' Default used when the settings have no CurrencyCode entry or it is Nothing.
            Dim mCurrency As String = "USD"

            If _ConfigurationProvider IsNot Nothing Then
                Dim settings As System.Collections.Hashtable = _ConfigurationProvider.GetAllSettings(Me.ComponentID)
                If settings IsNot Nothing Then
                    ' Each setting overwrites its default only when the key exists and its value
                    ' is not Nothing. An empty string stored in the settings still replaces the
                    ' default.
                    If settings.Contains("UserID") Then
                        If settings.Item("UserID") IsNot Nothing Then
                            mUserid = CType(settings.Item("UserID"), String)
                        End If
                    End If
                    If settings.Contains("Username") Then
                        If settings.Item("Username") IsNot Nothing Then
                            mUsername = CType(settings.Item("Username"), String)
                        End If
                    End If
                    If settings.Contains("Password") Then
                        If settings.Item("Password") IsNot Nothing Then
                            mPassword = CType(settings.Item("Password"), String)
                        End If
                    End If
                    If settings.Contains("Mode") Then
                        If settings.Item("Mode") IsNot Nothing Then
                            mMode = CType(settings.Item("Mode"), String)
                        End If
                    End If
                    If settings.Contains("TestURL") Then
                        If settings.Item("TestURL") IsNot Nothing Then
                            mTestURL = CType(settings.Item("TestURL"), String)
                        End If
                    End If
                    If settings.Contains("LiveURL") Then
                        If settings.Item("LiveURL") IsNot Nothing Then
                            mLiveURL = CType(settings.Item("LiveURL"), String)
                        End If
                    End If
                    If settings.Contains("OtherURL") Then
                        If settings.Item("OtherURL") IsNot Nothing Then
                            mOtherURL = CType(settings.Item("OtherURL"), String)
                        End If
                    End If
                    If settings.Contains("Gateway") Then
                        If settings.Item("Gateway") IsNot Nothing Then
                            mGateway = CType(settings.Item("Gateway"), String)
                        End If
                    End If
                    If settings.Contains("CurrencyCode") Then
                        If settings.Item("CurrencyCode") IsNot Nothing Then
                            mCurrency = CType(settings.Item("CurrencyCode"), String)
                        End If
                    End If
                End If
            End If

            ' A new gateway is created on each call, so its request and code tables start empty.
            ' This keeps within LocalGateway's one-Process-per-instance rule.
            Dim cart As New LocalGateway
            cart.Merchant.URL_Live = mLiveURL
            cart.Merchant.URL_Test = mTestURL
            cart.Merchant.URL_Other = mOtherURL

            ' **************************************
            ' ** Set the Transaction Mode
            ' ** MODE: 1=Live, otherwise Test
            ' *************************************/
            If mMode = "1" Then
                cart.Transaction.Test = False
            Else
                cart.Transaction.Test = True
            End If

            Dim month As String = ""
            Dim year As String = ""

            '//*************************************
            '//** make sure expiry month it correct
            '//*************************************/
            If terminal.CreditCardExpirationMonth.ToString.Length < 2 Then
                month = "0" & terminal.CreditCardExpirationMonth.ToString
            Else
                month = terminal.CreditCardExpirationMonth.ToString
            End If

            '//*************************************
            '//** and expiry year is correct
            '//*************************************/
            year = terminal.CreditCardExpirationYear.ToString


            ' *************************************
            ' ** Set preset merchant settings
            ' *************************************/
            cart.Merchant.ID = mUserid.Trim
            cart.Merchant.Login = mUsername.Trim
            cart.Merchant.Password = mPassword.Trim

            cart.Customer.FirstName = terminal.FirstName
            cart.Customer.LastName = terminal.LastName
            cart.Customer.Company = terminal.CompanyName
            cart.Customer.Email = terminal.EmailAddress
            cart.Customer.Phone = terminal.PhoneNumber
            ' This needs an ASP.NET request. Without one, HttpContext.Current is Nothing, and the
            ' resulting exception is caught below, so the call returns False with the exception
            ' text.
            cart.Customer.IPAddress = System.Web.HttpContext.Current.Request.UserHostAddress
            cart.Customer.Email = terminal.EmailAddress

            cart.Address.Street1 = terminal.AddressLine1
            cart.Address.Street2 = terminal.AddressLine2
            cart.Address.City = terminal.City
            cart.Address.State = terminal.Region
            cart.Address.Zip = terminal.PostalCode
            cart.Address.Country = terminal.Country

            cart.ShipCustomer.Phone = terminal.PhoneNumber

            cart.CreditCard.Number = terminal.CreditCardNumber
            cart.CreditCard.ExpMonth = month
            cart.CreditCard.ExpYear = year
            cart.CreditCard.Code = terminal.CreditCardVerificationCode
            cart.CreditCard.NameOnCard = terminal.CreditCardHolderName


            '// SET THE TRANSACTION DATA

            cart.Transaction.Amount = terminal.Amount
            cart.Transaction.Method = TransactionMethod.CreditCard
            cart.Transaction.OrderID = terminal.OrderNumber
            cart.Transaction.Description = "Payment transaction with BVC2004"
            ' Sent as the currency field for every transaction type, and required by PreValidate.
            cart.Transaction.CurrencyCode = mCurrency

            ' **************************************
            ' ** the prior auth code when you have
            ' ** a pre-auth transaction and not charged
            ' ** the card
            ' *************************************/
            cart.Transaction.ApprovalCode = terminal.ResponseCode

            ' **************************************
            ' ** the prior transaction id
            ' ** only need this when your doing a credit or prior auth capture
            ' *************************************/
            cart.Transaction.ReferenceID = terminal.OriginalTransactionID


            ' **************************************
            ' MD5 Hash Settings
            ' *************************************
            cart.Transaction.MD5HashValue = "" ' Enter MD5 Salt Value

            cart.Transaction.CvvEnable = True
            cart.Transaction.AvsEnable = True
            ' For "P", "V" and "C" the original transaction ID becomes Transaction.ID. PreValidate
            ' requires it for capture and credit, and SetupGateway sends it as transId.
            Select Case chargeType
                Case "S" ' charge and submit for processing
                    cart.Transaction.Type = TransactionTypes.Auth_Capture
                Case "A" ' Authorize only 
                    cart.Transaction.Type = TransactionTypes.Auth_Only
                Case "P"
                    cart.Transaction.Type = TransactionTypes.Prior_Auth_Capture
                    cart.Transaction.ID = terminal.OriginalTransactionID
                Case "V" 'Void
                    cart.Transaction.Type = TransactionTypes.Void
                    cart.Transaction.ID = terminal.OriginalTransactionID
                Case "C" 'Credit/refund
                    cart.Transaction.Type = TransactionTypes.Credit
                    cart.Transaction.ID = terminal.OriginalTransactionID
            End Select

            ' The Boolean from Process is not used. The outcome is read from Response and Errors
            ' instead.
            cart.Process()

            ' ResponseCode receives the gateway's approval code, the first field of the reply,
            ' such as "A".
            terminal.ResponseCode = cart.Response.ApprovalCode
            terminal.ResponseMessage = cart.Response.ResponseText & " " & cart.Response.ReasonText
            terminal.ResponseTransactionID = cart.Response.TransactionID

            Dim rtn As String = cart.Errors.Message

            ' A non-empty gateway error, such as a failed validation or a parse exception,
            ' replaces the response text with "ERROR: " and the message.
            If rtn <> "" Then
                terminal.ResponseMessage = "ERROR: " & rtn
                returnValue = False
            End If

            ' ** Check Transaction Status
            ' ********************************************************
            If cart.Response.Approved = True Then
                returnValue = True
                Return returnValue
            Else
                returnValue = False
            End If
        Catch ex As Exception
            ' Any exception, including one from reading settings or HttpContext, ends with False
            ' and writes the message and stack trace to the terminal.
            returnValue = False
            terminal.ResponseMessage = "An Unknown Payment Error Occred: " & ex.Message & " " & ex.StackTrace
        End Try
        Return returnValue
    End Function


#End Region

End Class
