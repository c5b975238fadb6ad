''' <summary>
''' Does the designer's part for the Email Source component and the Email Source Delete Message task: opens
''' each editor over a package that holds an IMAP mail connection, acts as the user does and reads what the
''' component or task now holds.
''' </summary>
Public Class EmailSourceEditorTests

    ''' <summary>A package with one IMAP mail connection named "Mail".</summary>
    Private Shared Function PackageWithMailConnection() As Package
        Dim package As New Package()
        Dim mail = package.Connections.Add("EmailConnectionManager")
        mail.Name = "Mail"
        DirectCast(mail.InnerObject, ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager).MailAccountType = ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum.IMAP__For_Reading_Emails
        Return package
    End Function

    ''' <summary>Picks an item in the drop-down list of a combo box, as a click of the user does.</summary>
    Private Shared Sub PickInList(ByVal edit As DevExpress.XtraEditors.ComboBoxEdit, ByVal item As String)
        Dim list = edit.Controls.OfType(Of ComboBox)().Single()
        list.SelectedIndex = list.Items.IndexOf(item)
    End Sub

    <Fact>
    Public Sub EmailSourceEditorShowsTheSavedConnectionAndSavesItAgain()
        Dim package = PackageWithMailConnection()
        Dim mail = package.Connections("Mail")
        Dim pipe As New MainPipeClass()
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.ComponentClassID = GetType(ZENMEFEN.TaskFactory.EmailSource.EmailSourceAdapter).AssemblyQualifiedName
        component.Instantiate().ProvideComponentProperties()
        component.RuntimeConnectionCollection("EmailConnection").ConnectionManagerID = mail.ID
        Dim editor As New ZENMEFEN.TaskFactory.EmailSource.UI.EmailSourceUI()
        editor.Initialize(component, New EditorTests.Services(package))
        Dim messages As String = Nothing
        Dim shown As Object = Nothing

        Dim saved = EditorTests.Run(Function() editor.Edit(Nothing, package.Variables, package.Connections),
            Sub(form)
                shown = EditorTests.Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "EmailConnectionManagerComboBox").SelectedItem
                EditorTests.Find(Of Button)(form, "SaveButton").PerformClick()
            End Sub, messages)

        Assert.Equal("Mail", shown)
        Assert.True(saved, messages)
        Assert.Equal(mail.ID, component.RuntimeConnectionCollection("EmailConnection").ConnectionManagerID)
    End Sub

    <Fact>
    Public Sub DeleteMessageEditorCreatesTheMessageIdsVariableInTheTaskAndSavesIt()
        Dim package = PackageWithMailConnection()
        Dim host = DirectCast(package.Executables.Add(GetType(ZENMEFEN.TaskFactory.EmailSourceDeleteMessageTask.EmailSourceDeleteMessageTask).AssemblyQualifiedName), TaskHost)
        Dim editor As New ZENMEFEN.TaskFactory.EmailSourceDeleteMessageTask.UI.EmailSourceDeleteMessageTaskUI()
        editor.Initialize(host, New EditorTests.Services(package))
        Dim messages As String = Nothing

        Dim saved = EditorTests.RunForm(DirectCast(editor.GetView(), Form),
            Sub(form)
                EditorTests.Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "EmailConnectionManagerComboBox").SelectedItem = "Mail"
                ' Picked in the list as the user does, the create entry creates the variable and selects it.
                PickInList(EditorTests.Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "MessageIdsVariableComboBox"), "<Create New Variable...>")
                EditorTests.Find(Of Button)(form, "OKButton").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.True(host.Variables.Contains("Messages"), messages)
        Assert.Equal("Mail", host.Properties("MailConnection").GetValue(host))
        Assert.Equal("User::Messages", host.Properties("MessageIDsVariable").GetValue(host))
    End Sub

End Class
