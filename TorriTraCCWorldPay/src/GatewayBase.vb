Imports System.Globalization
Imports System.Net
Imports System.Web

''' <summary>
''' Base of a card gateway. The caller fills Merchant, Customer, Address, ShipCustomer,
''' CreditCard and Transaction, calls Process, then reads Response and Errors.
''' </summary>
Public MustInherit Class GatewayBase
    Public ReadOnly Property Merchant As New GatewayMerchant
    Public ReadOnly Property Customer As New GatewayCustomer
    Public ReadOnly Property ShipCustomer As New GatewayCustomer
    Public ReadOnly Property Address As New GatewayAddress
    Public ReadOnly Property CreditCard As New GatewayCreditCard
    Public ReadOnly Property Transaction As New GatewayTransaction
    Public ReadOnly Property Response As New CCResult
    Public ReadOnly Property Errors As New GatewayErrors

    ''' <summary>
    ''' Sends the transaction and fills Response, or Errors when it cannot be sent.
    ''' </summary>
    Public MustOverride Function Process() As Boolean

    ''' <summary>
    ''' The merchant's own URL where one is set, else the gateway's constant URL.
    ''' </summary>
    Protected Function CheckURL(ByVal userURL As String, ByVal constURL As String) As String
        If userURL Is Nothing OrElse userURL.Trim = "" Then Return constURL
        Return userURL.Trim
    End Function

    ''' <summary>
    ''' The fields as a form-encoded request string, e.g. "amount=10.00&amp;currency=USD".
    ''' </summary>
    Protected Function BuildURL(ByVal fields As Hashtable) As String
        Dim pairs As New List(Of String)
        For Each field As DictionaryEntry In fields
            pairs.Add(HttpUtility.UrlEncode(CStr(field.Key)) & "=" & _
                HttpUtility.UrlEncode(Convert.ToString(field.Value, CultureInfo.InvariantCulture)))
        Next
        Return String.Join("&", pairs)
    End Function

    ''' <summary>
    ''' Posts the request string as a form to url and returns the text of the reply.
    ''' </summary>
    Protected Function PostIt(ByVal requestString As String, ByVal url As String) As String
        Using client As New WebClient
            client.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
            Return client.UploadString(url, requestString)
        End Using
    End Function

    ''' <summary>
    ''' Each row of Fields holds a value in column 0 and its label in column 1. Returns False,
    ''' with the labels of the empty values in Errors, when any value is empty.
    ''' </summary>
    Protected Function preValidate(ByVal Fields(,) As String) As Boolean
        Dim missing As New List(Of String)
        For row As Integer = 0 To Fields.GetUpperBound(0)
            If Fields(row, 0) Is Nothing OrElse Fields(row, 0).Trim = "" Then missing.Add(Fields(row, 1))
        Next
        If missing.Count = 0 Then Return True
        Errors._Message = "Required field(s) missing: " & String.Join(", ", missing)
        Return False
    End Function
End Class

Public Class GatewayMerchant
    Public Property ID As String = ""
    Public Property Login As String = ""
    Public Property Password As String = ""
    Public Property URL_Live As String = ""
    Public Property URL_Test As String = ""
    Public Property URL_Other As String = ""
End Class

Public Class GatewayCustomer
    Public Property FirstName As String = ""
    Public Property LastName As String = ""
    Public Property Company As String = ""
    Public Property Email As String = ""
    Public Property Phone As String = ""
    Public Property Fax As String = ""
    Public Property IPAddress As String = ""
End Class

Public Class GatewayAddress
    Public Property Street1 As String = ""
    Public Property Street2 As String = ""
    Public Property City As String = ""
    Public Property State As String = ""
    Public Property Zip As String = ""
    Public Property Country As String = ""
End Class

Public Class GatewayCreditCard
    Public Property Number As String = ""
    Public Property ExpMonth As String = ""
    Public Property ExpYear As String = ""
    Public Property Code As String = ""
    Public Property NameOnCard As String = ""
End Class

Public Class GatewayTransaction
    Public Property Test As Boolean
    Public Property Amount As Decimal
    Public Property Method As TransactionMethod
    Public Property OrderID As String = ""
    Public Property Description As String = ""
    Public Property CurrencyCode As String = ""
    Public Property ApprovalCode As String = ""
    Public Property ReferenceID As String = ""
    Public Property MD5HashValue As String = ""
    Public Property CvvEnable As Boolean
    Public Property AvsEnable As Boolean
    Public Property Type As TransactionTypes
    Public Property ID As String = ""
End Class

Public Class GatewayErrors
    Friend _Message As String = ""

    Public ReadOnly Property Message() As String
        Get
            Return _Message
        End Get
    End Property
End Class
