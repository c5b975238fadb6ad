''' <summary>
''' Does the designer's part for the SharePoint connection manager: opens its editor on a stored connection,
''' acts as the user does and reads what the connection manager now holds.
''' </summary>
Public Class SharePointConnectionEditorTests

    <Fact>
    Public Sub EditorThatCannotLoadAStoredSettingLeavesTheStoredSettingsAsTheyWere()
        Dim package As New Package()
        Dim manager = package.Connections.Add(GetType(ZENMEFEN.TaskFactory.SharepointConnectionManager.SharepointConnectionManager).AssemblyQualifiedName)
        manager.Properties("Username").SetValue(manager, "ann")
        manager.Properties("ServerURL").SetValue(manager, "https://sp.example.org")
        manager.Properties("ProxyUserName").SetValue(manager, "bob")
        ' A proxy host that was never set: the editor cannot show it as text.
        manager.Properties("ProxyHost").SetValue(manager, Nothing)
        Dim editor As New ZENMEFEN.TaskFactory.SharepointConnectionManager.UI.SharepointConnectionManagerUI()
        editor.Initialize(manager, Nothing)
        Dim messages As String = Nothing

        EditorTests.Run(Function() editor.Edit(Nothing, package.Connections, Nothing),
            Sub(form)
                ' The server address is the one field that the dialog requires.
                EditorTests.Find(Of Control)(form, "ServerURLTextbox").Text = "https://other.example.org"
                EditorTests.Find(Of Button)(form, "OkButton").PerformClick()
            End Sub, messages, GetType(ZENMEFEN.TaskFactory.SharepointConnectionManager.UI.SharePointConnectionForm))

        Assert.Equal("bob", manager.Properties("ProxyUserName").GetValue(manager))
        Assert.Equal("https://sp.example.org", manager.Properties("ServerURL").GetValue(manager))
    End Sub

End Class
