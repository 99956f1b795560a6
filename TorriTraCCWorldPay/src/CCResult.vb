''' <summary>
''' Defines two enums for transaction type and method, and a result class whose values only code in
''' the same assembly can set through Friend fields while callers read them through read-only
''' properties.
''' </summary>
Public Enum TransactionTypes
    ''' <summary>
    ''' None takes -1, so the members after it count up from 0: Auth_Only is 0, Auth_Capture 1, and
    ''' so on through Void at 5.
    ''' </summary>
    None = -1
    Auth_Only
    Auth_Capture
    Capture_Only
    Prior_Auth_Capture
    Credit
    Void
End Enum

Public Enum TransactionMethod
    ''' <summary>
    ''' As above, None is -1, so CreditCard is 0 and WellsFargo_eCheck is 3.
    ''' </summary>
    None = -1
    CreditCard
    eCheck
    WellsFargo_CreditCard
    WellsFargo_eCheck
End Enum

''' <summary>
''' The gateway's reply to one request. LocalGateway fills the Friend fields as it parses it.
''' </summary>
Public Class CCResult
    ''' <summary>
    ''' The text fields start as empty strings rather than Nothing, so a property read before any
    ''' fill returns "".
    ''' </summary>
    Friend _ApprovalCode As String = ""
    Friend _TransactionID As String = ""
    Friend _ResponseCode As String = ""
    Friend _ResponseText As String = ""
    Friend _ReasonText As String = ""
    ''' <summary>
    ''' Starts False, so a result left unfilled reads as not approved.
    ''' </summary>
    Friend _Approved As Boolean = False

    Public ReadOnly Property ApprovalCode() As String
        Get
            Return _ApprovalCode
        End Get
    End Property

    Public ReadOnly Property TransactionID() As String
        Get
            Return _TransactionID
        End Get
    End Property

    Public ReadOnly Property ResponseCode() As String
        Get
            Return _ResponseCode
        End Get
    End Property

    Public ReadOnly Property ResponseText() As String
        Get
            Return _ResponseText
        End Get
    End Property

    Public ReadOnly Property ReasonText() As String
        Get
            Return _ReasonText
        End Get
    End Property

    Public ReadOnly Property Approved() As Boolean
        Get
            Return _Approved
        End Get
    End Property
End Class
