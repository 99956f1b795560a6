Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports TorriTra.CC.ConcordEFSNet
Imports TorriTra.CC.WorldPay

''' <summary>
''' Both editors as the store reaches them: processor.Editor after Configure, its fields filled
''' and its buttons clicked as a postback would.
''' </summary>
Public Class EditorTests
    ''' <summary>
    ''' xUnit creates a new instance of the test class for each test. Each test therefore starts
    ''' with an empty settings store and event list, although both processors in a test share them.
    ''' </summary>
    Private ReadOnly settingsStore As New ConfigurationProvider
    Private ReadOnly events As New List(Of String)

    ''' <summary>
    ''' Configure must come first, because it hands the editor the settings store. The handlers cast
    ''' the sender to Button, so they record which button raised the event. A non-Button sender
    ''' would throw InvalidCastException inside the handler.
    ''' </summary>
    Private Function Editor(ByVal processor As TorriTraPlugin) As ITorriTraPluginEditor
        processor.Configure(Nothing, settingsStore)
        AddHandler processor.Editor.SettingsSaved, Sub(sender, e) events.Add("saved by " & CType(sender, Button).ID)
        AddHandler processor.Editor.SettingsCanceled, Sub(sender, e) events.Add("canceled by " & CType(sender, Button).ID)
        Return processor.Editor
    End Function

    ''' <summary>
    ''' List controls, such as the Mode and CurrencyCode dropdowns, take the text as SelectedValue;
    ''' a value that is not in the list throws. Every other ID is treated as a TextBox. An ID that
    ''' FindControl does not find gives Nothing, and setting Text then throws
    ''' NullReferenceException.
    ''' </summary>
    Private Shared Sub Type(ByVal editor As ITorriTraPluginEditor, ByVal id As String, ByVal text As String)
        Dim field As Control = CType(editor, Control).FindControl(id)
        If TypeOf field Is ListControl Then CType(field, ListControl).SelectedValue = text Else CType(field, TextBox).Text = text
    End Sub

    ''' <summary>
    ''' This raises the control's postback event directly, as the page does for a posted click. The
    ''' control must implement IPostBackEventHandler, as Button does, or the cast throws.
    ''' </summary>
    Private Shared Sub Click(ByVal editor As ITorriTraPluginEditor, ByVal id As String)
        CType(CType(editor, Control).FindControl(id), IPostBackEventHandler).RaisePostBackEvent("")
    End Sub

    ''' <summary>
    ''' Both components get every shared setting, and WorldPay also gets UserID, OtherURL and
    ''' CurrencyCode. The rendered HTML must carry each stored value as an input's value attribute,
    ''' and Mode "1" and GBP must be the selected options.
    ''' </summary>
    <Fact>
    Public Sub PopulateShowsTheStoredSettings()
        Dim concord As New ConcordEFSNetProcessor
        Dim worldPay As New LocalProcessor
        For Each setting As String In {"Username", "Password", "TestURL", "LiveURL"}
            settingsStore.SaveSetting(concord.ComponentID, setting, "concord-" & setting)
            settingsStore.SaveSetting(worldPay.ComponentID, setting, "worldpay-" & setting)
        Next
        settingsStore.SaveSetting(concord.ComponentID, "Mode", "1")
        settingsStore.SaveSetting(worldPay.ComponentID, "Mode", "1")
        settingsStore.SaveSetting(worldPay.ComponentID, "UserID", "worldpay-UserID")
        settingsStore.SaveSetting(worldPay.ComponentID, "OtherURL", "worldpay-OtherURL")
        settingsStore.SaveSetting(worldPay.ComponentID, "CurrencyCode", "GBP")

        ' Editor configures each processor before Populate, so Populate can read from the store it
        ' was handed.
        For Each processor As TorriTraPlugin In {concord, worldPay}
            Assert.True(Editor(processor).Populate())
        Next
        Dim concordHtml As String = Rendered(concord.Editor)
        For Each setting As String In {"Username", "Password", "TestURL", "LiveURL"}
            Assert.Contains("value=""concord-" & setting & """", concordHtml)
        Next
        Assert.Matches("<option selected=""selected"" value=""1"">Live Mode", concordHtml)
        Dim worldPayHtml As String = Rendered(worldPay.Editor)
        For Each setting As String In {"UserID", "Username", "Password", "TestURL", "LiveURL", "OtherURL"}
            Assert.Contains("value=""worldpay-" & setting & """", worldPayHtml)
        Next
        Assert.Matches("<option selected=""selected"" value=""1"">Live Mode", worldPayHtml)
        Assert.Matches("<option selected=""selected"" value=""GBP"">GBP", worldPayHtml)
    End Sub

    ''' <summary>
    ''' XYZ is not among the editor's currencies. Populate must still succeed and show the other
    ''' settings, with XYZ appearing nowhere in the HTML, so no such option is added or selected.
    ''' </summary>
    <Fact>
    Public Sub WorldPayEditorSelectsNoCurrencyForOneNotInItsList()
        Dim worldPay As New LocalProcessor
        settingsStore.SaveSetting(worldPay.ComponentID, "Username", "kept-user")
        settingsStore.SaveSetting(worldPay.ComponentID, "CurrencyCode", "XYZ")
        Assert.True(Editor(worldPay).Populate())
        Dim html As String = Rendered(worldPay.Editor)
        Assert.Contains("value=""kept-user""", html)
        Assert.DoesNotContain("XYZ", html)
    End Sub

    ''' <summary>
    ''' Values are typed into the fields, then SaveButton is clicked, and the settings are read back
    ''' from the store under each processor's own component ID.
    ''' </summary>
    <Fact>
    Public Sub SaveStoresEveryFieldUnderTheProcessorsComponentID()
        Dim concord As New ConcordEFSNetProcessor
        Dim concordEditor As ITorriTraPluginEditor = Editor(concord)
        For Each field As String In {"Username", "Password", "TestURL", "LiveURL"}
            Type(concordEditor, field, "typed-" & field)
        Next
        Type(concordEditor, "Mode", "1")
        Click(concordEditor, "SaveButton")
        Dim saved As Hashtable = settingsStore.GetAllSettings(concord.ComponentID)
        For Each field As String In {"Username", "Password", "TestURL", "LiveURL"}
            Assert.Equal("typed-" & field, saved(field))
        Next
        Assert.Equal("1", saved("Mode"))

        ' The second processor saves into the same store, so its values must stay apart from
        ' Concord's under its own component ID.
        Dim worldPay As New LocalProcessor
        Dim worldPayEditor As ITorriTraPluginEditor = Editor(worldPay)
        For Each field As String In {"UserID", "Username", "Password", "TestURL", "LiveURL", "OtherURL"}
            Type(worldPayEditor, field, "typed-" & field)
        Next
        Type(worldPayEditor, "CurrencyCode", "EUR")
        Click(worldPayEditor, "SaveButton")
        saved = settingsStore.GetAllSettings(worldPay.ComponentID)
        For Each field As String In {"UserID", "Username", "Password", "TestURL", "LiveURL", "OtherURL"}
            Assert.Equal("typed-" & field, saved(field))
        Next
        ' Mode was never typed for WorldPay, so "0" is what its Mode list saves when left
        ' unchanged.
        Assert.Equal("0", saved("Mode"))
        Assert.Equal("EUR", saved("CurrencyCode"))
        ' One SaveButton event per editor, in order, because both editors add to the same events
        ' list.
        Assert.Equal({"saved by SaveButton", "saved by SaveButton"}, events)
    End Sub

    ''' <summary>
    ''' Cancel after typing must leave the store with no settings. GetAllSettings returns a new
    ''' empty Hashtable for a component that has none, so Count is 0.
    ''' </summary>
    <Fact>
    Public Sub CancelStoresNothing()
        For Each processor As TorriTraPlugin In {New ConcordEFSNetProcessor, New LocalProcessor}
            Dim processorEditor As ITorriTraPluginEditor = Editor(processor)
            Type(processorEditor, "Username", "typed-but-canceled")
            Click(processorEditor, "CancelButton")
            Assert.Equal(0, settingsStore.GetAllSettings(processor.ComponentID).Count)
        Next
        Assert.Equal({"canceled by CancelButton", "canceled by CancelButton"}, events)
    End Sub
End Class
