' Event handlers for a form that binds a transform component to a data flow task inside a separate
' SSIS package. The user picks a storage location and a package path, either through a file dialog
' or through a server package browser opened with a chosen connection manager, and LoadPackage
' reads it. Choosing a data flow task runs SetDataflowTask, which requires a placeholder source
' and a terminator destination in that pipeline and sets IsPackageLoaded. The step list allows
' leaving the General screen only while IsPackageLoaded is true. OK validates the form, then
' writes the path, password, mappings, task ID and location into component properties, per-column
' MappedColumnID properties and a runtime connection.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory.Enums

Namespace DynamicData.UI
Partial Public Class DynamicDataForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    ''' <summary>
    ''' Always reports True, and the setter discards its value.
    ''' </summary>
    Protected Overrides Property IsProTask() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Returns a fixed help key, and assignments are ignored.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-dataflownugget"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Private Sub PackageLocationComboBox_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PackageLocationComboBox.EditValueChanged
        Dim PackageSettings = CType(PackageLocationComboBox.EditValue, ZENMEFEN.TaskFactory.Enums.SSISStorageLocation)
        ' Only server-based locations use a connection manager, so the label and combo are
        ' disabled for File_System and enabled for every other location.
        ConnectionManagerLabel.Enabled = (PackageSettings <> SSISStorageLocation.File_System)
        ConnectionManagerCombobox.Enabled = (PackageSettings <> SSISStorageLocation.File_System)

    End Sub

    ''' <summary>
    ''' Validates and loads a typed path when focus leaves the box. It does nothing when the text
    ''' still matches sOriginalPackagePath, the last path that was handled.
    ''' </summary>
    Private Sub PackagePathTextbox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PackagePathTextbox.Leave
        Try
            If sOriginalPackagePath = PackagePathTextbox.Text Then Return
            ' ToUpper makes the check case-insensitive, so 'a.Dtsx' passes and 'a.xml' is
            ' rejected.
            If IO.Path.GetExtension(PackagePathTextbox.Text).ToUpper <> ".DTSX" Then
                Dim r = MessageHandler.ShowMessage("You must choose a path to an SSIS package with an extension of DTSX.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                ' Returns before sOriginalPackagePath is updated, so leaving the box again with
                ' the same bad text shows the message again.
                Return
            Else
                LoadPackage(True)
            End If
            ' If LoadPackage throws, the empty Catch skips this line and the same text is tried
            ' again on the next Leave.
            sOriginalPackagePath = PackagePathTextbox.Text
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' For File_System storage the edit button opens a file browser. For any other location it
    ''' opens a server package browser, which needs a connection manager to be chosen first.
    ''' </summary>
    Private Sub PackagePathTextbox_ButtonPressed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PackagePathTextbox.ButtonPressed
        Try
            Dim PackageLocation = CType(Me.PackageLocationComboBox.EditValue, SSISStorageLocation)
            If PackageLocation = SSISStorageLocation.File_System Then
                Dim openDlg As New Windows.Forms.OpenFileDialog
                openDlg.DefaultExt = "dtsx"
                openDlg.Filter = "SSIS Packages (*.dtsx)|*.dtsx"
                openDlg.Multiselect = False
                If openDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Me.PackagePathTextbox.Text = openDlg.FileName
                    ' The filter suggests *.dtsx, but the extension is checked again so the same
                    ' rule holds as for a typed path.
                    If IO.Path.GetExtension(PackagePathTextbox.Text).ToUpper <> ".DTSX" Then
                        Dim r = MessageHandler.ShowMessage("You must choose a path to an SSIS package with an extension of DTSX.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                        Return
                    Else
                        ' Stored before loading, so a later Leave event with the same text does
                        ' not load the package a second time.
                        sOriginalPackagePath = PackagePathTextbox.Text
                        LoadPackage(True)
                    End If
                End If
            Else
                ' SelectConnectionManager is the placeholder entry, meaning no connection manager
                ' has been picked yet.
                If Me.ConnectionManagerCombobox.Text = SelectConnectionManager Then
                    Dim ret = MessageHandler.ShowMessage("Choose a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Return
                Else
                    Try
                        Dim ssisPackageManager As New ZENMEFEN.TaskFactory.MSDBFolderList
                        ssisPackageManager.ConnectionInfo = New ZENMEFEN.TaskFactory.ConnectionInfo()
                        Dim cn As System.Data.Common.DbConnection = Nothing
                        Dim conn As ConnectionManager = Nothing
                        Try
                            ' A raw location value of 4 selects the Catalog connection type, and
                            ' every other non-file location is treated as SQLSERVER. Only the
                            ' Catalog branch also hands the DbConnection to the browser.
                            If CInt(PackageLocationComboBox.EditValue) = 4 Then
                                ssisPackageManager.ConnectionInfo.ConnectionLocationType = enumConnectionLocationType.Catalog
                                ' htConnectionInfo maps the combo text to a connection manager,
                                ' and OK uses the same text key again.
                                conn = htConnectionInfo(Me.ConnectionManagerCombobox.Text)
                                cn = SharedMethods.GetConnectionFromConnectionManager(conn)
                                ' The acquired connection is kept on ConnectionInfo so the same
                                ' object can be handed back to ReleaseConnection after the dialog
                                ' closes.
                                ssisPackageManager.ConnectionInfo.ConnectionManager = conn.AcquireConnection(Nothing)
                                ssisPackageManager.ConnectionInfo.DBConnection = cn
                                ssisPackageManager.PackageLocation = enumConnectionLocationType.Catalog
                                ' The server and database come from the DbConnection, and the
                                ' remaining arguments are passed as empty strings and False.
                                ssisPackageManager.ConnectionInfo.SetConnectionInfo(cn.DataSource, String.Empty, String.Empty, False, cn.Database, "")
                            Else
                                ssisPackageManager.ConnectionInfo.ConnectionLocationType = enumConnectionLocationType.SQLSERVER
                                conn = htConnectionInfo(Me.ConnectionManagerCombobox.Text)
                                cn = SharedMethods.GetConnectionFromConnectionManager(conn)
                                ssisPackageManager.ConnectionInfo.ConnectionManager = conn.AcquireConnection(Nothing)
                                ssisPackageManager.PackageLocation = enumConnectionLocationType.SQLSERVER
                                ssisPackageManager.ConnectionInfo.SetConnectionInfo(cn.DataSource, String.Empty, String.Empty, False, cn.Database, "")
                            End If
                        Catch
                            ' Any failure while building the connection, including a combo text
                            ' missing from htConnectionInfo, is reported as a connection failure,
                            ' and the browser is not shown.
                            Dim ret = MessageHandler.ShowMessage(String.Format("Could not connect to '{0}'. Verify the server is running", ConnectionManagerCombobox.Text), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                            Return
                        End Try

                        ssisPackageManager.ShowPackage = True

                        If ssisPackageManager.ShowDialog = Windows.Forms.DialogResult.OK Then
                            ' The browser's SelectedPath becomes the package path and is loaded at
                            ' once.
                            Me.PackagePathTextbox.Text = ssisPackageManager.SelectedPath
                            LoadPackage(True)
                        End If
                        ' Runs whether the browser returned OK or not, but only when the dialog
                        ' and LoadPackage did not throw.
                        conn.ReleaseConnection(ssisPackageManager.ConnectionInfo.ConnectionManager)
                        ' Recorded even after Cancel, so unchanged text will not trigger a reload
                        ' on Leave.
                        sOriginalPackagePath = PackagePathTextbox.Text
                    Catch ex As Exception
                        Dim ret = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Finally
                        ' The Finally also runs on the early Return after a connection failure.
                        HideLoading()
                    End Try
                End If
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Step indexes map to screens: 0 General, 1 Input, 2 Output, 3 Variables and connection
    ''' managers, 4 Properties.
    ''' </summary>
    Private Sub StepsListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StepsListBox.SelectedIndexChanged
        Try
            ' Any step after General needs a package loaded with a valid data flow task. Otherwise
            ' the selection is forced back to 0, which raises this event again and lands in Case
            ' 0. For example, clicking Output (2) with no package shows the message and returns to
            ' General.
            If StepsListBox.SelectedIndex > 0 Then
                If Not _DTSPackage Is Nothing Then
                    If Not IsPackageLoaded Then
                        MessageHandler.ShowMessage("You must choose a package and set the data flow task", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                        StepsListBox.SelectedIndex = 0
                        Exit Sub
                    End If
                Else
                    MessageHandler.ShowMessage("You must choose a package and set the data flow task", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    StepsListBox.SelectedIndex = 0
                    Exit Sub
                End If
            End If

            Select Case StepsListBox.SelectedIndex
                Case 0
                    SwitchScreens(Screens.General)

                Case 1
                    SwitchScreens(Screens.Input)
                    ' Fills the input grid and then applies the stored data from
                    ' LoadGridFromXDocument. Revisits pass False, while the task-change handler
                    ' passes True.
                    LoadInputGrid(False)
                    LoadGridFromXDocument()
                    Exit Select
                Case 2
                    SwitchScreens(Screens.Output)
                    LoadOutputGrid(Nothing, False)
                    Exit Select
                Case 3
                    LoadVariablesGrid(False)
                    LoadConnectionManagersGrid(Nothing, False)
                    SwitchScreens(Screens.Variables)

                    Exit Select
                Case 4
                    SwitchScreens(Screens.Properties)
                    LoadPropertiesGrid(False)
                    LoadPropertiesPropertyGrid(Nothing, False)
                    Exit Select
            End Select
        Catch ex As Exception
            Dim r = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Handles the combo's special entries. The placeholder entry does nothing, and the two
    ''' create-new entries open the connection service's creation dialog for ADO.NET:SQL or OLEDB.
    ''' </summary>
    Private Sub ConnectionManagerCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectionManagerCombobox.SelectedIndexChanged
        Try
            If ConnectionManagerCombobox.SelectedItem.ToString = SelectConnectionManager Then
                Exit Sub
            Else
                If ConnectionManagerCombobox.SelectedItem.ToString = "<Create New ADO.net Connection>" OrElse ConnectionManagerCombobox.SelectedItem.ToString = "<Create New OLEDB Connection>" Then

                    ' If the IDtsConnectionService cannot be obtained, nothing is created and the
                    ' create-new entry stays selected.
                    Dim dtsConnectionService = TryCast(Dts.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
                    If dtsConnectionService IsNot Nothing Then

                        Dim Cn As ArrayList
                        If ConnectionManagerCombobox.SelectedItem.ToString = "<Create New ADO.net Connection>" Then
                            Cn = dtsConnectionService.CreateConnection("ADO.NET:SQL")
                        Else
                            Cn = dtsConnectionService.CreateConnection("OLEDB")
                        End If

                        ' A null or empty result resets the combo to its first entry.
                        If Cn IsNot Nothing Then
                            If Cn.Count > 0 Then
                                Dim connMgr As ConnectionManager = TryCast(Cn(0), ConnectionManager)

                                If connMgr IsNot Nothing Then
                                    ' Refills the combo and passes the new manager's ID so that it
                                    ' can be selected. An empty ID is passed when the first item
                                    ' is not a ConnectionManager.
                                    LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, htConnectionInfo, connMgr.ID)
                                Else
                                    LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, htConnectionInfo, String.Empty)
                                End If
                            Else
                                ConnectionManagerCombobox.SelectedIndex = 0
                            End If
                        Else
                            ConnectionManagerCombobox.SelectedIndex = 0
                        End If

                    End If
                End If
            End If

        Catch exUnHandled As Exception
            MessageHandler.ShowErrorMessage(exUnHandled.Message, "Error", Me, False)
        End Try

    End Sub

    Private Sub DynamicDataForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Selecting step 0 goes through the steps handler, which shows the General screen.
            StepsListBox.SelectedIndex = 0

            Me.TaskNameLabel.Text = "Data Flow Nugget Transform"
            Me.TaskDescriptionLabel.Text = "Configure a reusable data flow transform package"
            IconPictureBox.Image = My.Resources.DataFlowNugget
            LoadDBPackageLocation()
        Catch exUnHandled As Exception
            MessageHandler.ShowErrorMessage(exUnHandled.Message, "Error", Me, False)
            ' A failure during setup closes the form instead of leaving it half initialised.
            Me.Close()
        End Try
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click

        Try
            ' HasValidationErrors returns a message, or an empty result when the form is valid.
            ' Any message stops the save.
            Dim sResult As String = HasValidationErrors()
            If Not String.IsNullOrEmpty(sResult) Then
                MessageHandler.ShowMessage(sResult, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If

            ' Properties are written one after another. An exception partway through leaves the
            ' earlier ones written and keeps the form open with the message.
            CurrentTransformComponent.SetComponentProperty("DataFlowNuggetPackage", PackagePathTextbox.Text)
            'Update our password property
            CurrentTransformComponent.SetComponentProperty("DataFlowNuggetPackagePassword", PasswordTextbox.Text)

            'Update our variable mappings
            CurrentTransformComponent.SetComponentProperty("VariableMappings", SharedMethods.SerializeListObject(CType(VariablesGridControl.DataSource, IEnumerable(Of SimpleMapping))))
            ' The grid data sources are cast to SimpleMapping sequences and serialized into string
            ' properties.
            CurrentTransformComponent.SetComponentProperty("ConnectionManagerMappings", SharedMethods.SerializeListObject(CType(ConnectionManagersGridControl.DataSource, IEnumerable(Of SimpleMapping))))
            ' This is the task ID that SetDataflowTask uses as the Executables key.
            CurrentTransformComponent.SetComponentProperty("DataFlowTaskID", ChooseDataFlowTaskLookupEdit.EditValue)

            CurrentTransformComponent.SetComponentProperty("PackageLocation", PackageLocationComboBox.EditValue)

            'We don't clean up unused columns here because things like a Destination Component's external columns can't be cleaned up in this way
            For Each ci In CType(InputsGridControl.DataSource, IEnumerable(Of ZENMEFEN.TaskFactory.ExternalColumnMapping))
                ' Each mapping row is matched by name to a column of the first input. Its external
                ' identifier is stored in that column's MappedColumnID custom property, which is
                ' created when absent.
                Dim InputColumn = CentralInputOutputCollectionComponent.InputCollection(0).InputColumnCollection.OfType(Of IDTSInputColumn100).FirstOrDefault(Function(x) x.Name = ci.ExternalColumnName)
                If Not String.IsNullOrEmpty(ci.ExternalColumnIdentifer.ToString) Then
                    Dim oProperty = SharedMethods.GetCustomPropertyInCollection(InputColumn.CustomPropertyCollection, "MappedColumnID")
                    If Not oProperty Is Nothing Then
                        If Not oProperty.Value.ToString.Length = 0 Then
                            oProperty.Value = ci.ExternalColumnIdentifer
                        Else
                            oProperty.Value = ci.ExternalColumnIdentifer
                        End If
                    Else
                        SharedMethods.CreateCustomPropertyInCollection(InputColumn.CustomPropertyCollection, "MappedColumnID", "Mapped column from Nugget", "", "", True, False).Value = ci.ExternalColumnIdentifer
                    End If
                Else
                    ' A row without an identifier keeps the existing property but empties its
                    ' value.
                    Dim oProperty = SharedMethods.GetCustomPropertyInCollection(InputColumn.CustomPropertyCollection, "MappedColumnID")
                    If Not oProperty Is Nothing Then
                        oProperty.Value = String.Empty
                    End If
                End If
            Next

            'Update our runtime connectionmanager if one has been selected
            If CType(Me.PackageLocationComboBox.EditValue, SSISStorageLocation) = SSISStorageLocation.File_System Then
                ' File-system packages need no connection, so every runtime connection is removed.
                CentralInputOutputCollectionComponent.RuntimeConnectionCollection.RemoveAll()
            Else
                ' The runtime connection named PackageLocationConnectionManager is created only
                ' when the collection is empty, and later saves reuse it by name.
                If CentralInputOutputCollectionComponent.RuntimeConnectionCollection.Count = 0 Then
                    Dim rtc = CentralInputOutputCollectionComponent.RuntimeConnectionCollection.New()
                    rtc.Name = "PackageLocationConnectionManager"
                    rtc.Description = "Connection for package location (if needed)"
                End If
                ' Stores both the extended interface and the ID of the selected manager, using the
                ' combo's selected text as the htConnectionInfo key.
                CentralInputOutputCollectionComponent.RuntimeConnectionCollection("PackageLocationConnectionManager").ConnectionManager = DtsConvert.GetExtendedInterface(htConnectionInfo(Me.ConnectionManagerCombobox.SelectedItem.ToString))
                CentralInputOutputCollectionComponent.RuntimeConnectionCollection("PackageLocationConnectionManager").ConnectionManagerID = htConnectionInfo(Me.ConnectionManagerCombobox.SelectedItem.ToString).ID

            End If
            ' ConfigurationComplete runs before the OK result is set and the form closes.
            ConfigurationComplete()
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Dim r = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try

    End Sub

    Private Sub ChooseDataFlowTaskLookupEdit_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChooseDataFlowTaskLookupEdit.EditValueChanged
        Try
            If Not ChooseDataFlowTaskLookupEdit.EditValue Is Nothing Then
                ' Loads the chosen task, then rebuilds the grids from it. The input, output,
                ' variables and properties grids get True, and the connection-manager and
                ' property-grid loaders get False.
                SetDataflowTask(ChooseDataFlowTaskLookupEdit.EditValue.ToString())
                ' SetDataflowTask handles its own errors, so a null PlaceHolderSource is the sign
                ' that the task was unusable, and the grids are then left as they were.
                If PlaceHolderSource Is Nothing Then Exit Sub

                'Indicate to everyone that our nugget is now the proud parent of a real component
                LoadInputGrid(True)
                LoadGridFromXDocument()
                LoadOutputGrid(Nothing, True)
                LoadVariablesGrid(True)
                LoadConnectionManagersGrid(Nothing, False)
                LoadPropertiesGrid(True)
                LoadPropertiesPropertyGrid(Nothing, False)
            End If
        Catch ex As Exception
            Dim r = MessageHandler.ShowMessage(ex.Message, "Error loading package", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try

    End Sub

    Private Sub SetDataflowTask(ByVal PackageString As String)
        Try
            ' With no package loaded the method does nothing, and IsPackageLoaded keeps its
            ' previous value.
            If Not _DTSPackage Is Nothing Then

                Dim ex As Executables = _DTSPackage.Executables

                ' "0" is the lookup value for no task chosen.
                If PackageString = "0" Then
                    IsPackageLoaded = False
                    MessageBox.Show("You must select a data flow task")
                    Exit Sub
                End If

                ' A task ID missing from Executables, or an executable that is not a TaskHost,
                ' throws and ends in the Catch with IsPackageLoaded False.
                Dim tskTaskHost = CType(ex(PackageString), TaskHost)
                ' Cleared before detection so that components from a previously chosen task cannot
                ' survive a failed lookup.
                PlaceHolderSource = Nothing
                TerminatorDestination = Nothing

                ' A task that is not a pipeline skips detection and leaves both fields null, so
                ' the checks below throw.
                If TypeOf tskTaskHost.InnerObject Is MainPipe Then
                    Dim MainPipe = CType(tskTaskHost.InnerObject, Microsoft.SqlServer.Dts.Pipeline.Wrapper.MainPipe)
                    ' When the nugget pipeline acts as a source, the first output is made
                    ' asynchronous, with SynchronousInputID 0 and ExclusionGroup 0.
                    If IsSourceComponent(MainPipe) Then
                        'Change the synchronous input ID
                        CentralInputOutputCollectionComponent.OutputCollection(0).SynchronousInputID = 0
                        CentralInputOutputCollectionComponent.OutputCollection(0).ExclusionGroup = 0
                    Else
                        ' Otherwise an asynchronous output is turned into a synchronous one on the
                        ' first input, with its own columns removed and ExclusionGroup set to 1.
                        ' An output that is already synchronous is left as it is.
                        If CentralInputOutputCollectionComponent.OutputCollection(0).SynchronousInputID = 0 Then
                            CentralInputOutputCollectionComponent.OutputCollection(0).OutputColumnCollection.RemoveAll()
                            CentralInputOutputCollectionComponent.OutputCollection(0).SynchronousInputID = CentralInputOutputCollectionComponent.InputCollection(0).ID
                            CentralInputOutputCollectionComponent.OutputCollection(0).ExclusionGroup = 1

                        End If

                    End If

                    'Find out if this control contains a placeholder source and a terminator destination

                    SetCurrentPackageComponent(MainPipe)
                    ' The terminator destination is searched for only when a placeholder source
                    ' was found.
                    PlaceHolderSource = GetPlaceHolderSource(MainPipe)
                    If Not PlaceHolderSource Is Nothing Then

                        TerminatorDestination = GetTerminatorDestination(MainPipe)

                    End If

                End If

                ' A missing component raises an error naming the task, and the Catch turns it into
                ' a message.
                If Me.PlaceHolderSource Is Nothing Then
                    Throw New Exception("Could not find the place holder source component in " & tskTaskHost.Name & ". Choose another data flow task that contains the place holder source.")
                End If

                If Me.TerminatorDestination Is Nothing Then
                    Throw New Exception("Could not find the terminator destination component in " & tskTaskHost.Name & ". Choose another data flow task that contains the terminator destination.")
                End If

                IsPackageLoaded = True

            End If

        Catch ex As Exception
            ' Any failure marks the package as unloaded, which keeps the steps list on General.
            IsPackageLoaded = False
            Dim ret = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try

    End Sub

End Class
End Namespace
