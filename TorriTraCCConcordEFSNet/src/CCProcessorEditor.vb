' Edits one payment-processor plugin's stored settings: a username, a password, a test or live
' mode and two URLs. The host first calls Configure to hand over a configuration provider and then
' Populate, which fills the inputs from that provider's settings for ComponentID. The save button
' writes every field back under the same ComponentID and raises SettingsSaved, while cancel only
' raises SettingsCanceled. Child controls are built lazily, and the appearance properties and the
' Controls collection call EnsureChildControls before touching them. Render lays out the labels,
' inputs and buttons as a two-column table.
Imports TorriTra.BVC.Interfaces
Imports TorriTra.WebControls
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel

''' <summary>
''' The appearance properties below hold no fields of their own; each reads and writes the Text of a
''' child control, so the starting text is whatever CreateChildControls assigns until a property is
''' set.
''' </summary>
<ToolboxData("<{0}:CCProcessorEditor runat=server></{0}:CCProcessorEditor>"), DefaultProperty("UsernameLabel")> _
Public Class CCProcessorEditor
    Inherits TorriTra.WebControls.CompositeControl
    Implements ITorriTraPluginEditor

    ''' <summary>
    ''' This id keys every GetAllSettings and SaveSetting call. It is kept in ViewState so that the
    ''' save handler on a postback writes to the same component that Populate loaded.
    ''' </summary>
    Public Property ComponentID() As String Implements ITorriTraPluginEditor.ComponentID
        Get
            ' An unset entry yields an empty string rather than Nothing, so callers can always
            ' pass the value straight to the provider.
            If Not ViewState("ComponentID") Is Nothing Then
                Return DirectCast(ViewState("ComponentID"), String)
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("ComponentID") = Value
        End Set
    End Property

#Region "Appearance properties"
    <BindableAttribute(True), CategoryAttribute("Appearance"), DefaultValue("Username"), Description("Label to display next to the username input field")> _
    Public Property UsernameLabel() As String
        Get
            ' EnsureChildControls makes the label exist even when the property is read or set
            ' before the control tree is built, for example from markup attributes. Each property
            ' in this region follows the same pattern.
            EnsureChildControls()
            Return _UsernameLabel.Text
        End Get
        Set(ByVal Value As String)
            EnsureChildControls()
            _UsernameLabel.Text = Value
        End Set
    End Property

    <BindableAttribute(True), CategoryAttribute("Appearance"), DefaultValue("Password"), Description("Label to display next to the password input field")> _
    Public Property PasswordLabel() As String
        Get
            EnsureChildControls()
            Return _PasswordLabel.Text
        End Get
        Set(ByVal Value As String)
            EnsureChildControls()
            _PasswordLabel.Text = Value
        End Set
    End Property

    <BindableAttribute(True), CategoryAttribute("Appearance"), DefaultValue("Mode"), Description("Label to display next to the mode input field")> _
    Public Property ModeLabel() As String
        Get
            EnsureChildControls()
            Return _ModeLabel.Text
        End Get
        Set(ByVal Value As String)
            EnsureChildControls()
            _ModeLabel.Text = Value
        End Set
    End Property

    <BindableAttribute(True), CategoryAttribute("Appearance"), DefaultValue("Save Settings"), Description("Text to display on the save button")> _
    Public Property SaveButtonText() As String
        Get
            EnsureChildControls()
            Return _SaveButton.Text
        End Get
        Set(ByVal Value As String)
            EnsureChildControls()
            _SaveButton.Text = Value
        End Set
    End Property

    <BindableAttribute(True), CategoryAttribute("Appearance"), DefaultValue("Cancel"), Description("Text to display on the cancel button")> _
    Public Property CancelButtonText() As String
        Get
            EnsureChildControls()
            Return _CancelButton.Text
        End Get
        Set(ByVal Value As String)
            EnsureChildControls()
            _CancelButton.Text = Value
        End Set
    End Property

    <BindableAttribute(True), CategoryAttribute("Appearance"), DefaultValue("Test URL"), Description("Label for the test URL")> _
    Public Property TestURLLabel() As String
        Get
            EnsureChildControls()
            Return _TestURLLabel.Text
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _TestURLLabel.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the label properties, this is an editable value that the save button persists. A
    ''' value set here is replaced by Populate whenever the stored settings hold a non-null TestURL.
    ''' </summary>
    <BindableAttribute(True), CategoryAttribute("Appearance"), DefaultValue("http://"), Description("Test URL")> _
    Public Property TestURL() As String
        Get
            EnsureChildControls()
            Return _TestURL.Text
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _TestURL.Text = value
        End Set
    End Property

    <BindableAttribute(True), CategoryAttribute("Appearance"), DefaultValue("Live URL"), Description("Label for the live URL")> _
    Public Property LiveURLLabel() As String
        Get
            EnsureChildControls()
            Return _LiveURLLabel.Text
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _LiveURLLabel.Text = value
        End Set
    End Property

    <BindableAttribute(True), CategoryAttribute("Appearance"), DefaultValue("http://"), Description("Live URL for the Processor")> _
    Public Property LiveURL() As String
        Get
            EnsureChildControls()
            Return _LiveURL.Text
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _LiveURL.Text = value
        End Set
    End Property

#End Region

#Region "ITorriTraPluginEditor"
    ''' <summary>
    ''' This field is set only by Configure and is not in ViewState, so the host must configure the
    ''' control again on each request, before the save click is handled, or nothing is saved.
    ''' </summary>
    Private _ConfigurationProvider As IConfigurationProvider

    ''' <summary>
    ''' Passing Nothing returns False and leaves any earlier provider in place. Otherwise the
    ''' provider is stored and True is returned.
    ''' </summary>
    Public Function Configure(ByVal context As IConfigurationProvider) As Boolean Implements ITorriTraPluginEditor.Configure
        If context Is Nothing Then Return False
        _ConfigurationProvider = context
        Return True
    End Function

    ''' <summary>
    ''' Each key is copied only when it is present and non-null, so missing settings leave the
    ''' current control values untouched. The method returns True even when there is no provider or
    ''' no settings. Any exception is swallowed and gives False, and fields filled before the
    ''' failure keep their new values.
    ''' </summary>
    Public Function Populate() As Boolean Implements ITorriTraPluginEditor.Populate
        Try
            ' Populate writes into child controls, so they must exist before any assignment.
            EnsureChildControls()
            If Not (_ConfigurationProvider Is Nothing) Then
                Dim settings As Hashtable = _ConfigurationProvider.GetAllSettings(ComponentID)
                If Not (settings Is Nothing) Then
                    If settings.Contains("Username") = True Then
                        If Not (settings("Username") Is Nothing) Then
                            _Username.Text = CType(settings("Username"), String)
                        End If
                    End If
                    If settings.Contains("Password") = True Then
                        If Not (settings("Password") Is Nothing) Then
                            _Password.Text = CType(settings("Password"), String)
                        End If
                    End If
                    If settings.Contains("Mode") = True Then
                        If Not (settings("Mode") Is Nothing) Then
                            ' The selection is cleared first so that only the stored mode ends up
                            ' selected. For example, a stored "1" selects Live Mode. When no item
                            ' value matches, nothing is selected, and the drop-down then falls
                            ' back to its first item, Test Mode.
                            _Mode.ClearSelection()
                            Dim index As Integer
                            For index = 0 To _Mode.Items.Count - 1
                                If _Mode.Items(index).Value = settings("Mode") Then
                                    _Mode.Items(index).Selected = True
                                End If
                            Next index
                        End If
                    End If
                    If settings.Contains("TestURL") = True Then
                        If Not (settings("TestURL") Is Nothing) Then
                            _TestURL.Text = CType(settings("TestURL"), String)
                        End If
                    End If
                    If settings.Contains("LiveURL") = True Then
                        If Not (settings("LiveURL") Is Nothing) Then
                            _LiveURL.Text = CType(settings("LiveURL"), String)
                        End If
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' All five fields are written on every save, including empty text, so clearing a box stores an
    ''' empty setting. Mode is saved as the selected item's value, "0" or "1".
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _SaveButton.Click
        EnsureChildControls()
        ' Without a provider, nothing is saved but SettingsSaved is still raised below.
        If Not (_ConfigurationProvider Is Nothing) Then
            With _ConfigurationProvider
                Try
                    .SaveSetting(ComponentID, "Username", _Username.Text)
                    .SaveSetting(ComponentID, "Password", _Password.Text)
                    .SaveSetting(ComponentID, "Mode", _Mode.SelectedValue)
                    .SaveSetting(ComponentID, "TestURL", _TestURL.Text)
                    .SaveSetting(ComponentID, "LiveURL", _LiveURL.Text)
                Catch ex As Exception
                    ' Any provider failure is rethrown as ArgumentException with the original as
                    ' its inner exception. Because this leaves the handler, SettingsSaved is not
                    ' raised for a failed save, and settings written before the failing call stay
                    ' saved.
                    Throw New ArgumentException("Failed to save component settings", ex)
                End Try
            End With
        End If
        ' The sender is the save button rather than this editor.
        RaiseEvent SettingsSaved(_SaveButton, New EventArgs)
    End Sub

    ''' <summary>
    ''' Cancel neither reloads nor clears the inputs. It only notifies the host, which decides what
    ''' to do next.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _CancelButton.Click
        EnsureChildControls()
        RaiseEvent SettingsCanceled(_CancelButton, New EventArgs)
    End Sub

    Public Event SettingsSaved(ByVal sender As Object, ByVal e As System.EventArgs) Implements ITorriTraPluginEditor.SettingsSaved

    Public Event SettingsCanceled(ByVal sender As Object, ByVal e As System.EventArgs) Implements ITorriTraPluginEditor.SettingsCanceled

#End Region

    ''' <summary>
    ''' This override writes the markup itself instead of rendering the Controls collection in
    ''' order, so a child only appears if it is rendered explicitly here. Attributes added with
    ''' AddAttribute attach to the next RenderBeginTag, so each align and valign pair must come
    ''' directly before its cell's tag.
    ''' </summary>
    Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
        output.AddAttribute(HtmlTextWriterAttribute.Cellpadding, "3")
        output.AddAttribute(HtmlTextWriterAttribute.Cellspacing, "0")
        output.AddAttribute(HtmlTextWriterAttribute.Width, Unit.Percentage(100).ToString)
        ' The table spans the full width of its container, with a right-aligned label cell and a
        ' left-aligned input cell in each row.
        output.RenderBeginTag(HtmlTextWriterTag.Table)
        'Username Field
        output.RenderBeginTag(HtmlTextWriterTag.Tr)
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td)
        _UsernameLabel.RenderControl(output)
        output.RenderEndTag() 'td
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td)
        _Username.RenderControl(output)
        output.RenderEndTag() 'td
        output.RenderEndTag() 'tr
        'Password Field
        output.RenderBeginTag(HtmlTextWriterTag.Tr)
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td)
        _PasswordLabel.RenderControl(output)
        output.RenderEndTag() 'td
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td)
        _Password.RenderControl(output)
        output.RenderEndTag() 'td
        output.RenderEndTag() 'tr
        'Mode Field
        output.RenderBeginTag(HtmlTextWriterTag.Tr)
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td)
        _ModeLabel.RenderControl(output)
        output.RenderEndTag() 'td
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td)
        _Mode.RenderControl(output)
        output.RenderEndTag() 'td
        output.RenderEndTag() 'tr
        'TestURL Field
        output.RenderBeginTag(HtmlTextWriterTag.Tr)
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td)
        _TestURLLabel.RenderControl(output)
        output.RenderEndTag() 'td
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td)
        _TestURL.RenderControl(output)
        output.RenderEndTag() 'td
        output.RenderEndTag() 'tr
        'LiveURL Field
        output.RenderBeginTag(HtmlTextWriterTag.Tr)
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td)
        _LiveURLLabel.RenderControl(output)
        output.RenderEndTag() 'td
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td)
        _LiveURL.RenderControl(output)
        output.RenderEndTag() 'td
        output.RenderEndTag() 'tr
        'Save and Cancel Buttons
        output.RenderBeginTag(HtmlTextWriterTag.Tr)
        ' In the button row, Cancel sits in the right-aligned left cell and Save in the
        ' left-aligned right cell, so the two buttons meet at the column boundary.
        output.AddAttribute(HtmlTextWriterAttribute.Align, "right")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td)
        _CancelButton.RenderControl(output)
        output.RenderEndTag() 'td
        output.AddAttribute(HtmlTextWriterAttribute.Align, "left")
        output.AddAttribute(HtmlTextWriterAttribute.Valign, "top")
        output.RenderBeginTag(HtmlTextWriterTag.Td)
        _SaveButton.RenderControl(output)
        output.RenderEndTag() 'td
        output.RenderEndTag() 'tr
        output.RenderEndTag() 'table
    End Sub

    ''' <summary>
    ''' These fields are declared WithEvents so that the Handles clauses on the click handlers
    ''' attach whenever CreateChildControls assigns new button instances.
    ''' </summary>
    Private WithEvents _Username As TextBox
    Private WithEvents _Password As TextBox
    Private WithEvents _Mode As DropDownList
    Private WithEvents _TestURL As TextBox
    Private WithEvents _LiveURL As TextBox
    Private WithEvents _SaveButton As Button
    Private WithEvents _CancelButton As Button

    ''' <summary>
    ''' Labels raise no events, so they are plain fields.
    ''' </summary>
    Private _UsernameLabel As Label
    Private _PasswordLabel As Label
    Private _ModeLabel As Label
    Private _TestURLLabel As Label
    Private _LiveURLLabel As Label


    ''' <summary>
    ''' Controls.Clear runs first so that a rebuild does not leave duplicate children. The fixed IDs
    ''' let posted values and button clicks map back to the same controls on a postback, which the
    ''' save and cancel handlers depend on.
    ''' </summary>
    Protected Overrides Sub CreateChildControls()
        Controls.Clear()
        _UsernameLabel = New Label
        _UsernameLabel.CssClass = "FormLabel"
        ' This starting text differs from the property's DefaultValue attribute, and this
        ' assignment is what the page shows unless UsernameLabel is set.
        _UsernameLabel.Text = "StoreID"
        _PasswordLabel = New Label
        _PasswordLabel.CssClass = "FormLabel"
        _PasswordLabel.Text = "Store Key"
        _ModeLabel = New Label
        _ModeLabel.CssClass = "FormLabel"
        _ModeLabel.Text = "Mode"
        _TestURLLabel = New Label
        _TestURLLabel.Text = "Test URL"
        _TestURLLabel.CssClass = "FormLabel"
        _LiveURLLabel = New Label
        _LiveURLLabel.Text = "Live URL"
        _LiveURLLabel.CssClass = "FormLabel"
        _Username = New TextBox
        _Username.CssClass = "FormInput"
        _Username.ID = "Username"
        _Password = New TextBox
        _Password.CssClass = "FormInput"
        _Password.ID = "Password"
        _Mode = New DropDownList
        ' The item values "0" for test and "1" for live are the strings the save handler stores
        ' and Populate matches against.
        _Mode.Items.Add(New ListItem("Test Mode", "0"))
        _Mode.Items.Add(New ListItem("Live Mode", "1"))
        _Mode.ID = "Mode"
        _TestURL = New TextBox
        _TestURL.CssClass = "FormInput"
        _TestURL.ID = "TestURL"
        _LiveURL = New TextBox
        _LiveURL.CssClass = "FormInput"
        _LiveURL.ID = "LiveURL"
        _SaveButton = New Button
        _SaveButton.ID = "SaveButton"
        _SaveButton.Text = "Save Settings"
        _CancelButton = New Button
        _CancelButton.ID = "CancelButton"
        _CancelButton.Text = "Cancel"

        ' The order in which children are added does not affect layout, because Render places each
        ' control by its field.
        Controls.Add(_UsernameLabel)
        Controls.Add(_PasswordLabel)
        Controls.Add(_ModeLabel)
        Controls.Add(_Username)
        Controls.Add(_Password)
        Controls.Add(_Mode)
        Controls.Add(_SaveButton)
        Controls.Add(_CancelButton)
        Controls.Add(_TestURLLabel)
        Controls.Add(_TestURL)
        Controls.Add(_LiveURLLabel)
        Controls.Add(_LiveURL)
    End Sub

    ''' <summary>
    ''' Overriding Controls makes any outside code that walks or searches the children build them
    ''' first instead of seeing an empty collection.
    ''' </summary>
    Public Overrides ReadOnly Property Controls() As System.Web.UI.ControlCollection
        Get
            EnsureChildControls()
            Return MyBase.Controls
        End Get
    End Property

End Class
