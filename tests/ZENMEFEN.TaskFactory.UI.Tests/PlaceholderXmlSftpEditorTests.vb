Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Design

''' <summary>
''' The Placeholder Source, Placeholder Transform, XML Destination and SFTP editors, opened as the designer opens
''' them: what they save back, or refuse to save, after the user's part.
''' </summary>
Public Class PlaceholderXmlSftpEditorTests

    ''' <summary>Creates the component in a data flow, as the designer does when it is dropped on the surface.</summary>
    Private Shared Function AddComponent(ByVal pipe As MainPipeClass, ByVal componentType As Type) As IDTSComponentMetaData100
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.ComponentClassID = componentType.AssemblyQualifiedName
        component.Instantiate().ProvideComponentProperties()
        Return component
    End Function

    ''' <summary>The editor class the component's DtsPipelineComponent attribute names, made in the UI assembly.</summary>
    Private Shared Function EditorFor(ByVal component As IDTSComponentMetaData100, ByVal componentType As Type) As IDtsComponentUI
        Dim attribute = DirectCast(componentType.GetCustomAttributes(GetType(DtsPipelineComponentAttribute), False).Single(), DtsPipelineComponentAttribute)
        Dim uiAssembly = GetType(ZENMEFEN.TaskFactory.BaseForm).Assembly
        Dim editor = DirectCast(Activator.CreateInstance(uiAssembly.GetType(attribute.UITypeName.Split(","c)(0).Trim(), True)), IDtsComponentUI)
        editor.Initialize(component, Nothing)
        Return editor
    End Function

    ''' <summary>
    ''' Opens the editor modally and, once it shows, lets the user's part run on it; returns what the editor returns
    ''' and the texts of any message box that came up (closed so that the test never hangs).
    ''' </summary>
    Private Shared Function Run(ByVal showEditor As Func(Of Boolean), ByVal editorType As Type, ByVal userPart As Action(Of Form), ByRef messages As String) As Boolean
        Dim seen As New List(Of String)
        Dim ticks As Integer = 0
        Dim acted As Boolean = False
        Dim editorForm As Form = Nothing
        Using timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    Dim othersOpen = False
                    For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                        If editorForm Is Nothing AndAlso editorType.IsInstanceOfType(open) Then
                            editorForm = open
                        ElseIf open IsNot editorForm Then
                            seen.Add(open.Text & ": " & AllText(open))
                            othersOpen = othersOpen OrElse open.Visible
                            open.Close()
                        End If
                    Next
                    If editorForm IsNot Nothing AndAlso Not acted AndAlso Not othersOpen Then
                        acted = True
                        Dim target = editorForm
                        target.BeginInvoke(New MethodInvoker(Sub() userPart(target)))
                    ElseIf ticks > 30 Then
                        For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                            open.Close()
                        Next
                    End If
                End Sub
            timer.Start()
            Dim result = showEditor()
            timer.Stop()
            messages = String.Join(Environment.NewLine, seen)
            Return result
        End Using
    End Function

    Private Shared Function AllText(ByVal control As Control) As String
        Return String.Join(" ", control.Controls.Cast(Of Control)().Select(Function(c) c.Text & " " & AllText(c)))
    End Function

    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return DirectCast(form.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>A Placeholder Source holding one output column, "Amount".</summary>
    Private Shared Function PlaceholderSourceWithOneColumn() As IDTSComponentMetaData100
        Dim component = AddComponent(New MainPipeClass(), GetType(ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource))
        Dim amount = component.OutputCollection(0).OutputColumnCollection.New()
        amount.Name = "Amount"
        amount.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4, 0, 0, 0, 0)
        Return component
    End Function

    <Fact>
    Public Sub PlaceholderSourceEditorKeepsTheIdOfAnUnchangedOutputColumn()
        Dim component = PlaceholderSourceWithOneColumn()
        Dim before = component.OutputCollection(0).OutputColumnCollection(0).ID
        Dim editor = EditorFor(component, GetType(ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource))
        Dim messages As String = Nothing

        Dim saved = Run(Function() editor.Edit(Nothing, New Package().Variables, New Package().Connections), GetType(ZENMEFEN.TaskFactory.BaseForm),
            Sub(form) Find(Of Button)(form, "btnOK").PerformClick(), messages)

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
        Dim editor = EditorFor(component, GetType(ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource))
        Dim messages As String = Nothing

        Dim saved = Run(Function() editor.Edit(Nothing, New Package().Variables, New Package().Connections), GetType(ZENMEFEN.TaskFactory.BaseForm),
            Sub(form) Find(Of Button)(form, "btnOK").PerformClick(), messages)

        Assert.True(saved, messages)
        Assert.Equal("Amount", component.OutputCollection(0).OutputColumnCollection.Cast(Of IDTSOutputColumn100)().Single().Name)
    End Sub

    <Fact>
    Public Sub PlaceholderTransformEditorReportsNoEditWhenCancelled()
        Dim component = AddComponent(New MainPipeClass(), GetType(ZENMEFEN.TaskFactory.PlaceholderTransform.PlaceholderTransform))
        Dim editor = EditorFor(component, GetType(ZENMEFEN.TaskFactory.PlaceholderTransform.PlaceholderTransform))
        Dim messages As String = Nothing

        Dim edited = Run(Function() editor.Edit(Nothing, New Package().Variables, New Package().Connections), GetType(ZENMEFEN.TaskFactory.BaseForm),
            Sub(form) Find(Of Button)(form, "CancelButton").PerformClick(), messages)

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
        Dim component = AddComponent(pipe, componentType)
        pipe.PathCollection.New().AttachPathAndPropagateNotifications(upstream, component.InputCollection(0))
        component.RuntimeConnectionCollection("ConnectionManager").ConnectionManagerID = output.ID
        ' The orders saved before an upstream column between them was removed: 1, 3 and 5.
        Dim ids = upstream.OutputColumnCollection.Cast(Of IDTSOutputColumn100)().Select(Function(c) c.LineageID).ToList()
        component.CustomPropertyCollection("ColumnOrder").Value = String.Format("<rows><row lineageid=""{0}"" order=""1""></row><row lineageid=""{1}"" order=""3""></row><row lineageid=""{2}"" order=""5""></row></rows>", ids(0), ids(1), ids(2))
        Dim editor = EditorFor(component, componentType)
        Dim messages As String = Nothing

        Dim saved = Run(Function() editor.Edit(Nothing, package.Variables, package.Connections), GetType(ZENMEFEN.TaskFactory.BaseForm),
            Sub(form)
                Dim grid = Find(Of DevExpress.XtraGrid.GridControl)(form, "GridControl1")
                Dim view = DirectCast(grid.MainView, DevExpress.XtraGrid.Views.Grid.GridView)
                Dim rows = DirectCast(grid.DataSource, List(Of ZENMEFEN.TaskFactory.XmlDestination.UI.XmlDestinationRow))
                view.FocusedRowHandle = rows.FindIndex(Function(r) r.InputColumn = "Id")
                ' The row's "Move Down" button.
                Dim buttons = grid.RepositoryItems.OfType(Of DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit)().Single(Function(r) r.Buttons.Count = 2)
                buttons.RaiseButtonClick(buttons, New DevExpress.XtraEditors.Controls.ButtonPressedEventArgs(buttons.Buttons.Cast(Of DevExpress.XtraEditors.Controls.EditorButton)().Single(Function(b) "Down".Equals(b.Tag))))
                Find(Of Button)(form, "btnSave").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Dim order = System.Xml.Linq.XElement.Parse(CStr(component.CustomPropertyCollection("ColumnOrder").Value)).Elements("row").ToDictionary(Function(r) CInt(r.Attribute("lineageid")), Function(r) CInt(r.Attribute("order")))
        Assert.Equal(3, order(ids(0)))
        Assert.Equal(1, order(ids(1)))
        Assert.Equal(5, order(ids(2)))
    End Sub

    ''' <summary>The designer's services: the package's connections.</summary>
    Private NotInheritable Class Services
        Implements IServiceProvider
        Private ReadOnly _connections As Microsoft.SqlServer.Dts.Runtime.Design.DtsConnectionService
        Public Sub New(ByVal package As Package)
            _connections = New Microsoft.SqlServer.Dts.Runtime.Design.DtsConnectionService(package.Connections)
        End Sub
        Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
            If serviceType Is GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService) Then Return _connections
            If serviceType Is GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService) Then Return New Microsoft.SqlServer.Dts.Runtime.Design.DtsVariableService()
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub SftpConnectionEditorWritesNothingWhenTheTimeoutIsNotANumber()
        Dim package As New Package()
        Dim manager = package.Connections.Add(GetType(ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnectionManager).AssemblyQualifiedName)
        manager.Properties("ConnectionType").SetValue(manager, ZENMEFEN.TaskFactory.Enums.ConnectionTypeEnum.SFTP__SSH_FTP_LEGACY)
        manager.Properties("Host").SetValue(manager, "files.example.org")
        Dim editor As New ZENMEFEN.TaskFactory.SFTPConnectionManager.UI.SFTPConnectionManagerUI()
        editor.Initialize(manager, New Services(package))
        Dim messages As String = Nothing

        Dim saved = Run(Function() editor.Edit(Nothing, package.Connections, Nothing), GetType(ZENMEFEN.TaskFactory.SFTPConnectionManager.UI.SFTPConnectionManagerForm),
            Sub(form)
                Find(Of Control)(form, "HostTextbox").Text = "other.example.org"
                Find(Of Control)(form, "TimeoutTextbox").Text = "soon"
                ' The error box comes up and the user then cancels the dialog.
                Find(Of Button)(form, "SaveButton").PerformClick()
                Find(Of Button)(form, "btnCancelButton").PerformClick()
            End Sub, messages)

        Assert.False(saved)
        Assert.Contains("Could not save the connection manager", messages)
        Assert.Equal("files.example.org", manager.Properties("Host").GetValue(manager))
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
        editor.Initialize(host, New Services(package))
        Dim messages As String = Nothing

        ' The result variable is left on its "select" entry.
        Dim saved = Run(Function() DirectCast(editor.GetView(), Form).ShowDialog() = DialogResult.OK, GetType(ZENMEFEN.TaskFactory.BaseForm),
            Sub(form) Find(Of Button)(form, "SaveButton").PerformClick(), messages)

        Assert.False(saved)
        Assert.Contains("Information:", messages)
        Assert.Equal("", host.Properties("ResultVariable").GetValue(host))
    End Sub

End Class
