' Stand-in for the Concord EFSnet2 SOAP gateway, served as EFSnet2.asmx on 127.0.0.1. Every
' answer is computed from the request: the store's credentials are checked against this app's
' Web.config, card numbers by Luhn, expiry against today, and transactions and gift card balances
' are kept in memory while the app runs. ResponseCode 0 approves, 1 declines the card or
' account, 2 refuses the request; ResultCode and ResultMessage say why.
Imports System.Configuration
Imports System.Web.Services

<WebService([Namespace]:="urn:EFSnet2")> _
Public Class EFSnet2
    Inherits WebService

    Private Class Kept
        Public ID, Type, ReferenceNumber, AccountNumber, ParentID, ApprovalNumber, TransactionDate, TransactionTime As String
        Public Status As String = "Approved"
        Public Amount As Decimal
        ''' <summary>What this transaction changed a gift card's balance by.</summary>
        Public GiftChange As Decimal
    End Class

    Private Class Refusal
        Inherits Exception
        Public ReadOnly Code As Integer
        Public ReadOnly ResultCode As String

        Public Sub New(ByVal code As Integer, ByVal resultCode As String, ByVal message As String)
            MyBase.New(message)
            Me.Code = code
            Me.ResultCode = resultCode
        End Sub
    End Class

    ''' <summary>Every kept transaction, oldest first. Each call locks it while it runs.</summary>
    Private Shared ReadOnly Transactions As New List(Of Kept)
    Private Shared ReadOnly GiftBalances As New Dictionary(Of String, Decimal)
    Private Shared ReadOnly Approvals As New Random
    Private Shared LastID As Integer = 0

    Private Shared Sub CheckStore(ByVal storeID As String, ByVal storeKey As String)
        If storeID <> ConfigurationManager.AppSettings("EFSnet.StoreID") OrElse storeKey <> ConfigurationManager.AppSettings("EFSnet.StoreKey") Then
            Throw New Refusal(2, "InvalidStore", "Unknown StoreID or wrong StoreKey")
        End If
    End Sub

    Private Shared Function CheckAmount(ByVal text As String) As Decimal
        Dim amount As Decimal = ParseAmount(text)
        If amount < 0 Then Throw New Refusal(2, "InvalidAmount", "'" & text & "' is not a valid amount")
        Return amount
    End Function

    ''' <summary>
    ''' Returns the card number when it passes Luhn and, where a month is given, the expiry.
    ''' </summary>
    Private Shared Function CheckCard(ByVal number As String, ByVal month As String, ByVal year As String) As String
        If Not LuhnValid(number) Then Throw New Refusal(1, "InvalidCard", "The card number is not valid")
        If month IsNot Nothing AndAlso Not ExpiryValid(month, year) Then Throw New Refusal(1, "CardExpired", "The card has expired or its expiry date is not valid")
        Return Trim(number)
    End Function

    ''' <summary>
    ''' Keeps an authorization or charge of a valid card, with the address and card code checks
    ''' it made: AVS Y street and postal code given, Z postal code only, N no postal code; CVV M a
    ''' 3 or 4 digit code, N another code, P none.
    ''' </summary>
    Private Shared Function CardSale(ByVal type As String, ByVal reference As String, ByVal amountText As String, ByVal number As String, _
            ByVal month As String, ByVal year As String, ByVal billingAddress As String, ByVal billingPostalCode As String, _
            ByVal cardCode As String, ByRef avsResponseCode As String, ByRef cvvResponseCode As String) As Kept
        Dim t As Kept = Keep(type, CheckAmount(amountText), reference, CheckCard(number, month, year))
        avsResponseCode = If(Trim(billingPostalCode) = "", "N", If(Trim(billingAddress) = "", "Z", "Y"))
        cvvResponseCode = If(Trim(cardCode) = "", "P", If(cardCode Like "###" Or cardCode Like "####", "M", "N"))
        Return t
    End Function

    Private Shared Function RoutingValid(ByVal routing As String) As Boolean
        routing = Trim(routing)
        If routing.Length <> 9 OrElse Not routing.All(AddressOf Char.IsDigit) Then Return False
        Dim sum As Integer = 0
        For i As Integer = 0 To 8
            sum += (AscW(routing(i)) - AscW("0"c)) * {3, 7, 1}(i Mod 3)
        Next
        Return sum Mod 10 = 0
    End Function

    Private Shared Function Keep(ByVal type As String, ByVal amount As Decimal, ByVal reference As String, ByVal account As String, Optional ByVal parentID As String = "") As Kept
        LastID += 1
        Dim t As New Kept With {.ID = LastID.ToString("D8"), .Type = type, .Amount = amount, .ReferenceNumber = Trim(reference), _
            .AccountNumber = Trim(account), .ParentID = parentID, .ApprovalNumber = Approvals.Next(0, 1000000).ToString("D6"), _
            .TransactionDate = Date.Now.ToString("yyyyMMdd"), .TransactionTime = Date.Now.ToString("HHmmss")}
        Transactions.Add(t)
        Return t
    End Function

    Private Shared Function Find(ByVal id As String) As Kept
        Dim t As Kept = Transactions.Find(Function(k) k.ID = Trim(id))
        If t Is Nothing Then Throw New Refusal(2, "UnknownTransaction", "No transaction '" & id & "'")
        Return t
    End Function

    ''' <summary>The total of the approved transactions of this type that refer to original.</summary>
    Private Shared Function Done(ByVal original As Kept, ByVal type As String) As Decimal
        Return Transactions.Where(Function(k) k.ParentID = original.ID AndAlso k.Type = type AndAlso k.Status = "Approved").Sum(Function(k) k.Amount)
    End Function

    ''' <summary>
    ''' Keeps a settle or refund of an approved transaction of one of the given types, for no
    ''' more than is left of it. A type that may be done once refuses a second.
    ''' </summary>
    Private Shared Function FollowUp(ByVal type As String, ByVal originalTypes() As String, ByVal once As Boolean, ByVal reference As String, _
            ByVal amountText As String, ByVal originalID As String, ByVal originalAmountText As String) As Kept
        Dim original As Kept = Find(originalID)
        If Not originalTypes.Contains(original.Type) OrElse original.Status <> "Approved" OrElse (once AndAlso Done(original, type) > 0) Then
            Throw New Refusal(2, "WrongState", "Transaction " & original.ID & " (" & original.Type & ", " & original.Status & ") cannot take a " & type)
        End If
        Dim amount As Decimal = CheckAmount(If(Trim(amountText) = "", originalAmountText, amountText))
        Dim left As Decimal = original.Amount - Done(original, type)
        If amount > left Then Throw New Refusal(2, "AmountTooLarge", Money(amount) & " is more than the " & Money(left) & " left on transaction " & original.ID)
        Return Keep(type, amount, reference, original.AccountNumber, original.ID)
    End Function

    Private Shared Function GiftBalance(ByVal account As String) As Decimal
        If Not GiftBalances.ContainsKey(Trim(account)) Then Throw New Refusal(1, "CardNotActive", "Gift card '" & account & "' is not active")
        Return GiftBalances(Trim(account))
    End Function

    Private Shared Sub ChangeBalance(ByVal t As Kept, ByVal change As Decimal)
        t.GiftChange += change
        GiftBalances(t.AccountNumber) += change
    End Sub

    ''' <summary>Marks a transaction voided or reversed and takes back its gift card change.</summary>
    Private Shared Sub Undo(ByVal t As Kept, ByVal status As String)
        t.Status = status
        If t.GiftChange <> 0 Then
            Dim balance As Decimal = 0
            GiftBalances.TryGetValue(t.AccountNumber, balance)
            GiftBalances(t.AccountNumber) = balance - t.GiftChange
        End If
    End Sub

    Private Shared Function Approve(ByVal t As Kept, ByRef resultCode As String, ByRef resultMessage As String, ByRef transactionID As String, _
            ByRef transactionDate As String, ByRef transactionTime As String) As Integer
        resultCode = "Approved"
        resultMessage = t.Type & " approved"
        transactionID = t.ID
        transactionDate = t.TransactionDate
        transactionTime = t.TransactionTime
        Return 0
    End Function

    ''' <summary>Approves a gift card call, with the card's balance after it.</summary>
    Private Shared Function Approve(ByVal t As Kept, ByRef resultCode As String, ByRef resultMessage As String, ByRef transactionID As String, _
            ByRef transactionDate As String, ByRef transactionTime As String, ByRef balanceAmount As String) As Integer
        Dim balance As Decimal = 0
        GiftBalances.TryGetValue(t.AccountNumber, balance)
        balanceAmount = Money(balance)
        Return Approve(t, resultCode, resultMessage, transactionID, transactionDate, transactionTime)
    End Function

    Private Shared Function Refuse(ByVal ex As Refusal, ByRef resultCode As String, ByRef resultMessage As String) As Integer
        resultCode = ex.ResultCode
        resultMessage = ex.Message
        Return ex.Code
    End Function

    Private Shared Function Match(ByVal filter As String, ByVal value As String) As Boolean
        Return Trim(filter) = "" OrElse Trim(filter) = value
    End Function

    ''' <summary>
    ''' The kept transactions that match every non-empty filter; dates (yyyyMMdd) and times
    ''' (HHmmss) match within their begin and end.
    ''' </summary>
    Private Shared Function Query(ByVal storeID As String, ByVal storeKey As String, ByVal transactionID As String, ByVal transactionType As String, _
            ByVal transactionStatus As String, ByVal dateBegin As String, ByVal dateEnd As String, ByVal timeBegin As String, ByVal timeEnd As String, _
            ByVal parentTransactionID As String, ByVal referenceNumber As String, ByVal transactionAmount As String, ByVal accountNumber As String, _
            ByVal approvalNumber As String, ByVal originalTransactionID As String) As List(Of Kept)
        CheckStore(storeID, storeKey)
        Dim amount As String = If(Trim(transactionAmount) = "", "", Money(CheckAmount(transactionAmount)))
        Return Transactions.FindAll(Function(k) Match(transactionID, k.ID) AndAlso Match(transactionType, k.Type) _
            AndAlso Match(transactionStatus, k.Status) AndAlso Match(parentTransactionID, k.ParentID) _
            AndAlso Match(originalTransactionID, k.ParentID) AndAlso Match(referenceNumber, k.ReferenceNumber) _
            AndAlso Match(amount, Money(k.Amount)) AndAlso Match(accountNumber, k.AccountNumber) AndAlso Match(approvalNumber, k.ApprovalNumber) _
            AndAlso Trim(dateBegin) <= k.TransactionDate AndAlso (Trim(dateEnd) = "" OrElse k.TransactionDate <= Trim(dateEnd)) _
            AndAlso Trim(timeBegin) <= k.TransactionTime AndAlso (Trim(timeEnd) = "" OrElse k.TransactionTime <= Trim(timeEnd)))
    End Function

    ''' <summary>Fills a query's three result fields and returns its response code.</summary>
    Private Shared Function QueryAnswer(ByVal code As Integer, ByVal count As Integer, ByVal data As String, ByRef itemCount As String, _
            ByRef queryDataSize As String, ByRef queryData As String) As Integer
        itemCount = CStr(count)
        queryData = data
        queryDataSize = CStr(data.Length)
        Return code
    End Function


    <WebMethod()> _
    Public Function SystemCheck(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByRef ResultCode As String, ByRef ResultMessage As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                ResultCode = "Approved"
                ResultMessage = "System available"
                Return 0
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function CreditCardAuthorize(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
        ByVal CashierNumber As String, ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
        ByVal Currency As String, ByVal AccountNumber As String, ByVal ExpirationMonth As String, _
        ByVal ExpirationYear As String, ByVal CardVerificationValue As String, ByVal Track1 As String, _
        ByVal Track2 As String, ByVal BillingName As String, ByVal BillingAddress As String, _
        ByVal BillingCity As String, ByVal BillingState As String, ByVal BillingPostalCode As String, _
        ByVal BillingCountry As String, ByVal BillingPhone As String, ByVal BillingEmail As String, _
        ByVal ShippingName As String, ByVal ShippingAddress As String, ByVal ShippingCity As String, _
        ByVal ShippingState As String, ByVal ShippingPostalCode As String, ByVal ShippingCountry As String, _
        ByVal ShippingPhone As String, ByVal ShippingEmail As String, ByVal ClientIPAddress As String, _
        ByRef ResultCode As String, ByRef ResultMessage As String, ByRef TransactionID As String, _
        ByRef AVSResponseCode As String, ByRef CVVResponseCode As String, ByRef ApprovalNumber As String, _
        ByRef AuthorizationNumber As String, ByRef TransactionDate As String, _
        ByRef TransactionTime As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim t As Kept = CardSale("CreditCardAuthorize", ReferenceNumber, TransactionAmount, AccountNumber, ExpirationMonth, ExpirationYear, _
                    BillingAddress, BillingPostalCode, CardVerificationValue, AVSResponseCode, CVVResponseCode)
                ApprovalNumber = t.ApprovalNumber
                AuthorizationNumber = t.ApprovalNumber
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function CreditCardCharge(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
        ByVal CashierNumber As String, ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
        ByVal Currency As String, ByVal AccountNumber As String, ByVal ExpirationMonth As String, _
        ByVal ExpirationYear As String, ByVal CardVerificationValue As String, ByVal Track1 As String, _
        ByVal Track2 As String, ByVal BillingName As String, ByVal BillingAddress As String, _
        ByVal BillingCity As String, ByVal BillingState As String, ByVal BillingPostalCode As String, _
        ByVal BillingCountry As String, ByVal BillingPhone As String, ByVal BillingEmail As String, _
        ByVal ShippingName As String, ByVal ShippingAddress As String, ByVal ShippingCity As String, _
        ByVal ShippingState As String, ByVal ShippingPostalCode As String, ByVal ShippingCountry As String, _
        ByVal ShippingPhone As String, ByVal ShippingEmail As String, ByVal ClientIPAddress As String, _
        ByRef ResultCode As String, ByRef ResultMessage As String, ByRef TransactionID As String, _
        ByRef AVSResponseCode As String, ByRef CVVResponseCode As String, ByRef ApprovalNumber As String, _
        ByRef AuthorizationNumber As String, ByRef TransactionDate As String, _
        ByRef TransactionTime As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim t As Kept = CardSale("CreditCardCharge", ReferenceNumber, TransactionAmount, AccountNumber, ExpirationMonth, ExpirationYear, _
                    BillingAddress, BillingPostalCode, CardVerificationValue, AVSResponseCode, CVVResponseCode)
                ApprovalNumber = t.ApprovalNumber
                AuthorizationNumber = t.ApprovalNumber
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function CreditCardVoiceAuthorize(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
        ByVal CashierNumber As String, ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
        ByVal Currency As String, ByVal AccountNumber As String, ByVal ExpirationMonth As String, _
        ByVal ExpirationYear As String, ByVal CardVerificationValue As String, ByVal Track1 As String, _
        ByVal Track2 As String, ByVal BillingName As String, ByVal BillingAddress As String, _
        ByVal BillingCity As String, ByVal BillingState As String, ByVal BillingPostalCode As String, _
        ByVal BillingCountry As String, ByVal BillingPhone As String, ByVal BillingEmail As String, _
        ByVal ShippingName As String, ByVal ShippingAddress As String, ByVal ShippingCity As String, _
        ByVal ShippingState As String, ByVal ShippingPostalCode As String, ByVal ShippingCountry As String, _
        ByVal ShippingPhone As String, ByVal ShippingEmail As String, ByVal AuthorizationNumber As String, _
        ByVal ClientIPAddress As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
        ByRef TransactionID As String, ByRef TransactionDate As String, ByRef TransactionTime As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                If Trim(AuthorizationNumber) = "" Then Throw New Refusal(1, "NoAuthorization", "A voice authorization needs the AuthorizationNumber")
                Dim t As Kept = Keep("CreditCardVoiceAuthorize", CheckAmount(TransactionAmount), ReferenceNumber, CheckCard(AccountNumber, ExpirationMonth, ExpirationYear))
                t.ApprovalNumber = AuthorizationNumber
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function CreditCardSettle(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal ReferenceNumber As String, ByVal CashierNumber As String, _
        ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
        ByVal OriginalTransactionID As String, ByVal OriginalTransactionAmount As String, _
        ByVal ClientIPAddress As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
        ByRef TransactionID As String, ByRef ApprovalNumber As String, ByRef TransactionDate As String, _
        ByRef TransactionTime As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim t As Kept = FollowUp("CreditCardSettle", New String() {"CreditCardAuthorize"}, True, ReferenceNumber, TransactionAmount, OriginalTransactionID, OriginalTransactionAmount)
                ApprovalNumber = t.ApprovalNumber
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function CreditCardRefund(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal ReferenceNumber As String, ByVal CashierNumber As String, _
        ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
        ByVal OriginalTransactionID As String, ByVal OriginalTransactionAmount As String, _
        ByVal ClientIPAddress As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
        ByRef TransactionID As String, ByRef ApprovalNumber As String, ByRef TransactionDate As String, _
        ByRef TransactionTime As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim t As Kept = FollowUp("CreditCardRefund", New String() {"CreditCardCharge", "CreditCardSettle", "CreditCardVoiceAuthorize"}, False, ReferenceNumber, TransactionAmount, OriginalTransactionID, OriginalTransactionAmount)
                ApprovalNumber = t.ApprovalNumber
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function CreditCardCredit(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
        ByVal CashierNumber As String, ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
        ByVal Currency As String, ByVal AccountNumber As String, ByVal ExpirationMonth As String, _
        ByVal ExpirationYear As String, ByVal Track1 As String, ByVal Track2 As String, _
        ByVal BillingName As String, ByVal BillingAddress As String, ByVal BillingCity As String, _
        ByVal BillingState As String, ByVal BillingPostalCode As String, ByVal BillingCountry As String, _
        ByVal BillingPhone As String, ByVal BillingEmail As String, ByVal ClientIPAddress As String, _
        ByRef ResultCode As String, ByRef ResultMessage As String, ByRef TransactionID As String, _
        ByRef ApprovalNumber As String, ByRef TransactionDate As String, ByRef TransactionTime As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim t As Kept = Keep("CreditCardCredit", CheckAmount(TransactionAmount), ReferenceNumber, CheckCard(AccountNumber, ExpirationMonth, ExpirationYear))
                ApprovalNumber = t.ApprovalNumber
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function DebitCardCharge(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
        ByVal CashierNumber As String, ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
        ByVal CashBackAmount As String, ByVal Currency As String, ByVal AccountNumber As String, _
        ByVal Track1 As String, ByVal Track2 As String, ByVal PINData As String, _
        ByVal KeySerialNumber As String, ByVal SignatureData As String, ByVal SignatureAlgorithm As String, _
        ByVal PrivateData As String, ByVal BillingName As String, ByVal BillingAddress As String, _
        ByVal BillingCity As String, ByVal BillingState As String, ByVal BillingPostalCode As String, _
        ByVal BillingCountry As String, ByVal BillingPhone As String, ByVal BillingEmail As String, _
        ByVal ShippingName As String, ByVal ShippingAddress As String, ByVal ShippingCity As String, _
        ByVal ShippingState As String, ByVal ShippingPostalCode As String, ByVal ShippingCountry As String, _
        ByVal ShippingPhone As String, ByVal ShippingEmail As String, ByVal ClientIPAddress As String, _
        ByRef ResultCode As String, ByRef ResultMessage As String, ByRef TransactionID As String, _
        ByRef ApprovalNumber As String, ByRef AuthorizationNumber As String, _
        ByRef TransactionDate As String, ByRef TransactionTime As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim amount As Decimal = CheckAmount(TransactionAmount)
                If Trim(CashBackAmount) <> "" Then CheckAmount(CashBackAmount)
                If Trim(PINData) = "" Then Throw New Refusal(1, "NoPIN", "A debit card needs its PIN data")
                Dim t As Kept = Keep("DebitCardCharge", amount, ReferenceNumber, CheckCard(AccountNumber, Nothing, Nothing))
                ApprovalNumber = t.ApprovalNumber
                AuthorizationNumber = t.ApprovalNumber
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function DebitCardCredit(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
        ByVal CashierNumber As String, ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
        ByVal Currency As String, ByVal AccountNumber As String, ByVal Track1 As String, _
        ByVal Track2 As String, ByVal PINData As String, ByVal KeySerialNumber As String, _
        ByVal SignatureData As String, ByVal SignatureAlgorithm As String, ByVal PrivateData As String, _
        ByVal BillingName As String, ByVal BillingAddress As String, ByVal BillingCity As String, _
        ByVal BillingState As String, ByVal BillingPostalCode As String, ByVal BillingCountry As String, _
        ByVal BillingPhone As String, ByVal BillingEmail As String, ByVal ClientIPAddress As String, _
        ByRef ResultCode As String, ByRef ResultMessage As String, ByRef TransactionID As String, _
        ByRef ApprovalNumber As String, ByRef AuthorizationNumber As String, _
        ByRef TransactionDate As String, ByRef TransactionTime As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim amount As Decimal = CheckAmount(TransactionAmount)
                If Trim(PINData) = "" Then Throw New Refusal(1, "NoPIN", "A debit card needs its PIN data")
                Dim t As Kept = Keep("DebitCardCredit", amount, ReferenceNumber, CheckCard(AccountNumber, Nothing, Nothing))
                ApprovalNumber = t.ApprovalNumber
                AuthorizationNumber = t.ApprovalNumber
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function VoidTransaction(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal TransactionID As String, ByRef ResultCode As String, _
        ByRef ResultMessage As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim t As Kept = Find(TransactionID)
                If t.Status <> "Approved" OrElse Transactions.Exists(Function(k) k.ParentID = t.ID AndAlso k.Status = "Approved") Then
                    Throw New Refusal(2, "WrongState", "Transaction " & t.ID & " is " & t.Status & " or has approved follow-ups and cannot be voided")
                End If
                Undo(t, "Voided")
                ResultCode = "Approved"
                ResultMessage = "Transaction " & t.ID & " voided"
                Return 0
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function STARChek(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
        ByVal CashierNumber As String, ByVal TransactionAmount As String, ByVal Currency As String, _
        ByVal AccountNumber As String, ByVal RoutingNumber As String, ByVal CheckNumber As String, _
        ByVal MICR As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
        ByRef TransactionID As String, ByRef TransactionDate As String, ByRef TransactionTime As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim amount As Decimal = CheckAmount(TransactionAmount)
                If Not RoutingValid(RoutingNumber) Then Throw New Refusal(1, "InvalidRouting", "Routing number " & RoutingNumber & " is not valid")
                If Trim(AccountNumber) = "" OrElse Not Trim(AccountNumber).All(AddressOf Char.IsDigit) Then Throw New Refusal(1, "InvalidAccount", "The checking account number is not valid")
                If Trim(CheckNumber) = "" Then Throw New Refusal(2, "NoCheckNumber", "A check needs its CheckNumber")
                Return Approve(Keep("STARChek", amount, ReferenceNumber, AccountNumber), ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function GiftCardCharge(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
        ByVal CashierNumber As String, ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
        ByVal AccountNumber As String, ByVal ExpirationMonth As String, ByVal ExpirationYear As String, _
        ByVal Track1 As String, ByVal Track2 As String, ByVal BillingName As String, _
        ByVal BillingAddress As String, ByVal BillingCity As String, ByVal BillingState As String, _
        ByVal BillingPostalCode As String, ByVal BillingCountry As String, ByVal BillingPhone As String, _
        ByVal BillingEmail As String, ByVal ShippingName As String, ByVal ShippingAddress As String, _
        ByVal ShippingCity As String, ByVal ShippingState As String, ByVal ShippingPostalCode As String, _
        ByVal ShippingCountry As String, ByVal ShippingPhone As String, ByVal ShippingEmail As String, _
        ByVal ClientIPAddress As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
        ByRef TransactionID As String, ByRef TransactionDate As String, ByRef TransactionTime As String, _
        ByRef BalanceAmount As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim amount As Decimal = CheckAmount(TransactionAmount)
                Dim balance As Decimal = GiftBalance(AccountNumber)
                If amount > balance Then Throw New Refusal(1, "InsufficientBalance", "Gift card balance " & Money(balance) & " is below " & Money(amount))
                Dim t As Kept = Keep("GiftCardCharge", amount, ReferenceNumber, AccountNumber)
                ChangeBalance(t, -amount)
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime, BalanceAmount)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function GiftCardRefund(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal ReferenceNumber As String, ByVal CashierNumber As String, _
        ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
        ByVal OriginalTransactionID As String, ByVal OriginalTransactionAmount As String, _
        ByVal ClientIPAddress As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
        ByRef TransactionID As String, ByRef TransactionDate As String, ByRef TransactionTime As String, _
        ByRef BalanceAmount As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim t As Kept = FollowUp("GiftCardRefund", New String() {"GiftCardCharge"}, False, ReferenceNumber, TransactionAmount, OriginalTransactionID, OriginalTransactionAmount)
                GiftBalance(t.AccountNumber)
                ChangeBalance(t, t.Amount)
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime, BalanceAmount)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function GiftCardCredit(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
        ByVal CashierNumber As String, ByVal TransactionAmount As String, ByVal SalesTaxAmount As String, _
        ByVal AccountNumber As String, ByVal ExpirationMonth As String, ByVal ExpirationYear As String, _
        ByVal Track1 As String, ByVal Track2 As String, ByVal BillingName As String, _
        ByVal BillingAddress As String, ByVal BillingCity As String, ByVal BillingState As String, _
        ByVal BillingPostalCode As String, ByVal BillingCountry As String, ByVal BillingPhone As String, _
        ByVal BillingEmail As String, ByVal ClientIPAddress As String, ByRef ResultCode As String, _
        ByRef ResultMessage As String, ByRef TransactionID As String, ByRef TransactionDate As String, _
        ByRef TransactionTime As String, ByRef BalanceAmount As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim amount As Decimal = CheckAmount(TransactionAmount)
                GiftBalance(AccountNumber)
                Dim t As Kept = Keep("GiftCardCredit", amount, ReferenceNumber, AccountNumber)
                ChangeBalance(t, amount)
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime, BalanceAmount)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function GiftCardBalanceInquiry(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal TerminalID As String, ByVal CashierNumber As String, _
        ByVal AccountNumber As String, ByVal ExpirationMonth As String, ByVal ExpirationYear As String, _
        ByVal Track1 As String, ByVal Track2 As String, ByVal ClientIPAddress As String, _
        ByRef ResultCode As String, ByRef ResultMessage As String, ByRef TransactionID As String, _
        ByRef TransactionDate As String, ByRef TransactionTime As String, ByRef BalanceAmount As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                GiftBalance(AccountNumber)
                Dim t As Kept = Keep("GiftCardBalanceInquiry", 0, "", AccountNumber)
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime, BalanceAmount)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function GiftCardActivate(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
        ByVal CashierNumber As String, ByVal TransactionAmount As String, ByVal AccountNumber As String, _
        ByVal ExpirationMonth As String, ByVal ExpirationYear As String, ByVal Track1 As String, _
        ByVal Track2 As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
        ByRef TransactionID As String, ByRef TransactionDate As String, ByRef TransactionTime As String, _
        ByRef BalanceAmount As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                If Trim(AccountNumber) = "" OrElse GiftBalances.ContainsKey(Trim(AccountNumber)) Then Throw New Refusal(2, "CardActive", "Gift card " & AccountNumber & " is empty or already active")
                Dim amount As Decimal = CheckAmount(TransactionAmount)
                GiftBalances(Trim(AccountNumber)) = 0
                Dim t As Kept = Keep("GiftCardActivate", amount, ReferenceNumber, AccountNumber)
                ChangeBalance(t, amount)
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime, BalanceAmount)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function GiftCardDeactivate(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal TerminalID As String, ByVal ReferenceNumber As String, _
        ByVal CashierNumber As String, ByVal TransactionAmount As String, ByVal AccountNumber As String, _
        ByVal ExpirationMonth As String, ByVal ExpirationYear As String, ByVal Track1 As String, _
        ByVal Track2 As String, ByRef ResultCode As String, ByRef ResultMessage As String, _
        ByRef TransactionID As String, ByRef TransactionDate As String, ByRef TransactionTime As String, _
        ByRef BalanceAmount As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim balance As Decimal = GiftBalance(AccountNumber)
                Dim t As Kept = Keep("GiftCardDeactivate", balance, ReferenceNumber, AccountNumber)
                ChangeBalance(t, -balance)
                GiftBalances.Remove(Trim(AccountNumber))
                Return Approve(t, ResultCode, ResultMessage, TransactionID, TransactionDate, TransactionTime, BalanceAmount)
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function QueryTransactions(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal DeliveryMethod As String, ByVal TransactionID As String, _
        ByVal TerminalID As String, ByVal TransactionType As String, ByVal TransactionStatus As String, _
        ByVal TransactionDateBegin As String, ByVal TransactionDateEnd As String, _
        ByVal TransactionTimeBegin As String, ByVal TransactionTimeEnd As String, _
        ByVal Reserved1 As String, ByVal Reserved2 As String, ByVal ParentTransactionID As String, _
        ByVal ReferenceNumber As String, ByVal CashierNumber As String, ByVal TransactionAmount As String, _
        ByVal SalesTaxAmount As String, ByVal CashBackAmount As String, ByVal Currency As String, _
        ByVal AccountNumber As String, ByVal ExpirationMonth As String, ByVal ExpirationYear As String, _
        ByVal RoutingNumber As String, ByVal CheckNumber As String, ByVal BillingName As String, _
        ByVal BillingAddress As String, ByVal BillingCity As String, ByVal BillingState As String, _
        ByVal BillingPostalCode As String, ByVal BillingCountry As String, ByVal BillingPhone As String, _
        ByVal BillingEmail As String, ByVal ShippingName As String, ByVal ShippingAddress As String, _
        ByVal ShippingCity As String, ByVal ShippingState As String, ByVal ShippingPostalCode As String, _
        ByVal ShippingCountry As String, ByVal ShippingPhone As String, ByVal ShippingEmail As String, _
        ByVal ApprovalNumber As String, ByVal ClientIPAddress As String, _
        ByVal OriginalTransactionID As String, ByVal OriginalTransactionAmount As String, _
        ByRef ItemCount As String, ByRef QueryDataSize As String, ByRef QueryData As String) As Integer
        SyncLock Transactions
            Try
                Dim found As List(Of Kept) = Query(StoreID, StoreKey, TransactionID, TransactionType, TransactionStatus, TransactionDateBegin, TransactionDateEnd, _
                    TransactionTimeBegin, TransactionTimeEnd, ParentTransactionID, ReferenceNumber, TransactionAmount, AccountNumber, ApprovalNumber, OriginalTransactionID)
                Dim lines As New List(Of String)
                For Each t As Kept In found
                    lines.Add(String.Join(",", t.ID, t.Type, t.Status, Money(t.Amount), t.ReferenceNumber, t.ParentID, t.ApprovalNumber, t.TransactionDate, t.TransactionTime))
                Next
                Return QueryAnswer(0, found.Count, String.Join(vbLf, lines), ItemCount, QueryDataSize, QueryData)
            Catch ex As Refusal
                Return QueryAnswer(ex.Code, 0, ex.Message, ItemCount, QueryDataSize, QueryData)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function QueryTransactionTotals(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal DeliveryMethod As String, ByVal TransactionID As String, _
        ByVal TerminalID As String, ByVal TransactionType As String, ByVal TransactionStatus As String, _
        ByVal TransactionDateBegin As String, ByVal TransactionDateEnd As String, _
        ByVal TransactionTimeBegin As String, ByVal TransactionTimeEnd As String, _
        ByVal Reserved1 As String, ByVal Reserved2 As String, ByVal ParentTransactionID As String, _
        ByVal ReferenceNumber As String, ByVal CashierNumber As String, ByVal TransactionAmount As String, _
        ByVal SalesTaxAmount As String, ByVal CashBackAmount As String, ByVal Currency As String, _
        ByVal AccountNumber As String, ByVal ExpirationMonth As String, ByVal ExpirationYear As String, _
        ByVal RoutingNumber As String, ByVal CheckNumber As String, ByVal BillingName As String, _
        ByVal BillingAddress As String, ByVal BillingCity As String, ByVal BillingState As String, _
        ByVal BillingPostalCode As String, ByVal BillingCountry As String, ByVal BillingPhone As String, _
        ByVal BillingEmail As String, ByVal ShippingName As String, ByVal ShippingAddress As String, _
        ByVal ShippingCity As String, ByVal ShippingState As String, ByVal ShippingPostalCode As String, _
        ByVal ShippingCountry As String, ByVal ShippingPhone As String, ByVal ShippingEmail As String, _
        ByVal ApprovalNumber As String, ByVal ClientIPAddress As String, _
        ByVal OriginalTransactionID As String, ByVal OriginalTransactionAmount As String, _
        ByRef ItemCount As String, ByRef QueryDataSize As String, ByRef QueryData As String) As Integer
        SyncLock Transactions
            Try
                Dim found As List(Of Kept) = Query(StoreID, StoreKey, TransactionID, TransactionType, TransactionStatus, TransactionDateBegin, TransactionDateEnd, _
                    TransactionTimeBegin, TransactionTimeEnd, ParentTransactionID, ReferenceNumber, TransactionAmount, AccountNumber, ApprovalNumber, OriginalTransactionID)
                Dim lines As New List(Of String)
                For Each typeGroup In found.GroupBy(Function(t) t.Type)
                    lines.Add(typeGroup.Key & "," & typeGroup.Count() & "," & Money(typeGroup.Sum(Function(t) t.Amount)))
                Next
                Return QueryAnswer(0, found.Count, String.Join(vbLf, lines), ItemCount, QueryDataSize, QueryData)
            Catch ex As Refusal
                Return QueryAnswer(ex.Code, 0, ex.Message, ItemCount, QueryDataSize, QueryData)
            End Try
        End SyncLock
    End Function

    <WebMethod()> _
    Public Function TimeOutReversal(ByVal StoreID As String, ByVal StoreKey As String, _
        ByVal ApplicationID As String, ByVal ReferenceNumber As String, ByVal TransactionAmount As String, _
        ByRef ResultCode As String, ByRef ResultMessage As String) As Integer
        SyncLock Transactions
            Try
                CheckStore(StoreID, StoreKey)
                Dim amount As Decimal = CheckAmount(TransactionAmount)
                Dim t As Kept = Transactions.FindLast(Function(k) Trim(ReferenceNumber) <> "" AndAlso k.ReferenceNumber = ReferenceNumber AndAlso k.Amount = amount AndAlso k.Status = "Approved")
                If t Is Nothing Then Throw New Refusal(2, "UnknownTransaction", "No approved transaction with reference " & ReferenceNumber & " and amount " & Money(amount))
                Undo(t, "Reversed")
                ResultCode = "Approved"
                ResultMessage = "Transaction " & t.ID & " reversed"
                Return 0
            Catch ex As Refusal
                Return Refuse(ex, ResultCode, ResultMessage)
            End Try
        End SyncLock
    End Function

End Class
