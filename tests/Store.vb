Imports System.IO
Imports System.Web
Imports System.Web.UI

''' <summary>
''' What the tests need of the store: the gateway stand-ins' address, a configured processor and a
''' filled-in terminal.
''' </summary>
Public Module Store
    Public ReadOnly Gateways As String = If(Environment.GetEnvironmentVariable("GATEWAYS_URL"), "http://127.0.0.1:8091")

    ''' <summary>Configures the processor with a settings store that holds these settings.</summary>
    Public Function Configured(Of T As {TorriTraPlugin, New})(ByVal ParamArray settings() As String) As T
        Dim settingsStore As New ConfigurationProvider
        Dim processor As New T
        For i As Integer = 0 To settings.Length - 1 Step 2
            settingsStore.SaveSetting(processor.ComponentID, settings(i), settings(i + 1))
        Next
        processor.Configure(Nothing, settingsStore)
        Return processor
    End Function

    ''' <summary>A payment of 25.50 on a valid card that expires at the end of 2030.</summary>
    Public Function Terminal(Optional ByVal cardNumber As String = "4111111111111111") As CreditCardTerminal
        Return New CreditCardTerminal With {.CreditCardNumber = cardNumber, .CreditCardHolderName = "Ada Lovelace", _
            .CreditCardExpirationMonth = 12, .CreditCardExpirationYear = 2030, .CreditCardVerificationCode = "123", .Amount = 25.5D, _
            .OrderNumber = "1001", .FirstName = "Ada", .LastName = "Lovelace", .AddressLine1 = "1 Main St", .City = "Springfield", _
            .Region = "IL", .PostalCode = "62701", .Country = "US", .PhoneNumber = "555-0100", .EmailAddress = "ada@example.com", _
            .ShipCity = "Springfield", .ShipRegion = "IL", .ShipPostalCode = "62701", .ShipCountry = "US"}
    End Function

    ''' <summary>
    ''' The current request that a plug-in running inside the store sees. Once a request is
    ''' current, Mono reads the network settings from a web configuration that a test host lacks,
    ''' so they are read before.
    ''' </summary>
    Public Sub InsideARequest()
        Net.WebRequest.Create(Gateways)
        Net.ServicePointManager.FindServicePoint(New Uri(Gateways))
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://127.0.0.1/checkout", ""), New HttpResponse(New StringWriter))
    End Sub

    Public Function Rendered(ByVal editor As ITorriTraPluginEditor) As String
        Dim html As New StringWriter
        CType(editor, Control).RenderControl(New HtmlTextWriter(html))
        Return html.ToString
    End Function
End Module
