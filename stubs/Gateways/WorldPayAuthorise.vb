' Stand-in for the WorldPay authorise endpoint, mapped in Web.config to wcc/authorise on
' 127.0.0.1. It takes the form fields that LocalGateway posts and replies "status,transId,code"
' (status A approved, N not), with codes from LocalGateway's table. Every answer is computed
' from the request: installation, password and currency are checked against this app's
' Web.config, card numbers by Luhn, expiry against today; authorisations are kept in memory.
Imports System.Collections.Specialized
Imports System.Configuration
Imports System.Web

Public Class WorldPayAuthorise
    Implements IHttpHandler

    Private Class Authorisation
        Public ID, Currency, AuthMode As String
        Public Amount, Captured, Refunded As Decimal
    End Class

    Private Shared ReadOnly Authorisations As New Dictionary(Of String, Authorisation)
    Private Shared LastID As Integer = 0

    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Response.ContentType = "text/plain"
        SyncLock Authorisations
            context.Response.Write(Reply(context.Request.Form))
        End SyncLock
    End Sub

    Private Shared Function Reply(ByVal form As NameValueCollection) As String
        Dim settings As NameValueCollection = ConfigurationManager.AppSettings
        If form("instId") <> settings("WorldPay.InstId") OrElse form("authPW") <> settings("WorldPay.AuthPW") Then Return "N,,PMII.noInstallation"
        If Not settings("WorldPay.Currencies").Split(","c).Contains(form("currency")) Then Return "N,,PMII.badCurrency"
        Dim amount As Decimal = ParseAmount(form("amount"))
        If amount < 0 Then Return "N,,cardbe.msg.invalidZeroAmount"
        If form("op") = "" Then Return Authorise(form, amount)

        Dim id As String = form("transId")
        Dim found As Authorisation = Nothing
        If Not Authorisations.TryGetValue(id, found) Then Return "N," & id & ",PMII.badParameters"
        If found.Currency <> form("currency") Then Return "N," & id & ",PMII.badCurrency"
        Select Case form("op")
            Case "postAuth-full"
                ' Only a pre-authorisation (authMode E) is captured, once and in full.
                If found.AuthMode <> "E" OrElse found.Captured > 0 Then Return "N," & id & ",PMII.badParameters"
                If amount <> found.Amount Then Return "N," & id & ",PMII.badCurrencyAmount"
                found.Captured = amount
            Case "refund-partial"
                If amount > found.Captured - found.Refunded Then Return "N," & id & ",PMII.badCurrencyAmount"
                found.Refunded += amount
            Case Else
                Return "N," & id & ",PMII.badParameters"
        End Select
        Return "A," & id & ",cardbe.msg.authorised"
    End Function

    ''' <summary>
    ''' authMode A authorises and captures, E only authorises. testMode 100 marks a test, which
    ''' is approved with the test code.
    ''' </summary>
    Private Shared Function Authorise(ByVal form As NameValueCollection, ByVal amount As Decimal) As String
        If form("authMode") <> "A" AndAlso form("authMode") <> "E" Then Return "N,,PMII.badParameters"
        If Not LuhnValid(form("cardNo")) Then Return "N,,cardbe.msg.cardNoInvalid"
        If Not ExpiryValid(form("cardExpMonth"), form("cardExpYear")) Then Return "N,,cardbe.msg.invalidExpiryDate"
        LastID += 1
        Dim kept As New Authorisation With {.ID = LastID.ToString("D8"), .Currency = form("currency"), .AuthMode = form("authMode"), _
            .Amount = amount, .Captured = If(form("authMode") = "A", amount, 0)}
        Authorisations(kept.ID) = kept
        Return "A," & kept.ID & "," & If(form("testMode") = "100", "cardbe.msg.testSuccess", "cardbe.msg.authorised")
    End Function

End Class
