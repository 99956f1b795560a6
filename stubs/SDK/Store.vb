' Stand-in for the store's SDK: the store's plain settings store and card terminal, which the
' store (here the example and the tests) hands to a plug-in.
Imports TorriTra.BVC.Interfaces

Namespace BVC

    ''' <summary>
    ''' Keeps each component's settings in memory for the life of the store.
    ''' </summary>
    Public Class ConfigurationProvider
        Implements IConfigurationProvider

        Private ReadOnly _Settings As New Hashtable

        ''' <summary>
        ''' A copy of the component's settings; empty when none were saved.
        ''' </summary>
        Public Function GetAllSettings(ByVal componentID As String) As Hashtable Implements IConfigurationProvider.GetAllSettings
            SyncLock _Settings
                Dim component As Hashtable = CType(_Settings(componentID), Hashtable)
                If component Is Nothing Then Return New Hashtable
                Return CType(component.Clone(), Hashtable)
            End SyncLock
        End Function

        Public Sub SaveSetting(ByVal componentID As String, ByVal key As String, ByVal value As String) Implements IConfigurationProvider.SaveSetting
            SyncLock _Settings
                If Not _Settings.Contains(componentID) Then _Settings(componentID) = New Hashtable
                CType(_Settings(componentID), Hashtable)(key) = value
            End SyncLock
        End Sub
    End Class

    Public Class CreditCardTerminal
        Implements ICreditCardTerminal

        Public Property CreditCardNumber As String = "" Implements ICreditCardTerminal.CreditCardNumber
        Public Property CreditCardHolderName As String = "" Implements ICreditCardTerminal.CreditCardHolderName
        Public Property CreditCardExpirationMonth As Integer Implements ICreditCardTerminal.CreditCardExpirationMonth
        Public Property CreditCardExpirationYear As Integer Implements ICreditCardTerminal.CreditCardExpirationYear
        Public Property CreditCardVerificationCode As String = "" Implements ICreditCardTerminal.CreditCardVerificationCode
        Public Property Amount As Decimal Implements ICreditCardTerminal.Amount
        Public Property OrderNumber As String = "" Implements ICreditCardTerminal.OrderNumber
        Public Property FirstName As String = "" Implements ICreditCardTerminal.FirstName
        Public Property LastName As String = "" Implements ICreditCardTerminal.LastName
        Public Property CompanyName As String = "" Implements ICreditCardTerminal.CompanyName
        Public Property AddressLine1 As String = "" Implements ICreditCardTerminal.AddressLine1
        Public Property AddressLine2 As String = "" Implements ICreditCardTerminal.AddressLine2
        Public Property City As String = "" Implements ICreditCardTerminal.City
        Public Property Region As String = "" Implements ICreditCardTerminal.Region
        Public Property PostalCode As String = "" Implements ICreditCardTerminal.PostalCode
        Public Property Country As String = "" Implements ICreditCardTerminal.Country
        Public Property PhoneNumber As String = "" Implements ICreditCardTerminal.PhoneNumber
        Public Property EmailAddress As String = "" Implements ICreditCardTerminal.EmailAddress
        Public Property ShipCity As String = "" Implements ICreditCardTerminal.ShipCity
        Public Property ShipRegion As String = "" Implements ICreditCardTerminal.ShipRegion
        Public Property ShipPostalCode As String = "" Implements ICreditCardTerminal.ShipPostalCode
        Public Property ShipCountry As String = "" Implements ICreditCardTerminal.ShipCountry
        Public Property OriginalTransactionID As String = "" Implements ICreditCardTerminal.OriginalTransactionID
        Public Property ResponseCode As String = "" Implements ICreditCardTerminal.ResponseCode
        Public Property ResponseMessage As String = "" Implements ICreditCardTerminal.ResponseMessage
        Public Property ResponseTransactionID As String = "" Implements ICreditCardTerminal.ResponseTransactionID
    End Class

End Namespace
