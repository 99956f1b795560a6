Imports System.Web.UI.HtmlControls
Imports TorriTra.BVC
Imports TorriTra.BVC.Interfaces
Imports TorriTra.CC.ConcordEFSNet
Imports TorriTra.CC.WorldPay

''' <summary>
''' The store's part, and no more: creates the processor that ?processor= names, configures it
''' with the store's settings store, shows its editor and a payment form whose buttons call the
''' processor with a terminal built from the form.
''' </summary>
Public Class StorePage
    Inherits Page

    ''' <summary>The store's settings, kept for the life of the app.</summary>
    Private Shared ReadOnly Settings As New ConfigurationProvider

    ''' <summary>Terminal property, label and starting value of each payment form field.</summary>
    Private Shared ReadOnly PaymentFields(,) As String = {
        {"CreditCardNumber", "Card number", "4111111111111111"}, {"CreditCardHolderName", "Name on card", "Ada Lovelace"},
        {"CreditCardExpirationMonth", "Expiry month", "12"}, {"CreditCardExpirationYear", "Expiry year", "2030"},
        {"CreditCardVerificationCode", "CVV", "123"}, {"Amount", "Amount", "25.50"}, {"OrderNumber", "Order number", "1001"},
        {"FirstName", "First name", "Ada"}, {"LastName", "Last name", "Lovelace"}, {"CompanyName", "Company", ""},
        {"AddressLine1", "Billing address", "1 Main St"}, {"AddressLine2", "Billing address 2", ""},
        {"City", "Billing city", "Springfield"}, {"Region", "Billing region", "IL"}, {"PostalCode", "Billing postal code", "62701"},
        {"Country", "Billing country", "US"}, {"PhoneNumber", "Phone", "555-0100"}, {"EmailAddress", "Email", "ada@example.com"},
        {"ShipCity", "Shipping city", "Springfield"}, {"ShipRegion", "Shipping region", "IL"},
        {"ShipPostalCode", "Shipping postal code", "62701"}, {"ShipCountry", "Shipping country", "US"},
        {"OriginalTransactionID", "Original transaction ID", ""}}

    Private _Processor As TorriTraPlugin
    Private ReadOnly _Status As New Literal
    Private ReadOnly _Result As New Literal
    Private ReadOnly _Fields As New Dictionary(Of String, TextBox)

    ''' <summary>
    ''' The controls are built here on every request, not only the first, so that on a postback they
    ''' exist before ASP.NET applies the posted values and raises the button Click events.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
        ' Any other value of processor, or none at all, gives a ConcordEFSNetProcessor.
        If Request.QueryString("processor") = "LocalProcessor" Then _Processor = New LocalProcessor Else _Processor = New ConcordEFSNetProcessor
        _Processor.Configure(Me, Settings)
        ' These handlers only set _Status, so the message shows only after the editor has raised
        ' one of its two events.
        AddHandler _Processor.Editor.SettingsSaved, Sub(sender, args) _Status.Text = "<p><b>Settings saved.</b></p>"
        AddHandler _Processor.Editor.SettingsCanceled, Sub(sender, args) _Status.Text = "<p><b>Editing canceled: nothing was saved.</b></p>"

        ' The page has no markup of its own, so it writes the html and body tags as literals and
        ' places the form between them, which keeps every server control inside the body.
        Dim form As New HtmlForm With {.ID = "store"}
        Controls.Add(New LiteralControl("<html><head><title>Example store</title></head><body>" &
            "<p>Processor: <a href=""store?processor=ConcordEFSNetProcessor"">ConcordEFSNetProcessor</a> | " &
            "<a href=""store?processor=LocalProcessor"">LocalProcessor</a></p><h1>" & HttpUtility.HtmlEncode(_Processor.DisplayName) & "</h1>"))
        Controls.Add(form)
        Controls.Add(New LiteralControl("</body></html>"))

        form.Controls.Add(New LiteralControl("<h2>Settings</h2>"))
        ' The processor's settings editor is cast to Control so that it can sit in the form beside
        ' the payment fields.
        form.Controls.Add(CType(_Processor.Editor, Control))
        form.Controls.Add(_Status)
        form.Controls.Add(New LiteralControl("<h2>Payment</h2><table>"))
        ' Each row of PaymentFields gives a text box its ID from column 0, its label from column 1
        ' and its starting text from column 2.
        For row As Integer = 0 To PaymentFields.GetUpperBound(0)
            Dim field As New TextBox With {.ID = PaymentFields(row, 0), .Text = PaymentFields(row, 2)}
            ' Keyed by the same ID that Pay uses as the terminal property name, so a new row in
            ' PaymentFields needs a CreditCardTerminal property of exactly that name.
            _Fields(field.ID) = field
            form.Controls.Add(New LiteralControl("<tr><td>" & PaymentFields(row, 1) & "</td><td>"))
            form.Controls.Add(field)
            form.Controls.Add(New LiteralControl("</td></tr>"))
        Next
        form.Controls.Add(New LiteralControl("</table>"))
        ' Each button's ID is its operation name, and Pay selects the call by that ID, so a name
        ' changed here must also be changed in Pay's Select Case.
        For Each operation As String In {"Authorize", "Charge", "PostAuthorize", "Refund", "VoidCharge"}
            Dim button As New Button With {.ID = operation, .Text = operation}
            AddHandler button.Click, AddressOf Pay
            form.Controls.Add(button)
        Next
        form.Controls.Add(_Result)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' The editor is filled only on the first request and not on postbacks, so a postback keeps
        ' what was posted into it.
        If Not IsPostBack Then _Processor.Editor.Populate()
    End Sub

    ''' <summary>Calls the operation of the clicked button and shows what the processor reported.</summary>
    Private Sub Pay(ByVal sender As Object, ByVal e As EventArgs)
        ' One terminal is built for each click and is filled only from the current form.
        Dim terminal As New CreditCardTerminal
        Dim processor As ICreditCardProcessor = CType(_Processor, ICreditCardProcessor)
        Dim result As Boolean
        Try
            For Each field As TextBox In _Fields.Values
                ' CallByName with CallType.Let sets the property named by the text box ID and
                ' converts the text to the property's type, so "25.50" becomes the Amount. Text
                ' that cannot be converted, or an ID with no matching property, throws.
                CallByName(terminal, field.ID, CallType.Let, field.Text)
            Next
        Catch ex As Exception
            _Result.Text = "<h2>Result</h2><p>The payment form holds a value that is not valid: " & HttpUtility.HtmlEncode(ex.Message) & "</p>"
            Return
        End Try
        Select Case CType(sender, Button).ID
            Case "Authorize" : result = processor.Authorize(terminal)
            Case "Charge" : result = processor.Charge(terminal)
            Case "PostAuthorize" : result = processor.PostAuthorize(terminal)
            Case "Refund" : result = processor.Refund(terminal)
            Case "VoidCharge" : result = processor.VoidCharge(terminal)
        End Select
        ' The response values are read back from the same terminal after the call, because the
        ' processor writes its reply into it; result is True or False.
        _Result.Text = "<h2>Result of " & CType(sender, Button).ID & "</h2><p>Result: " & result &
            "<br>ResponseCode: " & HttpUtility.HtmlEncode(terminal.ResponseCode) &
            "<br>ResponseMessage: " & HttpUtility.HtmlEncode(terminal.ResponseMessage) &
            "<br>ResponseTransactionID: " & HttpUtility.HtmlEncode(terminal.ResponseTransactionID) & "</p>"
    End Sub
End Class
