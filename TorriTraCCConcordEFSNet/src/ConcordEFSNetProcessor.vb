Imports System.Web
Imports TorriTra.BVC.Interfaces
Imports TorriTra.Utilities

''' <summary>
''' Card processor that maps the store's terminal fields onto a PmtProcess request and reports
''' the result back on the same terminal.
''' </summary>
Public Class ConcordEFSNetProcessor
    Inherits TorriTraPlugin
    Implements ICreditCardProcessor

    Public Sub New()
        _Author = "BV Software"
        _ComponentID = "92593D68-8B2D-43fb-9F4F-60AD937CA89D"
        _DisplayName = "Concord EFS Net Processor"
        _Editor = New CCProcessorEditor
        ' The editor shares the component ID, so the settings it saves are the ones read back
        ' in ConcordEFSNet.
        _Editor.ComponentID = _ComponentID
    End Sub

    Public Overrides Function Configure(ByRef owner As Object, ByVal context As IConfigurationProvider) As Boolean
        MyBase.Configure(owner, context)
        If (_Editor IsNot Nothing) Then
            Return _Editor.Configure(context) = True
        Else
            Return False
        End If
    End Function

    Public Function Authorize(ByVal terminal As ICreditCardTerminal) As Boolean Implements ICreditCardProcessor.Authorize
        Return ConcordEFSNet("A", terminal)
    End Function

    Public Function Charge(ByVal terminal As ICreditCardTerminal) As Boolean Implements ICreditCardProcessor.Charge
        Return ConcordEFSNet("S", terminal)
    End Function

    Public Function PostAuthorize(ByVal terminal As ICreditCardTerminal) As Boolean Implements ICreditCardProcessor.PostAuthorize
        Return ConcordEFSNet("P", terminal)
    End Function

    Public Function Refund(ByVal terminal As ICreditCardTerminal) As Boolean Implements ICreditCardProcessor.Refund
        Return ConcordEFSNet("C", terminal)
    End Function

    ''' <summary>
    ''' Routed to "V", which sends nothing to the processor and ends as a failure.
    ''' </summary>
    Public Function VoidCharge(ByVal terminal As ICreditCardTerminal) As Boolean Implements TorriTra.BVC.Interfaces.ICreditCardProcessor.VoidCharge
        Return ConcordEFSNet("V", terminal)
    End Function

    ''' <summary>
    ''' sChargeType selects the operation: "A" authorize, "S" charge, "P" settle, "C" refund,
    ''' "V" void. Returns True only when the processor's response code is 0. Any exception is
    ''' caught and reported as a failure.
    ''' </summary>
    Private Overloads Function ConcordEFSNet(ByVal sChargeType As String, ByVal terminal As ICreditCardTerminal) As Boolean

        Dim success As Boolean = False

        Try
            Dim strStoreID As String = ""
            Dim strStoreKey As String = ""
            Dim strLiveURL As String = ""
            Dim strMode As String = ""
            Dim strTestURL As String = ""
            If (_ConfigurationProvider IsNot Nothing) Then
                ' Settings are read under this component's ID. Keys that are absent or null
                ' leave their value as an empty string.
                Dim certificationProperties As System.Collections.Hashtable = _ConfigurationProvider.GetAllSettings(ComponentID)
                If (certificationProperties IsNot Nothing) Then
                    If certificationProperties.Contains("Username") AndAlso (certificationProperties.Item("Username") IsNot Nothing) Then
                        strStoreID = certificationProperties.Item("Username")
                    End If
                    If certificationProperties.Contains("Password") AndAlso (certificationProperties.Item("Password") IsNot Nothing) Then
                        strStoreKey = certificationProperties.Item("Password")
                    End If
                    If certificationProperties.Contains("Mode") AndAlso (certificationProperties.Item("Mode") IsNot Nothing) Then
                        strMode = certificationProperties.Item("Mode")
                    End If
                    If certificationProperties.Contains("TestURL") AndAlso (certificationProperties.Item("TestURL") IsNot Nothing) Then
                        strTestURL = certificationProperties.Item("TestURL")
                    End If
                    If certificationProperties.Contains("LiveURL") AndAlso (certificationProperties.Item("LiveURL") IsNot Nothing) Then
                        strLiveURL = certificationProperties.Item("LiveURL")
                    End If
                End If
            End If
            ' Initialize the object
            Dim pmt As New PmtProcess
            pmt.LiveURL = strLiveURL
            pmt.TestURL = strTestURL

            ' Specify the mode of transaction that will occur.
            If CDbl(strMode) = 0 Then
                ' Mode "0" selects test mode and any other number selects live. A missing or
                ' non-numeric Mode makes CDbl throw, so the catch below returns False before
                ' anything is sent.
                pmt.Mode = ProcessingMode.TestMode
            Else
                pmt.Mode = ProcessingMode.LiveMode
            End If

            ' Specify the customer's billing information
            pmt.BillingAddress = terminal.AddressLine1 & " " & terminal.AddressLine2
            pmt.BillingCity = terminal.City
            pmt.BillingCountry = terminal.Country
            pmt.BillingEmail = terminal.EmailAddress
            pmt.BillingName = terminal.CreditCardHolderName
            pmt.BillingPhone = terminal.PhoneNumber
            pmt.BillingPostalCode = terminal.PostalCode
            pmt.BillingState = terminal.Region

            ' Specify the customer's shipping information
            pmt.ShippingAddress = terminal.AddressLine1 & " " & terminal.AddressLine2
            pmt.ShippingCity = terminal.ShipCity
            pmt.ShippingCountry = terminal.ShipCountry
            pmt.ShippingEmail = terminal.EmailAddress
            pmt.ShippingName = terminal.FirstName & " " & terminal.LastName
            pmt.ShippingPhone = terminal.PhoneNumber
            pmt.ShippingPostalCode = terminal.ShipPostalCode
            pmt.ShippingState = terminal.ShipRegion

            ' Specify the name of your application using the component
            pmt.ApplicationID = "BVCommerce 3.0.0.0"

            ' Parse the expiration month and year into two-digit values
            Dim strMonth As String = ""
            Dim strYear As String = ""

            ' Pads a one-digit month, e.g. 3 becomes "03".
            If terminal.CreditCardExpirationMonth.ToString.Length < 2 Then
                strMonth = "0" & CStr(terminal.CreditCardExpirationMonth)
            Else
                strMonth = CStr(terminal.CreditCardExpirationMonth)
            End If

            ' A year longer than two characters keeps characters 2-3, e.g. 2027 gives "27". A
            ' shorter year passes through as it is.
            If terminal.CreditCardExpirationYear.ToString.Length > 2 Then
                strYear = terminal.CreditCardExpirationYear.ToString.Substring(2, 2)
            Else
                strYear = CStr(terminal.CreditCardExpirationYear)
            End If

            ' Specify the expiration date of the card
            pmt.ExpirationMonth = strMonth
            pmt.ExpirationYear = strYear
            Dim myOrderNbr As String = terminal.OrderNumber
            Dim randomValue As Integer = RandomNumbers.RandomInteger(9999, 1)
            ' A four-digit suffix is added to the order number to form the reference, e.g.
            ' order "1001" with random 37 gives "10010037", so repeated attempts on one order
            ' carry different references.
            myOrderNbr = myOrderNbr & String.Format("{0:0000}", randomValue)
            pmt.ReferenceNumber = myOrderNbr

            ' Specify your StoreID
            pmt.StoreID = strStoreID

            ' Specify your StoreKey
            pmt.StoreKey = strStoreKey

            ' The processor's response code. The transaction number returned to the store is
            ' read from pmt.TransactionID.
            Dim responseCode As String = ""

            ' Specify the transaction amount
            Dim strTransAmount As String = Format(terminal.Amount, "########0.00")

            ' strTransAmount has two decimals and no digit grouping, e.g. 1234.5 becomes
            ' "1234.50".
            Select Case sChargeType
                Case "S"

                    ' Specify the credit card number
                    pmt.AccountNumber = terminal.CreditCardNumber

                    ' Specify the credit card verification number
                    pmt.CardVerificationValue = terminal.CreditCardVerificationCode

                    ' Specify the purchase amount
                    pmt.TransactionAmount = strTransAmount

                    pmt.CreditCardCharge()

                    responseCode = pmt.ResponseCode

                Case "A"

                    ' Specify the credit card number
                    pmt.AccountNumber = terminal.CreditCardNumber

                    ' Specify the credit card verification number
                    pmt.CardVerificationValue = terminal.CreditCardVerificationCode

                    ' Specify the purchase amount
                    pmt.TransactionAmount = strTransAmount

                    pmt.CreditCardAuthorize()
                    responseCode = pmt.ResponseCode


                Case "P"

                    ' Settlement sends the same amount as both the current and the original
                    ' amount, so only the full authorized amount is settled.
                    pmt.TransactionAmount = strTransAmount
                    pmt.OriginalTransactionAmount = strTransAmount

                    ' Specify the original transaction ID number from processing
                    ' the credit card authorization
                    pmt.OriginalTransactionID = terminal.OriginalTransactionID

                    ' Process the live charge
                    pmt.CreditCardSettle()
                    responseCode = pmt.ResponseCode


                ' No processor call is made here, so responseCode stays empty.
                Case "V"

                    ' Specify the original transaction ID number from processing
                    ' the credit card authorization
                    pmt.OriginalTransactionID = terminal.OriginalTransactionID

                    ' Not available in the Concord EFSNet Component

                Case "C"

                    ' Specify the credit card number
                    pmt.AccountNumber = terminal.CreditCardNumber


                    ' Specify the credit card verification number
                    pmt.CardVerificationValue = terminal.CreditCardVerificationCode


                    ' Specify the purchase amount
                    pmt.OriginalTransactionAmount = strTransAmount

                    ' Specify the original transaction ID number from processing
                    ' the initial credit card charge
                    pmt.OriginalTransactionID = terminal.OriginalTransactionID

                    ' Process the live charge
                    pmt.CreditCardRefund()
                    responseCode = pmt.ResponseCode


            End Select

            ' Evaluate the result code to determine whether the transaction
            ' was successful
            Select Case responseCode

                ' ResponseCode "0" means approved. The code is compared as a string with "0", so
                ' any other code, and the empty string left by the "V" branch, ends in Case Else.
                Case 0
                    success = True
                    ' Approved and declined results both copy the processor's transaction
                    ' number, approval number and message to the terminal.
                    terminal.ResponseTransactionID = pmt.TransactionID
                    terminal.ResponseCode = pmt.ApprovalNumber
                    terminal.ResponseMessage = pmt.ResultMessage

                Case Else
                    success = False
                    terminal.ResponseTransactionID = pmt.TransactionID
                    terminal.ResponseCode = pmt.ApprovalNumber
                    terminal.ResponseMessage = pmt.ResultMessage

            End Select

            ' Dispose of the Concord EFSNet component
            pmt = Nothing

        Catch ex As Exception

            ' There was an error processing the payment
            success = False
            ' Only the message is set here; ResponseTransactionID and ResponseCode keep
            ' whatever values they had before the call.
            terminal.ResponseMessage = "An Unknown Payment Error Occred: " & ex.Message & " " & ex.StackTrace
        End Try

        Return success
    End Function

End Class 'ConcordEFSNetProcessor
