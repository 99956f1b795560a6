Imports TorriTra.CC.WorldPay

''' <summary>
''' LocalProcessor inside a request, against the WorldPay stand-in at the Live URL setting.
''' </summary>
Public Class WorldPayProcessorTests
    ''' <summary>
    ''' Every call builds a fresh LocalProcessor with the same credentials and USD. When liveURL is
    ''' Nothing, If() falls back to Gateways &amp; "/wcc/authorise", so only CountrySent redirects
    ''' the processor.
    ''' </summary>
    Private Shared Function Processor(Optional ByVal mode As String = "0", Optional ByVal liveURL As String = Nothing) As LocalProcessor
        InsideARequest()
        Return Configured(Of LocalProcessor)("UserID", "211616", "Password", "wp-password", "Mode", mode, _
            "LiveURL", If(liveURL, Gateways & "/wcc/authorise"), "CurrencyCode", "USD")
    End Function

    ''' <summary>
    ''' Charges with this billing country at a listener on a free port that approves it, and
    ''' returns the country field that the listener was sent.
    ''' </summary>
    Private Shared Function CountrySent(ByVal country As String) As String
        ' Binding to port 0 lets the OS choose an unused port. The listener is stopped right away
        ' so that HttpListener can register the same port as its prefix.
        Dim freePort As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        freePort.Start()
        ' HttpListener prefixes must end in "/", hence the trailing slash.
        Dim url As String = "http://127.0.0.1:" & CType(freePort.LocalEndpoint, Net.IPEndPoint).Port & "/"
        freePort.Stop()
        Using listener As New Net.HttpListener
            listener.Prefixes.Add(url)
            listener.Start()
            ' Charge blocks the calling thread until it gets a reply, so this task serves exactly
            ' one request in the background. It returns the "country" field parsed from the
            ' form-encoded body.
            Dim sent As Task(Of String) = Task.Run(Function()
                Dim context As Net.HttpListenerContext = listener.GetContext()
                Dim form As String = New IO.StreamReader(context.Request.InputStream).ReadToEnd()
                ' The comma-separated reply starting with "A" is one that Charge accepts as
                ' approved, which the Assert.True below relies on.
                Dim reply() As Byte = Text.Encoding.ASCII.GetBytes("A,00000001,cardbe.msg.authorised")
                context.Response.OutputStream.Write(reply, 0, reply.Length)
                context.Response.Close()
                Return Web.HttpUtility.ParseQueryString(form)("country")
            End Function)
            Dim payment As CreditCardTerminal = Terminal()
            payment.Country = country
            Assert.True(Processor("0", url).Charge(payment), payment.ResponseMessage)
            ' Result waits for the listener task to finish, and the listener is disposed only
            ' after that.
            Return sent.Result
        End Using
    End Function

    <Fact>
    Public Sub CountryIsSentAsItsTwoLetterCode()
        ' Each input shows the normalising: "USA" becomes "US", " gbr " is trimmed and matched
        ' case-insensitively to "GB", and a full name such as "United Kingdom" also maps to "GB".
        Assert.Equal("US", CountrySent("US"))
        Assert.Equal("US", CountrySent("USA"))
        Assert.Equal("GB", CountrySent(" gbr "))
        Assert.Equal("GB", CountrySent("United Kingdom"))
    End Sub

    <Fact>
    Public Sub AuthorizeInTestMode()
        Dim payment As CreditCardTerminal = Terminal()
        Assert.True(Processor("0").Authorize(payment), payment.ResponseMessage)
        Assert.Equal("A", payment.ResponseCode)
        Assert.Equal("This transaction has been authorised. ", payment.ResponseMessage)
        ' An approval must carry a transaction ID, because the capture and refund tests feed it
        ' back as OriginalTransactionID.
        Assert.NotEqual("", payment.ResponseTransactionID)
    End Sub

    <Fact>
    Public Sub ChargeInLiveMode()
        Dim payment As CreditCardTerminal = Terminal()
        Assert.True(Processor("1").Charge(payment), payment.ResponseMessage)
        Assert.Equal("Thank you. Your payment was successful. ", payment.ResponseMessage)
    End Sub

    <Fact>
    Public Sub PostAuthorizeCapturesAnEarlierAuthorization()
        Dim payment As CreditCardTerminal = Terminal()
        Assert.True(Processor().Authorize(payment), payment.ResponseMessage)
        Dim capture As CreditCardTerminal = Terminal()
        ' A new processor has no memory of the authorization, so the capture finds it only through
        ' OriginalTransactionID. The next assertion expects the capture to report that same ID.
        capture.OriginalTransactionID = payment.ResponseTransactionID
        Assert.True(Processor().PostAuthorize(capture), capture.ResponseMessage)
        Assert.Equal(payment.ResponseTransactionID, capture.ResponseTransactionID)
    End Sub

    <Fact>
    Public Sub RefundPartOfAnEarlierCharge()
        Dim payment As CreditCardTerminal = Terminal()
        Assert.True(Processor().Charge(payment), payment.ResponseMessage)
        Dim refund As CreditCardTerminal = Terminal()
        refund.OriginalTransactionID = payment.ResponseTransactionID
        ' The refund names the earlier charge and sets its own amount of 10 rather than reusing
        ' the payment object.
        refund.Amount = 10D
        Assert.True(Processor().Refund(refund), refund.ResponseMessage)
    End Sub

    <Fact>
    Public Sub VoidChargeIsNotAValidTransactionMethod()
        Dim payment As CreditCardTerminal = Terminal()
        ' The ID is set, yet VoidCharge still fails, with a message saying the method is not
        ' valid.
        payment.OriginalTransactionID = "00000001"
        Assert.False(Processor().VoidCharge(payment))
        Assert.Equal("ERROR: Not a valid Transaction Method", payment.ResponseMessage)
    End Sub

    <Fact>
    Public Sub MissingRequiredFieldIsNamed()
        Dim payment As CreditCardTerminal = Terminal()
        ' Blanking the holder name makes Charge fail, and the message must name the NameOnCard
        ' field.
        payment.CreditCardHolderName = ""
        Assert.False(Processor().Charge(payment))
        Assert.Contains("CreditCard.NameOnCard", payment.ResponseMessage)
    End Sub

    <Fact>
    Public Sub DeclinedCard()
        Dim payment As CreditCardTerminal = Terminal("4111111111111112")
        Assert.False(Processor().Charge(payment))
        ' A decline shows up as False plus response code "N".
        Assert.Equal("N", payment.ResponseCode)
        Assert.StartsWith("Sorry, the card number you entered is not valid.", payment.ResponseMessage)
    End Sub
End Class
