Imports TorriTra.CC.ConcordEFSNet

''' <summary>
''' ConcordEFSNetProcessor in test mode, against the EFSnet2 stand-in at the Test URL setting.
''' </summary>
Public Class ConcordProcessorTests
    Private Shared Function Processor(Optional ByVal mode As String = "0") As ConcordEFSNetProcessor
        Return Configured(Of ConcordEFSNetProcessor)("Username", "efs-store", "Password", "efs-key", "Mode", mode, _
            "TestURL", Gateways & "/EFSnet2.asmx", "LiveURL", "http://127.0.0.1:9/not-used-in-test-mode")
    End Function

    ''' <summary>
    ''' The approval expects the message as written, a six-digit response code and a transaction ID.
    ''' The response message is also the failure text of Assert.True, so a decline shows the
    ''' gateway's reason.
    ''' </summary>
    <Fact>
    Public Sub Authorize()
        Dim payment As CreditCardTerminal = Terminal()
        Assert.True(Processor().Authorize(payment), payment.ResponseMessage)
        Assert.Equal("CreditCardAuthorize approved", payment.ResponseMessage)
        Assert.Matches("^\d{6}$", payment.ResponseCode)
        Assert.NotEqual("", payment.ResponseTransactionID)
    End Sub

    <Fact>
    Public Sub Charge()
        Dim payment As CreditCardTerminal = Terminal()
        Assert.True(Processor().Charge(payment), payment.ResponseMessage)
        Assert.Equal("CreditCardCharge approved", payment.ResponseMessage)
    End Sub

    ''' <summary>
    ''' The settle uses a second terminal that carries only the earlier transaction ID. It expects
    ''' an ID of its own, different from the authorization's.
    ''' </summary>
    <Fact>
    Public Sub PostAuthorizeSettlesAnEarlierAuthorization()
        Dim payment As CreditCardTerminal = Terminal()
        Assert.True(Processor().Authorize(payment), payment.ResponseMessage)
        Dim settle As CreditCardTerminal = Terminal()
        settle.OriginalTransactionID = payment.ResponseTransactionID
        Assert.True(Processor().PostAuthorize(settle), settle.ResponseMessage)
        Assert.Equal("CreditCardSettle approved", settle.ResponseMessage)
        Assert.NotEqual(payment.ResponseTransactionID, settle.ResponseTransactionID)
    End Sub

    <Fact>
    Public Sub RefundAnEarlierCharge()
        Dim payment As CreditCardTerminal = Terminal()
        Assert.True(Processor().Charge(payment), payment.ResponseMessage)
        Dim refund As CreditCardTerminal = Terminal()
        refund.OriginalTransactionID = payment.ResponseTransactionID
        Assert.True(Processor().Refund(refund), refund.ResponseMessage)
        Assert.Equal("CreditCardRefund approved", refund.ResponseMessage)
    End Sub

    ''' <summary>
    ''' VoidCharge is expected to fail and leave ResponseTransactionID empty, even with an original
    ''' transaction ID set, so no transaction comes back for it.
    ''' </summary>
    <Fact>
    Public Sub VoidChargeSendsNothingAndFails()
        Dim payment As CreditCardTerminal = Terminal()
        payment.OriginalTransactionID = "00000001"
        Assert.False(Processor().VoidCharge(payment))
        Assert.Equal("", payment.ResponseTransactionID)
    End Sub

    <Fact>
    Public Sub DeclinedCardReportsTheGatewaysReason()
        Dim payment As CreditCardTerminal = Terminal("4111111111111112")
        Assert.False(Processor().Charge(payment))
        Assert.Equal("The card number is not valid", payment.ResponseMessage)
    End Sub

    ''' <summary>
    ''' With no Mode setting at all, the charge is expected to fail with the generic error prefix
    ''' and no transaction ID.
    ''' </summary>
    <Fact>
    Public Sub MissingModeSendsNothing()
        Dim payment As CreditCardTerminal = Terminal()
        Assert.False(Configured(Of ConcordEFSNetProcessor)("Username", "efs-store", "Password", "efs-key", _
            "TestURL", Gateways & "/EFSnet2.asmx").Charge(payment))
        Assert.StartsWith("An Unknown Payment Error Occred: ", payment.ResponseMessage)
        Assert.Equal("", payment.ResponseTransactionID)
    End Sub
End Class
