' Provides a settings editor for a payment plugin. It builds labelled text boxes and drop-down
' lists for credentials, a test/live mode, three URLs and a currency code, and lays them out as a
' two-column HTML table. It stores and loads their values through an IConfigurationProvider, under
' the key held in ComponentID. A host must call Configure with a provider before Populate or the
' Save click can reach any settings. Populate copies stored settings into the inputs, and the Save
' click writes every input back and then raises SettingsSaved. Child controls are built lazily by
' CreateChildControls, and each member that touches them first calls EnsureChildControls so the
' fields are never used before they exist.
Imports TorriTra.BVC.Interfaces
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class LocalEditor
    Inherits TorriTra.WebControls.CompositeControl
    Implements ITorriTraPluginEditor

#Region " ITorriTraPluginEditor Implementation "
    '###############################################################
    ' ITorriTraPluginEditor
    '###############################################################

    'Properties
    Public Property ComponentID() As String Implements ITorriTraPluginEditor.ComponentID
        Get
            ' ViewState keeps the ID across postbacks, so a Save click on a later request still
            ' targets the same settings group.
            If Not ViewState("ComponentID") Is Nothing Then
                Return CType(ViewState("ComponentID"), String)
            End If

            ' An ID that was never set yields an empty string rather than Nothing, so the provider
            ' calls always receive a string key.
            Return ""
        End Get
        Set(ByVal Value As String)
            ViewState("ComponentID") = Value
        End Set

    End Property

    'Methods
    Public Function Configure(ByVal context As IConfigurationProvider) As Boolean Implements ITorriTraPluginEditor.Configure
        ' Returning False on Nothing leaves any earlier provider in place; the editor keeps only
        ' the latest non-null provider it was given.
        If context Is Nothing Then Return False
        Me._ConfigurationProvider = context
        Return True
    End Function
    ''' <summary>
    ''' Returns True even when no provider is configured or no settings come back; in that case the
    ''' inputs just keep their current or default values.
    ''' </summary>
    Public Function Populate() As Boolean Implements ITorriTraPluginEditor.Populate
        Try

            ' Builds the inputs first so the assignments below never hit Nothing, even when
            ' Populate runs before the page would create the children itself.
            Me.EnsureChildControls()

            If Not Me._ConfigurationProvider Is Nothing Then

                ' One call fetches every setting for this component. Each key is then copied only
                ' if it is present and non-null, so a missing key leaves that control as it was.
                Dim s As Hashtable = Me._ConfigurationProvider.GetAllSettings(ComponentID)
                If Not s Is Nothing Then

                    If s.Contains("UserID") AndAlso Not s("UserID") Is Nothing Then
                        Me._UserID.Text = CType(s("UserID"), String)
                    End If

                    If s.Contains("Username") AndAlso Not s("Username") Is Nothing Then
                        Me._Username.Text = CType(s("Username"), String)
                    End If

                    If s.Contains("Password") AndAlso Not s("Password") Is Nothing Then
                        Me._Password.Text = CType(s("Password"), String)
                    End If

                    If s.Contains("Mode") AndAlso Not s("Mode") Is Nothing Then
                        ' ClearSelection runs first because a drop-down list with two items marked
                        ' selected fails when it renders.
                        Me._Mode.ClearSelection()
                        For i As Integer = 0 To Me._Mode.Items.Count - 1
                            ' The stored mode is compared with each item's value, "0" for test and
                            ' "1" for live. If nothing matches, no item is explicitly selected,
                            ' and a drop-down then shows its first item, Test Mode.
                            If Me._Mode.Items(i).Value = s("Mode") Then
                                Me._Mode.Items(i).Selected = True
                            End If
                        Next
                    End If

                    If s.Contains("TestURL") AndAlso Not s("TestURL") Is Nothing Then
                        Me._TestURL.Text = CType(s("TestURL"), String)
                    End If

                    If s.Contains("LiveURL") AndAlso Not s("LiveURL") Is Nothing Then
                        Me._LiveURL.Text = CType(s("LiveURL"), String)
                    End If

                    If s.Contains("OtherURL") AndAlso Not s("OtherURL") Is Nothing Then
                        Me._OtherURL.Text = CType(s("OtherURL"), String)
                    End If

                    If s.Contains("CurrencyCode") AndAlso Not s("CurrencyCode") Is Nothing Then
                        Me._CurrencyCode.ClearSelection()
                        ' Currency items are added as plain strings, so each value equals its
                        ' code, e.g. "GBP". A stored code that is not in the list makes this
                        ' setter throw. The Catch then returns False, after the earlier fields
                        ' were already filled.
                        Me._CurrencyCode.SelectedValue = Convert.ToString(s("CurrencyCode"))
                    End If

                End If

            End If

            Return True
        Catch ex As Exception
            ' Any failure, including one from the provider, is reported only as False; the
            ' exception itself is not passed on.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Raised at the end of a Save click, with the save button as sender, whether or not a provider
    ''' was configured.
    ''' </summary>
    Public Event SettingsSaved(ByVal sender As Object, ByVal e As EventArgs) Implements ITorriTraPluginEditor.SettingsSaved
    Public Event SettingsCanceled(ByVal sender As Object, ByVal e As System.EventArgs) Implements ITorriTraPluginEditor.SettingsCanceled
#End Region

#Region " Component Fields "
    '##########################################################################
    ' Component Fields
    '##########################################################################

    'These fields reference the variables that will actually store the data entered by the user
    Private WithEvents _Username As TextBox
    Private WithEvents _Password As TextBox
    Private WithEvents _UserID As TextBox
    Private WithEvents _Mode As DropDownList
    Private WithEvents _TestURL As TextBox
    Private WithEvents _LiveURL As TextBox
    Private WithEvents _OtherURL As TextBox
    Private WithEvents _CurrencyCode As DropDownList
    ''' <summary>
    ''' The buttons are WithEvents so the Handles clauses below attach to whichever instance
    ''' CreateChildControls assigns. Their fixed IDs let a postback route each click back to its
    ''' handler.
    ''' </summary>
    Private WithEvents _SaveButton As Button
    Private WithEvents _CancelButton As Button

#End Region

    'Objects
    Private _ConfigurationProvider As IConfigurationProvider
    ''' <summary>
    ''' Labels are kept as fields so the presentation properties can change their text and Render
    ''' can draw them. The currency caption has no field and is written as literal text in Render.
    ''' </summary>
    Private _UsernameLabel As System.Web.UI.WebControls.Label
    Private _PasswordLabel As System.Web.UI.WebControls.Label
    Private _UserIDLabel As System.Web.UI.WebControls.Label
    Private _ModeLabel As System.Web.UI.WebControls.Label
    Private _TestURLLabel As System.Web.UI.WebControls.Label
    Private _LiveURLLabel As System.Web.UI.WebControls.Label
    Private _OtherURLLabel As System.Web.UI.WebControls.Label

#Region " Presentation Properties "
    '########################################
    ' Presentation Properties
    '########################################
    <Category("Appearance"), Bindable(True), _
                    DefaultValue("UserID"), _
                    Description("Label to display next to the UserID input field")> _
                Public Property UserIDLabel() As String
        Get
            ' Each presentation property forces child creation, so reading or setting a caption
            ' works at any point in the control's life.
            Me.EnsureChildControls()
            Return Me._UserIDLabel.Text
        End Get
        Set(ByVal Value As String)
            Me.EnsureChildControls()
            Me._UserIDLabel.Text = Value
        End Set
    End Property
    <Category("Appearance"), Bindable(True), _
                    DefaultValue("Username"), _
                    Description("Label to display next to the Username input field")> _
                Public Property UsernameLabel() As String
        Get
            Me.EnsureChildControls()
            Return Me._UsernameLabel.Text
        End Get
        Set(ByVal Value As String)
            Me.EnsureChildControls()
            Me._UsernameLabel.Text = Value
        End Set
    End Property
    <Category("Appearance"), Bindable(True), _
                    DefaultValue("Password"), _
                    Description("Label to display next to the password input field")> _
                Public Property PasswordLabel() As String
        Get
            Me.EnsureChildControls()
            Return Me._PasswordLabel.Text
        End Get
        Set(ByVal Value As String)
            Me.EnsureChildControls()
            Me._PasswordLabel.Text = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True), _
                    DefaultValue("Mode"), _
                    Description("Label to display next to the mode input field")> _
                Public Property ModeLabel() As String
        Get
            Me.EnsureChildControls()
            Return Me._ModeLabel.Text
        End Get
        Set(ByVal Value As String)
            Me.EnsureChildControls()
            Me._ModeLabel.Text = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True), _
                    DefaultValue("Save Settings"), _
                    Description("Text to display on the save button")> _
                Public Property SaveButtonText() As String
        Get
            Me.EnsureChildControls()
            Return Me._SaveButton.Text
        End Get
        Set(ByVal Value As String)
            Me.EnsureChildControls()
            Me._SaveButton.Text = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True), _
                    DefaultValue("Cancel"), _
                    Description("Text to display on the cancel button")> _
                Public Property CancelButtonText() As String
        Get
            Me.EnsureChildControls()
            Return Me._CancelButton.Text
        End Get
        Set(ByVal Value As String)
            Me.EnsureChildControls()
            Me._CancelButton.Text = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True), _
                    DefaultValue("Test URL"), _
                    Description("Label for the test URL")> _
    Public Property TestURLLabel() As String
        Get
            Me.EnsureChildControls()
            Return Me._TestURLLabel.Text
        End Get
        Set(ByVal Value As String)
            Me.EnsureChildControls()
            Me._TestURLLabel.Text = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True), _
                    DefaultValue("http://"), _
                    Description("Test URL")> _
        Public Property TestURL() As String
        Get
            Me.EnsureChildControls()
            ' A blank or whitespace-only box reports a fixed fallback address instead. The Save
            ' click stores the raw box text, not this property, so the fallback itself is never
            ' written to the settings.
            If (Me._TestURL.Text.Trim.Length = 0) Then
                Return "https://cart.bamart.com/payment.mart"
            End If
            Return Me._TestURL.Text
        End Get
        Set(ByVal Value As String)
            Me.EnsureChildControls()
            Me._TestURL.Text = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True), _
                            DefaultValue("Live URL"), _
                            Description("Label for the live URL")> _
        Public Property LiveURLLabel() As String
        Get
            Me.EnsureChildControls()
            Return Me._LiveURLLabel.Text
        End Get
        Set(ByVal Value As String)
            Me.EnsureChildControls()
            Me._LiveURLLabel.Text = Value
        End Set
    End Property

    <Category("Appearance"), Bindable(True), _
                    DefaultValue("http://"), _
                    Description("Live URL")> _
        Public Property LiveURL() As String
        Get
            Me.EnsureChildControls()
            ' Uses the same blank-box rule as TestURL, with its own fixed fallback address.
            If (Me._LiveURL.Text.Trim.Length = 0) Then
                Return "https://cart.bamart.com/settlement.mart"
            End If
            Return Me._LiveURL.Text
        End Get
        Set(ByVal Value As String)
            Me.EnsureChildControls()
            Me._LiveURL.Text = Value
        End Set
    End Property

#End Region

    'Methods
#Region " Event Handlers "
    '############################################
    ' Event Handlers
    '############################################
    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _SaveButton.Click
        ' Ensures the controls exist before reading them. By the time the click is handled, the
        ' posted values have been loaded into the boxes.
        Me.EnsureChildControls()

        If Not Me._ConfigurationProvider Is Nothing Then
            With Me._ConfigurationProvider
                ' Writes every key that Populate reads, each under the current ComponentID. The
                ' mode stores its item value, "0" or "1", and the currency stores its code.
                Try
                    'Parameters
                    .SaveSetting(ComponentID, "UserID", Me._UserID.Text)
                    .SaveSetting(ComponentID, "Username", Me._Username.Text)
                    .SaveSetting(ComponentID, "Password", Me._Password.Text)
                    .SaveSetting(ComponentID, "Mode", Me._Mode.SelectedValue)
                    .SaveSetting(ComponentID, "TestURL", Me._TestURL.Text)
                    .SaveSetting(ComponentID, "LiveURL", Me._LiveURL.Text)
                    .SaveSetting(ComponentID, "OtherURL", Me._OtherURL.Text)
                    .SaveSetting(ComponentID, "CurrencyCode", Me._CurrencyCode.SelectedValue)
                Catch ex As Exception
                    ' The provider's error is rethrown as the InnerException. Because the
                    ' exception leaves the handler, SettingsSaved is not raised, and settings
                    ' written before the failing call are not rolled back by this code.
                    Throw New ArgumentException("Failed to save component settings", ex)
                End Try
            End With
        End If

        'If you have another control on the page you need to set this to run in sync
        RaiseEvent SettingsSaved(Me._SaveButton, New System.EventArgs)

    End Sub
    ''' <summary>
    ''' Only raises the event; nothing is saved or reset, so the inputs keep whatever the user
    ''' typed.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CancelButton.Click
        Me.EnsureChildControls()

        'If you have another control on the page you need to set this to run in sync
        RaiseEvent SettingsCanceled(Me._CancelButton, New System.EventArgs)
    End Sub

#End Region

#Region " Rendering "
    '######################################
    ' Render Method
    '######################################
    Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)

        ' Render writes the layout itself instead of calling the base. Only the children drawn
        ' explicitly below appear, in this order, whatever their order in Controls.
        output.AddAttribute(HtmlTextWriterAttribute.Cellpadding, "3")
        output.AddAttribute(HtmlTextWriterAttribute.Cellspacing, "0")
        ' Unit.Percentage(100) renders as "100%".
        output.AddAttribute(HtmlTextWriterAttribute.Width, System.Web.UI.WebControls.Unit.Percentage(100R).ToString)
        output.RenderBeginTag(HtmlTextWriterTag.Table) '<table>

        'UserID
        output.RenderBeginTag(HtmlTextWriterTag.Tr) '<tr>
        ' Attributes queued with AddAttribute attach to the next RenderBeginTag, so each cell's
        ' attributes must be added just before its opening td.
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="right" valign="top">
        Me._UserIDLabel.RenderControl(output)
        output.RenderEndTag() '</td>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="left">
        Me._UserID.RenderControl(output)
        output.RenderEndTag() '</td>
        output.RenderEndTag() '</tr>

        'Username
        output.RenderBeginTag(HtmlTextWriterTag.Tr) '<tr>

        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="right" valign="top">
        Me._UsernameLabel.RenderControl(output)
        output.RenderEndTag() '</td>

        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="left">
        Me._Username.RenderControl(output)
        output.RenderEndTag() '</td>
        output.RenderEndTag() '</tr>


        output.RenderBeginTag(HtmlTextWriterTag.Tr) '<tr>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="right" valign="top">
        Me._PasswordLabel.RenderControl(output)
        output.RenderEndTag() '</td>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="left">
        Me._Password.RenderControl(output)
        output.RenderEndTag() '</td>
        output.RenderEndTag() '</tr>

        output.RenderBeginTag(HtmlTextWriterTag.Tr) '<tr>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="right" valign="top">
        Me._ModeLabel.RenderControl(output)
        output.RenderEndTag() '</td>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="left">
        Me._Mode.RenderControl(output)
        output.RenderEndTag() '</td>
        output.RenderEndTag() '</tr>

        output.RenderBeginTag(HtmlTextWriterTag.Tr) '<tr>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="right" valign="top">
        Me._TestURLLabel.RenderControl(output)
        output.RenderEndTag() '</td>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="left">
        Me._TestURL.RenderControl(output)
        output.RenderEndTag() '</td>
        output.RenderEndTag() '</tr>

        output.RenderBeginTag(HtmlTextWriterTag.Tr) '<tr>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="right" valign="top">
        Me._LiveURLLabel.RenderControl(output)
        output.RenderEndTag() '</td>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="left">
        Me._LiveURL.RenderControl(output)
        output.RenderEndTag() '</td>
        output.RenderEndTag() '</tr>

        output.RenderBeginTag(HtmlTextWriterTag.Tr) '<tr>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="right" valign="top">
        Me._OtherURLLabel.RenderControl(output)
        output.RenderEndTag() '</td>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="left">
        Me._OtherURL.RenderControl(output)
        output.RenderEndTag() '</td>
        output.RenderEndTag() '</tr>

        output.RenderBeginTag(HtmlTextWriterTag.Tr) '<tr>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="right" valign="top">
        ' The currency caption is plain text, not a Label, so it gets no FormLabel class and no
        ' property can change it.
        output.Write("Currency Code")
        output.RenderEndTag() '</td>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="left">
        Me._CurrencyCode.RenderControl(output)
        output.RenderEndTag() '</td>
        output.RenderEndTag() '</tr>


        'Cancel / OK Buttons
        output.RenderBeginTag(HtmlTextWriterTag.Tr) '<tr>
        ' Cancel sits in the label column and Save in the input column, so Save lines up under the
        ' inputs.
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="right" valign="top">
        Me._CancelButton.RenderControl(output)
        output.RenderEndTag() '</td>
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td) '<td align="left">
        Me._SaveButton.RenderControl(output)
        output.RenderEndTag() '</td>
        output.RenderEndTag() '</tr>

        ' Closes the table opened at the top. Each RenderBeginTag above has a matching
        ' RenderEndTag, which keeps the nesting balanced.
        output.RenderEndTag() '</table>

    End Sub
#End Region

#Region " Create Child Controls "
    '#############################################################
    ' Create Child Controls
    '#############################################################
    Protected Overrides Sub CreateChildControls()
        ' Clearing first keeps a second run from adding a duplicate set of children.
        Me.Controls.Clear()

        'labels
        Me._UserIDLabel = New System.Web.UI.WebControls.Label
        Me._UserIDLabel.CssClass = "FormLabel"
        Me._UserIDLabel.Text = "UserID"

        Me._UsernameLabel = New System.Web.UI.WebControls.Label
        Me._UsernameLabel.CssClass = "FormLabel"
        Me._UsernameLabel.Text = "Username"

        Me._PasswordLabel = New System.Web.UI.WebControls.Label
        Me._PasswordLabel.CssClass = "FormLabel"
        Me._PasswordLabel.Text = "Password"

        Me._ModeLabel = New System.Web.UI.WebControls.Label
        Me._ModeLabel.CssClass = "FormLabel"
        Me._ModeLabel.Text = "Mode"

        Me._TestURLLabel = New System.Web.UI.WebControls.Label
        Me._TestURLLabel.Text = "Test URL"
        Me._TestURLLabel.CssClass = "FormLabel"

        Me._LiveURLLabel = New System.Web.UI.WebControls.Label
        Me._LiveURLLabel.Text = "Live URL"
        Me._LiveURLLabel.CssClass = "FormLabel"

        Me._OtherURLLabel = New System.Web.UI.WebControls.Label
        Me._OtherURLLabel.Text = "Other URL"
        Me._OtherURLLabel.CssClass = "FormLabel"

        'Text Box
        Me._UserID = New TextBox
        Me._UserID.CssClass = "FormInput"
        ' Fixed IDs give each input a stable name within this control, so posted values map back
        ' to the same box on postback.
        Me._UserID.ID = "UserID"

        Me._Username = New TextBox
        Me._Username.CssClass = "FormInput"
        Me._Username.ID = "Username"

        Me._Password = New TextBox
        Me._Password.CssClass = "FormInput"
        Me._Password.ID = "Password"


        Me._Mode = New DropDownList
        ' Item values "0" and "1" are what the settings store for Mode and what Populate matches
        ' against.
        Me._Mode.Items.Add(New ListItem("Test Mode", "0"))
        Me._Mode.Items.Add(New ListItem("Live Mode", "1"))
        Me._Mode.ID = "Mode"

        Me._TestURL = New TextBox
        Me._TestURL.CssClass = "FormInput"
        Me._TestURL.ID = "TestURL"

        Me._LiveURL = New TextBox
        Me._LiveURL.CssClass = "FormInput"
        Me._LiveURL.ID = "LiveURL"


        Me._OtherURL = New TextBox
        Me._OtherURL.CssClass = "FormInput"
        Me._OtherURL.ID = "OtherURL"


        Me._SaveButton = New Button
        Me._SaveButton.ID = "SaveButton"
        Me._SaveButton.Text = "Save Settings"

        ' Cancel Button
        Me._CancelButton = New Button
        Me._CancelButton.ID = "CancelButton"
        Me._CancelButton.Text = "Cancel"

        Me._CurrencyCode = New DropDownList
        Me._CurrencyCode.ID = "CurrencyCode"
        Me._CurrencyCode.Items.Clear()

        ' Items.Add with a string sets both text and value to the code, so SelectedValue yields
        ' the code itself.
        Me._CurrencyCode.Items.Add("AUD")
        Me._CurrencyCode.Items.Add("CAD")
        Me._CurrencyCode.Items.Add("EUR")
        Me._CurrencyCode.Items.Add("GBP")
        Me._CurrencyCode.Items.Add("HKD")
        Me._CurrencyCode.Items.Add("ILS")
        Me._CurrencyCode.Items.Add("JPY")
        Me._CurrencyCode.Items.Add("MXN")
        Me._CurrencyCode.Items.Add("USD")

        'Add the controls to the controls collection of the composite control
        Me.Controls.Add(Me._UserIDLabel)
        ' The order here only affects the Controls collection, not the page layout, which Render
        ' decides.
        Me.Controls.Add(Me._UsernameLabel)
        Me.Controls.Add(Me._PasswordLabel)
        Me.Controls.Add(Me._ModeLabel)
        Me.Controls.Add(Me._UserID)
        Me.Controls.Add(Me._Username)
        Me.Controls.Add(Me._Password)
        Me.Controls.Add(Me._Mode)
        Me.Controls.Add(Me._SaveButton)
        Me.Controls.Add(Me._CancelButton)
        Me.Controls.Add(Me._TestURLLabel)
        Me.Controls.Add(Me._TestURL)
        Me.Controls.Add(Me._LiveURLLabel)
        Me.Controls.Add(Me._LiveURL)
        Me.Controls.Add(Me._OtherURLLabel)
        Me.Controls.Add(Me._OtherURL)
        Me.Controls.Add(Me._CurrencyCode)
    End Sub
    Public Overrides ReadOnly Property Controls() As System.Web.UI.ControlCollection
        Get
            ' Forcing creation here means any caller that reads Controls finds the full set of
            ' children already built.
            Me.EnsureChildControls()
            Return MyBase.Controls
        End Get

    End Property
#End Region

End Class
