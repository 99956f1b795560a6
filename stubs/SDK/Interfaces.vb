' Stand-in for the store's SDK (TorriTra.BVC.Interfaces): the plug-in contract, with only the
' members that the plug-ins, the example store and the tests use.
Namespace BVC.Interfaces

    ''' <summary>
    ''' The settings store the store hands to a plug-in. Settings are kept per component ID.
    ''' </summary>
    Public Interface IConfigurationProvider
        Function GetAllSettings(ByVal componentID As String) As Hashtable
        Sub SaveSetting(ByVal componentID As String, ByVal key As String, ByVal value As String)
    End Interface

    ''' <summary>
    ''' The card, amount, order, billing and shipping data of one payment, and the processor's
    ''' reply.
    ''' </summary>
    Public Interface ICreditCardTerminal
        Property CreditCardNumber() As String
        Property CreditCardHolderName() As String
        Property CreditCardExpirationMonth() As Integer
        Property CreditCardExpirationYear() As Integer
        Property CreditCardVerificationCode() As String
        Property Amount() As Decimal
        Property OrderNumber() As String
        Property FirstName() As String
        Property LastName() As String
        Property CompanyName() As String
        Property AddressLine1() As String
        Property AddressLine2() As String
        Property City() As String
        Property Region() As String
        Property PostalCode() As String
        Property Country() As String
        Property PhoneNumber() As String
        Property EmailAddress() As String
        Property ShipCity() As String
        Property ShipRegion() As String
        Property ShipPostalCode() As String
        Property ShipCountry() As String
        Property OriginalTransactionID() As String
        Property ResponseCode() As String
        Property ResponseMessage() As String
        Property ResponseTransactionID() As String
    End Interface

    Public Interface ICreditCardProcessor
        Function Authorize(ByVal terminal As ICreditCardTerminal) As Boolean
        Function Charge(ByVal terminal As ICreditCardTerminal) As Boolean
        Function PostAuthorize(ByVal terminal As ICreditCardTerminal) As Boolean
        Function Refund(ByVal terminal As ICreditCardTerminal) As Boolean
        Function VoidCharge(ByVal terminal As ICreditCardTerminal) As Boolean
    End Interface

    ''' <summary>
    ''' A plug-in's settings editor, a control that the store puts on its admin page.
    ''' </summary>
    Public Interface ITorriTraPluginEditor
        Property ComponentID() As String
        Function Configure(ByVal context As IConfigurationProvider) As Boolean
        Function Populate() As Boolean
        Event SettingsSaved(ByVal sender As Object, ByVal e As EventArgs)
        Event SettingsCanceled(ByVal sender As Object, ByVal e As EventArgs)
    End Interface

    ''' <summary>
    ''' Base of every plug-in. Subclasses fill the protected fields in their constructor.
    ''' </summary>
    Public MustInherit Class TorriTraPlugin
        Protected _Author As String = ""
        Protected _ComponentID As String = ""
        Protected _DisplayName As String = ""
        Protected _Editor As ITorriTraPluginEditor
        Protected _ConfigurationProvider As IConfigurationProvider

        Public ReadOnly Property ComponentID() As String
            Get
                Return _ComponentID
            End Get
        End Property

        Public ReadOnly Property DisplayName() As String
            Get
                Return _DisplayName
            End Get
        End Property

        Public ReadOnly Property Editor() As ITorriTraPluginEditor
            Get
                Return _Editor
            End Get
        End Property

        ''' <summary>
        ''' Keeps the store's settings store for the plug-in's later calls.
        ''' </summary>
        Public Overridable Function Configure(ByRef owner As Object, ByVal context As IConfigurationProvider) As Boolean
            _ConfigurationProvider = context
            Return context IsNot Nothing
        End Function
    End Class

End Namespace
