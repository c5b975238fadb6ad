''' <summary>
''' The Placeholder Source, Placeholder Transform, XML Destination and SFTP editors, opened as the designer opens
''' them: what they save back, or refuse to save, after the user's part.
''' </summary>
Public Class PlaceholderXmlSftpEditorTests

    ''' <summary>A Placeholder Source holding one output column, "Amount".</summary>
    Private Shared Function PlaceholderSourceWithOneColumn() As IDTSComponentMetaData100
        Dim component = EditorTests.AddComponent(GetType(ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource))
        Dim amount = component.OutputCollection(0).OutputColumnCollection.New()
        amount.Name = "Amount"
        amount.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4, 0, 0, 0, 0)
        Return component
    End Function

    <Fact>
    Public Sub PlaceholderSourceEditorKeepsTheIdOfAnUnchangedOutputColumn()
        Dim component = PlaceholderSourceWithOneColumn()
        Dim before = component.OutputCollection(0).OutputColumnCollection(0).ID
        Dim editor = EditorTests.EditorFor(GetType(ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource))
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = EditorTests.RunEditor(editor,
            Sub(form) EditorTests.Find(Of Button)(form, "btnOK").PerformClick(), messages)

        Assert.True(saved, messages)
        ' Downstream components map the column by its ID (and lineage), so OK without changes must keep it.
        Dim columns = component.OutputCollection(0).OutputColumnCollection
        Assert.Equal(1, columns.Count)
        Assert.Equal(before, columns(0).ID)
        Assert.Equal("Amount", columns(0).Name)
    End Sub

    <Fact>
    Public Sub PlaceholderSourceEditorKeepsTheOutputColumnsWhenTheStoredRowCountIsOutOfRange()
        Dim component = PlaceholderSourceWithOneColumn()
        ' A row count below the editor's lowest value makes loading it fail.
        component.CustomPropertyCollection("TotalRows").Value = -1
        Dim editor = EditorTests.EditorFor(GetType(ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource))
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = EditorTests.RunEditor(editor,
            Sub(form) EditorTests.Find(Of Button)(form, "btnOK").PerformClick(), messages)

        Assert.True(saved, messages)
        Assert.Equal("Amount", component.OutputCollection(0).OutputColumnCollection.Cast(Of IDTSOutputColumn100)().Single().Name)
    End Sub

    <Fact>
    Public Sub PlaceholderTransformEditorReportsNoEditWhenCancelled()
        Dim component = EditorTests.AddComponent(GetType(ZENMEFEN.TaskFactory.PlaceholderTransform.PlaceholderTransform))
        Dim editor = EditorTests.EditorFor(GetType(ZENMEFEN.TaskFactory.PlaceholderTransform.PlaceholderTransform))
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim edited = EditorTests.RunEditor(editor,
            Sub(form) EditorTests.Find(Of Button)(form, "CancelButton").PerformClick(), messages)

        Assert.False(edited, messages)
    End Sub

    <Fact>
    Public Sub XmlDestinationEditorMovesAColumnDownPastAGapInTheOrder()
        Dim package As New Package()
        Dim output = package.Connections.Add("FILE")
        output.Name = "Output.xml"
        Dim pipe As New MainPipeClass()
        Dim upstream = pipe.ComponentMetaDataCollection.New().OutputCollection.New()
        For Each name In {"Id", "Name", "City"}
            Dim column = upstream.OutputColumnCollection.New()
            column.Name = name
            column.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 50, 0, 0, 0)
        Next
        Dim componentType = GetType(ZENMEFEN.TaskFactory.XMLDestination.XmlDestination)
        Dim component = EditorTests.AddComponent(componentType, pipe)
        pipe.PathCollection.New().AttachPathAndPropagateNotifications(upstream, component.InputCollection(0))
        component.RuntimeConnectionCollection("ConnectionManager").ConnectionManagerID = output.ID
        ' The orders saved before an upstream column between them was removed: 1, 3 and 5.
        Dim ids = upstream.OutputColumnCollection.Cast(Of IDTSOutputColumn100)().Select(Function(c) c.LineageID).ToList()
        component.CustomPropertyCollection("ColumnOrder").Value = String.Format("<rows><row lineageid=""{0}"" order=""1""></row><row lineageid=""{1}"" order=""3""></row><row lineageid=""{2}"" order=""5""></row></rows>", ids(0), ids(1), ids(2))
        Dim editor = EditorTests.EditorFor(componentType)
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = EditorTests.Run(Function() editor.Edit(Nothing, package.Variables, package.Connections),
            Sub(form)
                Dim grid = EditorTests.Find(Of DevExpress.XtraGrid.GridControl)(form, "GridControl1")
                Dim view = DirectCast(grid.MainView, DevExpress.XtraGrid.Views.Grid.GridView)
                Dim rows = DirectCast(grid.DataSource, List(Of ZENMEFEN.TaskFactory.XmlDestination.UI.XmlDestinationRow))
                view.FocusedRowHandle = rows.FindIndex(Function(r) r.InputColumn = "Id")
                ' The row's "Move Down" button.
                Dim buttons = grid.RepositoryItems.OfType(Of DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit)().Single(Function(r) r.Buttons.Count = 2)
                buttons.RaiseButtonClick(buttons, New DevExpress.XtraEditors.Controls.ButtonPressedEventArgs(buttons.Buttons.Cast(Of DevExpress.XtraEditors.Controls.EditorButton)().Single(Function(b) "Down".Equals(b.Tag))))
                EditorTests.Find(Of Button)(form, "btnSave").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Dim order = System.Xml.Linq.XElement.Parse(CStr(component.CustomPropertyCollection("ColumnOrder").Value)).Elements("row").ToDictionary(Function(r) CInt(r.Attribute("lineageid")), Function(r) CInt(r.Attribute("order")))
        Assert.Equal(3, order(ids(0)))
        Assert.Equal(1, order(ids(1)))
        Assert.Equal(5, order(ids(2)))
    End Sub

    <Fact>
    Public Sub SftpConnectionEditorWritesNothingWhenTheTimeoutIsNotANumber()
        Dim package As New Package()
        Dim manager = package.Connections.Add(GetType(ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnectionManager).AssemblyQualifiedName)
        manager.Properties("ConnectionType").SetValue(manager, ZENMEFEN.TaskFactory.Enums.ConnectionTypeEnum.SFTP__SSH_FTP_LEGACY)
        manager.Properties("Host").SetValue(manager, "files.example.org")
        Dim editor As New ZENMEFEN.TaskFactory.SFTPConnectionManager.UI.SFTPConnectionManagerUI()
        editor.Initialize(manager, New EditorTests.Services(package))
        Dim messages As String = Nothing

        Dim saved = EditorTests.Run(Function() editor.Edit(Nothing, package.Connections, Nothing),
            Sub(form)
                EditorTests.Find(Of Control)(form, "HostTextbox").Text = "other.example.org"
                EditorTests.Find(Of Control)(form, "TimeoutTextbox").Text = "soon"
                ' The error box comes up and the user then cancels the dialog.
                EditorTests.Find(Of Button)(form, "SaveButton").PerformClick()
                EditorTests.Find(Of Button)(form, "btnCancelButton").PerformClick()
            End Sub, messages, GetType(ZENMEFEN.TaskFactory.SFTPConnectionManager.UI.SFTPConnectionManagerForm))

        Assert.False(saved)
        Assert.Contains("Could not save the connection manager", messages)
        Assert.Equal("files.example.org", manager.Properties("Host").GetValue(manager))
    End Sub

    <Fact>
    Public Sub SftpConnectionEditorOffersNoKeyFileForASavedFtpConnection()
        Dim package As New Package()
        Dim manager = package.Connections.Add(GetType(ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnectionManager).AssemblyQualifiedName)
        manager.Properties("ConnectionType").SetValue(manager, ZENMEFEN.TaskFactory.Enums.ConnectionTypeEnum.FTP)
        manager.Properties("Host").SetValue(manager, "files.example.org")
        Dim editor As New ZENMEFEN.TaskFactory.SFTPConnectionManager.UI.SFTPConnectionManagerUI()
        editor.Initialize(manager, New EditorTests.Services(package))
        Dim keyFileEnabled As Boolean = True
        Dim messages As String = Nothing

        EditorTests.Run(Function() editor.Edit(Nothing, package.Connections, Nothing),
            Sub(form)
                keyFileEnabled = EditorTests.Find(Of DevExpress.XtraEditors.RadioGroup)(form, "AuthenticationModeRadio").Properties.Items(1).Enabled
                EditorTests.Find(Of Button)(form, "btnCancelButton").PerformClick()
            End Sub, messages, GetType(ZENMEFEN.TaskFactory.SFTPConnectionManager.UI.SFTPConnectionManagerForm))

        ' Plain FTP has no key file: the saved type sets the radio up as choosing it by hand does.
        Assert.False(keyFileEnabled, messages)
    End Sub

    <Fact>
    Public Sub SftpTaskEditorRefusesTheFileListWithMetadataWithoutAResultVariable()
        Dim package As New Package()
        Dim manager = package.Connections.Add(GetType(ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnectionManager).AssemblyQualifiedName)
        manager.Name = "Files"
        Dim host = DirectCast(package.Executables.Add(GetType(ZENMEFEN.TaskFactory.SFTPTask.SFTPTask).AssemblyQualifiedName), TaskHost)
        host.Variables.Add("Listing", False, "User", New Object())
        host.Properties("TaskAction").SetValue(host, ZENMEFEN.TaskFactory.Enums.TaskActionEnum.Get_list_of_files_with_metadata)
        host.Properties("RemoteFTPConnectionName").SetValue(host, manager.ID)
        host.Properties("RemoteDirectoryOrFile").SetValue(host, "/in")
        Dim editor As New ZENMEFEN.TaskFactory.SFTPTask.UI.SFTPTaskUI()
        editor.Initialize(host, New EditorTests.Services(package))
        Dim messages As String = Nothing

        ' The result variable is left on its "select" entry.
        Dim saved = EditorTests.RunForm(DirectCast(editor.GetView(), Form),
            Sub(form) EditorTests.Find(Of Button)(form, "SaveButton").PerformClick(), messages)

        Assert.False(saved)
        Assert.Contains("Information:", messages)
        Assert.Equal("", host.Properties("ResultVariable").GetValue(host))
    End Sub

End Class
