Imports TorriTra.CC.ConcordEFSNet

''' <summary>
''' The PmtProcess calls that ConcordEFSNetProcessor does not make, against the EFSnet2 stand-in.
''' </summary>
Public Class PmtProcessTests
    ''' <summary>A gateway client for the stand-in's store, with a reference of its own.</summary>
    Private Shared Function Gateway(Optional ByVal amount As String = "12.34") As PmtProcess
        ' Each call gets a new ReferenceNumber, 32 hex digits from a Guid, so queries by reference
        ' match only the transactions of this test. Amounts and expiry are strings, and expiry is
        ' 12 and 30.
        Return New PmtProcess With {.StoreID = "efs-store", .StoreKey = "efs-key", .ApplicationID = "tests", _
            .TestURL = Gateways & "/EFSnet2.asmx", .ReferenceNumber = Guid.NewGuid.ToString("N"), .TransactionAmount = amount, _
            .AccountNumber = "4111111111111111", .ExpirationMonth = "12", .ExpirationYear = "30"}
    End Function

    ''' <summary>
    ''' The right store key gives ResponseCode "0". A wrong key gives "2" with ResultCode
    ''' InvalidStore on the same object.
    ''' </summary>
    <Fact>
    Public Sub SystemCheckChecksTheStoresCredentials()
        Dim pmt As PmtProcess = Gateway()
        pmt.SystemCheck()
        Assert.Equal("0", pmt.ResponseCode)
        pmt.StoreKey = "wrong-key"
        pmt.SystemCheck()
        Assert.Equal("2", pmt.ResponseCode)
        Assert.Equal("InvalidStore", pmt.ResultCode)
    End Sub

    ''' <summary>
    ''' A voice authorization without AuthorizationNumber is refused with NoAuthorization. Once a
    ''' number is set it is approved, and a credit on the same object follows.
    ''' </summary>
    <Fact>
    Public Sub VoiceAuthorizeAndCredit()
        Dim pmt As PmtProcess = Gateway()
        pmt.CreditCardVoiceAuthorize()
        Assert.Equal("NoAuthorization", pmt.ResultCode)
        pmt.AuthorizationNumber = "778899"
        pmt.CreditCardVoiceAuthorize()
        Assert.Equal("0", pmt.ResponseCode)
        pmt.CreditCardCredit()
        Assert.Equal("CreditCardCredit approved", pmt.ResultMessage)
    End Sub

    ''' <summary>
    ''' "6" followed by the clock ticks gives a gift card number that differs from run to run.
    ''' Trace: activate 50.00, charge 20.00 leaves 30.00, refund 5.00 of that charge leaves 35.00,
    ''' credit 5.00 leaves 40.00, a charge of 40.01 exceeds the balance and leaves it at 40.00, and
    ''' after deactivation the inquiry reports CardNotActive.
    ''' </summary>
    <Fact>
    Public Sub GiftCardLifecycleKeepsTheBalance()
        Dim pmt As PmtProcess = Gateway("50.00")
        pmt.AccountNumber = "6" & DateTime.Now.Ticks
        pmt.GiftCardActivate()
        Assert.Equal("50.00", pmt.BalanceAmount)
        pmt.TransactionAmount = "20.00"
        pmt.GiftCardCharge()
        Assert.Equal("30.00", pmt.BalanceAmount)
        pmt.OriginalTransactionID = pmt.TransactionID
        pmt.TransactionAmount = "5.00"
        pmt.GiftCardRefund()
        Assert.Equal("35.00", pmt.BalanceAmount)
        pmt.GiftCardCredit()
        Assert.Equal("40.00", pmt.BalanceAmount)
        pmt.TransactionAmount = "40.01"
        pmt.GiftCardCharge()
        Assert.Equal("InsufficientBalance", pmt.ResultCode)
        pmt.GiftCardBalanceInquiry()
        Assert.Equal("40.00", pmt.BalanceAmount)
        pmt.GiftCardDeactivate()
        Assert.Equal("0", pmt.ResponseCode)
        pmt.GiftCardBalanceInquiry()
        Assert.Equal("CardNotActive", pmt.ResultCode)
    End Sub

    ''' <summary>
    ''' Two charges of 12.34 share one reference. The query object carries only the credentials, the
    ''' TestURL and that reference, so it expects two rows: the first starts with the first charge's
    ''' ID, and the totals read 2 × 12.34 = 24.68. QueryDataSize is expected to be the data's length
    ''' as a string. Setting an unknown TransactionID then narrows the match to none.
    ''' </summary>
    <Fact>
    Public Sub QueriesListAndTotalTheMatchingTransactions()
        Dim pmt As PmtProcess = Gateway()
        pmt.CreditCardCharge()
        Dim charged As String = pmt.TransactionID
        pmt.CreditCardCharge()
        Dim query As New PmtProcess With {.StoreID = pmt.StoreID, .StoreKey = pmt.StoreKey, .TestURL = pmt.TestURL, _
            .ReferenceNumber = pmt.ReferenceNumber}
        query.QueryTransactions()
        Assert.Equal("2", query.ItemCount)
        Assert.StartsWith(charged & ",CreditCardCharge,Approved,12.34," & pmt.ReferenceNumber, query.QueryData)
        Assert.Equal(CStr(query.QueryData.Length), query.QueryDataSize)
        query.QueryTransactionTotals()
        Assert.Equal("CreditCardCharge,2,24.68", query.QueryData)
        query.TransactionID = "no-such-transaction"
        query.QueryTransactions()
        Assert.Equal("0", query.ItemCount)
    End Sub

    ''' <summary>
    ''' Without PINData the debit charge is refused with NoPIN. With PINData and a cash-back amount
    ''' it is approved, and ApprovalNumber must equal AuthorizationNumber.
    ''' </summary>
    <Fact>
    Public Sub DebitChargeAndCreditNeedThePIN()
        Dim pmt As PmtProcess = Gateway()
        pmt.DebitCardCharge()
        Assert.Equal("NoPIN", pmt.ResultCode)
        pmt.PINData = "8F3A22C1"
        pmt.CashBackAmount = "20.00"
        pmt.DebitCardCharge()
        Assert.Equal("0", pmt.ResponseCode)
        Assert.Equal(pmt.ApprovalNumber, pmt.AuthorizationNumber)
        pmt.DebitCardCredit()
        Assert.Equal("DebitCardCredit approved", pmt.ResultMessage)
    End Sub

    ''' <summary>
    ''' 011000015 meets the ABA routing checksum: with weights 3, 7, 1 repeated over its digits, the
    ''' sum is 7+1+7+5 = 20, a multiple of 10. Changing the last digit to 6 gives 21, which fails.
    ''' </summary>
    <Fact>
    Public Sub CheckNeedsAValidRoutingNumber()
        Dim pmt As PmtProcess = Gateway()
        pmt.AccountNumber = "000123456789"
        pmt.CheckNumber = "1042"
        pmt.RoutingNumber = "011000016"
        pmt.STARChek()
        Assert.Equal("InvalidRouting", pmt.ResultCode)
        pmt.RoutingNumber = "011000015"
        pmt.STARChek()
        Assert.Equal("0", pmt.ResponseCode)
    End Sub

    ''' <summary>
    ''' A charge can be voided only once; the second void gets WrongState. After a time-out
    ''' reversal, settling the reversed authorization must also give WrongState.
    ''' </summary>
    <Fact>
    Public Sub VoidOnceAndReverseATimedOutCall()
        Dim pmt As PmtProcess = Gateway()
        pmt.CreditCardCharge()
        pmt.VoidTransaction()
        Assert.Equal("0", pmt.ResponseCode)
        pmt.VoidTransaction()
        Assert.Equal("WrongState", pmt.ResultCode)

        ' A new reference keeps the authorization apart from the voided charge made earlier in
        ' this test.
        pmt.ReferenceNumber = Guid.NewGuid.ToString("N")
        pmt.CreditCardAuthorize()
        pmt.TimeOutReversal()
        Assert.Equal("0", pmt.ResponseCode)
        pmt.OriginalTransactionID = pmt.TransactionID
        pmt.CreditCardSettle()
        Assert.Equal("WrongState", pmt.ResultCode)
    End Sub
End Class
