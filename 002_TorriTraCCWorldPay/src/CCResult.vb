Public Enum TransactionTypes
    ''' <summary>
    ''' None is -1, so Auth_Only takes 0.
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
    ''' Likewise, CreditCard takes 0.
    ''' </summary>
    None = -1
    CreditCard
    eCheck
    WellsFargo_CreditCard
    WellsFargo_eCheck
End Enum
