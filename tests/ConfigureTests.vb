Imports TorriTra.CC.ConcordEFSNet
Imports TorriTra.CC.WorldPay

Public Class ConfigureTests
    <Fact>
    Public Sub BothProcessorsHandTheStoresSettingsToTheirEditorAndRefuseNothing()
        ' Each processor gets its own settings store that holds only Username. The test expects
        ' three things: Configure with a store returns True, the editor reached through
        ' processor.Editor shows the stored value after Populate, and Configure with Nothing
        ' returns False.
        For Each processor As TorriTraPlugin In {New ConcordEFSNetProcessor, New LocalProcessor}
            Dim settingsStore As New ConfigurationProvider
            settingsStore.SaveSetting(processor.ComponentID, "Username", "user-in-store")
            Assert.True(processor.Configure(Nothing, settingsStore))
            Assert.True(processor.Editor.Populate())
            Assert.Contains("value=""user-in-store""", Rendered(processor.Editor))
            Assert.False(processor.Configure(Nothing, Nothing))
        Next
    End Sub
End Class
