' Implements the editor dialog for a data flow transform that runs a data flow task taken from
' another package. The user picks a package from a file or through a database connection manager,
' picks a data flow task in it, then maps this component's input columns, output column names,
' variables and connection managers onto that task. LoadTargetPackage loads the package and fills
' the task list. Choosing a task runs LoadStartAndEndPoints, which finds the placeholder source
' output and terminator destination input that the later grids read. The grids keep their data
' sources and rebuild only when cleared, and OKButton_Click validates and writes everything back
' to the component metadata.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace DynamicData.UI
Partial Public Class DynamicDataForm
    Inherits BaseForm

    ''' <summary>
    ''' Wizard steps in the same order as the StepsListBox entries, so list index 0 to 4 maps to
    ''' ChooseFlowlet to MapConnectionManagers.
    ''' </summary>
    Private Enum PageSteps
        ChooseFlowlet = 0
        MapInputs = 1
        ShowOutputs = 2
        MapVariables = 3
        MapConnectionManagers = 4
    End Enum

    Private _taskHost As TaskHost
    ''' <summary>
    ''' Package loaded from the chosen path; stays Nothing until LoadTargetPackage succeeds, and
    ''' step navigation and ValidateForm refuse to go on without it.
    ''' </summary>
    Private targetPackage As Package
    Private mMappings As IList(Of MappingCollection.mappingRecord)
    ''' <summary>
    ''' Path of the package last loaded or chosen; the Leave handler compares the textbox against it
    ''' so a package is reloaded only when the text actually changed.
    ''' </summary>
    Private mCurrentPath As String = String.Empty
    Private mConnections As Connections = Nothing
    Private mVariables As Variables = Nothing
    ''' <summary>
    ''' Metadata of the component being edited; columns, custom properties and runtime connections
    ''' are edited on it directly.
    ''' </summary>
    Private mMetaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Design-time instance created in the constructor; OKButton_Click persists the component-level
    ''' properties through SetComponentProperty on it.
    ''' </summary>
    Private mDesignTimeComponent As CManagedComponentWrapper = Nothing
    ''' <summary>
    ''' Queried for the designer connection service when the user asks to create a new connection
    ''' manager.
    ''' </summary>
    Private mServiceProvider As IServiceProvider
    ''' <summary>
    ''' First output of the placeholder source in the chosen task; its columns are the nugget
    ''' columns offered in the input mapping lookup.
    ''' </summary>
    Private mStartOutput As IDTSOutput100 = Nothing
    ''' <summary>
    ''' First input of the terminator destination in the chosen task; its columns become the rows of
    ''' the output grid and the templates for new output columns.
    ''' </summary>
    Private mEndInput As IDTSInput100 = Nothing
    ''' <summary>
    ''' Rows of the input mapping grid, one per non-read-only input column; built lazily by
    ''' LoadInputsGrid and reset to Nothing whenever end points are reloaded.
    ''' </summary>
    Private mInputMappings As List(Of ExternalColumnMapping)
    ''' <summary>
    ''' True only after LoadStartAndEndPoints found both end points for a selected task; gates every
    ''' step after the first.
    ''' </summary>
    Private mSetDataflowTask As Boolean = False

    ''' <summary>
    ''' Constant override; the getter always returns True and the setter discards its value.
    ''' </summary>
    Protected Overrides Property IsProTask() As Boolean
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Constant override; the getter returns a fixed help key and the setter discards its value.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-dataflownugget"
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Stores the designer context, creates the design-time instance, defaults the location to the
    ''' file system and fills the connection manager list with the entry recorded in the
    ''' "PackageLocationConnectionManager" runtime connection preselected. Errors are shown instead
    ''' of thrown so the dialog still opens, and HideLoading runs in both cases.
    ''' </summary>
    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
        ShowLoading("DevExpress.XtraGrid", "")
        Me.InitializeComponent()

        Try
            mConnections = connections
            mVariables = variables

            mMetaData = metaData
            mServiceProvider = serviceProvider
            mDesignTimeComponent = mMetaData.Instantiate()

            SetAutoCompleteMode(PackagePathTextbox, AutoCompleteSource.FileSystem, AutoCompleteMode.Suggest)
            LoadComboBoxWithEnum(PackageLocationComboBox, GetType(Enums.SSISStorageLocation), "Select Storage Location")
            ' Setting EditValue raises PackageLocationComboBox_EditValueChanged, which disables
            ' the connection manager controls for the file system location.
            PackageLocationComboBox.EditValue = Enums.SSISStorageLocation.File_System

            LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, mConnections, GetConnectionManagerID("PackageLocationConnectionManager", mMetaData))

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
        HideLoading()
    End Sub

    Private Sub PackageLocationComboBox_EditValueChanged(sender As Object, e As EventArgs) Handles PackageLocationComboBox.EditValueChanged
        ' EditValue is converted through CInt to the storage location enum before comparing.
        Dim locationType As Enums.SSISStorageLocation = CType(CInt(PackageLocationComboBox.EditValue), Enums.SSISStorageLocation)

        ' A connection manager only matters for locations other than the file system, so the label
        ' and combo are enabled exactly when another location is chosen.
        ConnectionManagerLabel.Enabled = Not (locationType = Enums.SSISStorageLocation.File_System)
        ConnectionManagerCombobox.Enabled = Not (locationType = Enums.SSISStorageLocation.File_System)
    End Sub


    ''' <summary>
    ''' Reloads only when the text differs from mCurrentPath. The extension test is case-insensitive
    ''' through ToUpper, so "a.DtSx" passes; a wrong extension shows a message and leaves
    ''' mCurrentPath unchanged, so the next Leave checks again. Exceptions are swallowed here, and
    ''' LoadTargetPackage reports its own load errors.
    ''' </summary>
    Private Sub PackagePathTextbox_Leave(sender As Object, e As System.EventArgs) Handles PackagePathTextbox.Leave
        Try
            If mCurrentPath <> PackagePathTextbox.Text Then
                If System.IO.Path.GetExtension(PackagePathTextbox.Text).ToUpper() <> ".DTSX" Then
                    MessageHandler.ShowMessage("You must choose a path to an SSIS package with an extension of DTSX.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If
                LoadTargetPackage()
                ' mCurrentPath is updated after the load attempt even if loading failed, since
                ' LoadTargetPackage catches its own errors.
                mCurrentPath = PackagePathTextbox.Text
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Browse button: opens a file dialog or a server package browser depending on the storage
    ''' location, then loads the chosen package.
    ''' </summary>
    Private Sub PackagePathTextbox_ButtonPressed(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PackagePathTextbox.ButtonPressed
        Try
            ' The location value 1 takes the file dialog branch; any other value browses packages
            ' on a server through the selected connection manager.
            If CInt(PackageLocationComboBox.EditValue) = 1 Then
                Dim openDialog As New OpenFileDialog()
                openDialog.DefaultExt = "dtsx"
                openDialog.Filter = "SSIS Packages (*.dtsx)|*.dtsx"
                openDialog.Multiselect = False
                If openDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    PackagePathTextbox.Text = openDialog.FileName
                    ' Applies the same extension rule as the Leave handler before loading.
                    If System.IO.Path.GetExtension(PackagePathTextbox.Text).ToUpper() <> ".DTSX" Then
                        MessageHandler.ShowMessage("You must choose a path to an SSIS package with an extension of DTSX.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return
                    End If
                    ' mCurrentPath is set before loading here, so the Leave event that follows
                    ' sees equal text and does not load the package a second time.
                    mCurrentPath = PackagePathTextbox.Text
                    LoadTargetPackage()
                End If
            Else
                ' SelectConnectionManager is the placeholder entry of the combo; browsing a server
                ' needs a real connection manager.
                If ConnectionManagerCombobox.Text = SelectConnectionManager Then
                    MessageHandler.ShowMessage("Choose a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If
                Try
                    Dim folderList As New MSDBFolderList
                    folderList.ConnectionInfo = New ConnectionInfo()
                    Dim dbConnection As System.Data.Common.DbConnection = Nothing
                    Dim cm As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = Nothing
                    Try

                        ' The folder list is configured for a SQL Server location with the
                        ' acquired connection and the data source and database read from the
                        ' manager's DbConnection; any failure here aborts the browse with a
                        ' connection message.
                        folderList.ConnectionInfo.ConnectionLocationType = enumConnectionLocationType.SQLSERVER
                        cm = mConnections.Item(ConnectionManagerCombobox.Text)
                        dbConnection = SharedMethods.GetConnectionFromConnectionManager(cm)
                        folderList.ConnectionInfo.ConnectionManager = cm.AcquireConnection(Nothing)
                        folderList.PackageLocation = enumConnectionLocationType.SQLSERVER
                        folderList.ConnectionInfo.SetConnectionInfo(dbConnection.DataSource, String.Empty, String.Empty, False, dbConnection.Database, "")
                    Catch ex As Exception
                        MessageHandler.ShowMessage(String.Format("Could not connect to '{0}'. Verify the server is running", ConnectionManagerCombobox.Text), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return
                    End Try
                    folderList.ShowPackage = True

                    ' On OK the selected path replaces the textbox text; LoadTargetPackage later
                    ' splits this text at its first backslash into a server part and a package
                    ' path.
                    If folderList.ShowDialog() = DialogResult.OK Then
                        PackagePathTextbox.Text = folderList.SelectedPath
                        LoadTargetPackage()
                    End If
                    ' Releases the connection acquired for the folder list once the dialog has
                    ' closed.
                    cm.ReleaseConnection(folderList.ConnectionInfo.ConnectionManager)
                    ' Set even when the dialog was cancelled, matching the textbox text, which is
                    ' then unchanged.
                    mCurrentPath = PackagePathTextbox.Text
                Catch ex As Exception
                    MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Finally
                    ' Closes any loading indicator left showing by LoadTargetPackage.
                    HideLoading()
                End Try
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Steps after the first require a loaded package and a task whose end points were found;
    ''' otherwise the selection is forced back to 0, which re-enters this handler and shows the
    ''' first panel.
    ''' </summary>
    Private Sub StepsListBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StepsListBox.SelectedIndexChanged
        Try

            If StepsListBox.SelectedIndex > 0 Then
                If targetPackage Is Nothing OrElse mSetDataflowTask = False Then
                    MessageHandler.ShowMessage("You must choose a package and set the data flow task", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    StepsListBox.SelectedIndex = 0
                    Return
                End If
            End If
            ' Each step brings its panel forward and fills its lists; the Load methods keep
            ' existing data sources, so moving between steps keeps the user's edits.
            Select Case StepsListBox.SelectedIndex

                Case 0
                    ShowHidePanels(PageSteps.ChooseFlowlet)
                Case 1
                    ShowHidePanels(PageSteps.MapInputs)
                    LoadFlowletInputLookupEdit()
                    LoadInputsGrid()
                Case 2
                    ShowHidePanels(PageSteps.ShowOutputs)
                    LoadOutputsGrid()
                Case 3
                    LoadFlowletVariablesCombobox()
                    LoadVariablesGrid()

                    ShowHidePanels(PageSteps.MapVariables)
                Case 4
                    ShowHidePanels(PageSteps.MapConnectionManagers)
                    LoadFlowletConnectionManagersCombobox()
                    LoadConnectionManagersGrid()

            End Select

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' The two "&lt;Create New ...&gt;" entries open the designer connection service for an ADO.NET
    ''' SQL or OLE DB manager. When a manager is created the combo is reloaded from mConnections
    ''' with the new one selected by ID; an empty or missing result, as after cancelling, puts the
    ''' selection back on index 0.
    ''' </summary>
    Private Sub ConnectionManagerCombobox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ConnectionManagerCombobox.SelectedIndexChanged
        Try
            If ConnectionManagerCombobox.SelectedItem.ToString() = SelectConnectionManager Then Return

            If ConnectionManagerCombobox.SelectedItem.ToString() = "<Create New ADO.net Connection>" OrElse ConnectionManagerCombobox.SelectedItem.ToString() = "<Create New OLEDB Connection>" Then
                ' TryCast yields Nothing when the host offers no connection service, in which case
                ' nothing happens.
                Dim svc As IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
                If svc IsNot Nothing Then
                    Dim v As ArrayList = Nothing
                    If ConnectionManagerCombobox.SelectedItem.ToString() = "<Create New ADO.net Connection>" Then
                        v = svc.CreateConnection("ADO.NET:SQL")
                    Else
                        v = svc.CreateConnection("OLEDB")
                    End If

                    If v IsNot Nothing AndAlso v.Count > 0 Then
                        Dim cxn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = TryCast(v(0), Microsoft.SqlServer.Dts.Runtime.ConnectionManager)

                        If cxn IsNot Nothing Then
                            ' Reloading from mConnections picks up the newly added manager, and
                            ' passing its ID preselects it.
                            LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, mConnections, cxn.ID)
                        Else
                            LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, mConnections, String.Empty)
                        End If
                    Else
                        ConnectionManagerCombobox.SelectedIndex = 0
                    End If
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Selecting step 0 raises the step handler and shows the first panel; saved properties are
    ''' restored after the header is set, and any failure closes the dialog.
    ''' </summary>
    Private Sub FlowletsForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            StepsListBox.SelectedIndex = 0
            TaskNameLabel.Text = "Data Flow Nugget Transform"
            TaskDescriptionLabel.Text = "Configure a reusable data flow transform package"
            IconPictureBox.Image = My.Resources.DataFlowNugget
            ' Restores the package, task and mappings stored on the component from an earlier
            ' save.
            LoadSavedProperties()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Validates first and stops with the collected messages; otherwise persists package path,
    ''' password, serialized variable and connection manager grids, task ID and location, then
    ''' per-column mappings, the runtime connection and output columns.
    ''' </summary>
    Private Sub OKButton_Click(sender As System.Object, e As System.EventArgs) Handles OKButton.Click
        Try
            Dim validationErrors As String = ValidateForm()
            If Not String.IsNullOrEmpty(validationErrors) Then
                MessageHandler.ShowMessage(validationErrors, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            mDesignTimeComponent.SetComponentProperty("DataFlowNuggetPackage", PackagePathTextbox.Text)
            mDesignTimeComponent.SetComponentProperty("DataFlowNuggetPackagePassword", PasswordTextbox.Text)
            ' The grids' DataSource lists are serialized to text; LoadSavedProperties deserializes
            ' the same properties back into SimpleMapping lists.
            mDesignTimeComponent.SetComponentProperty("VariableMappings", SharedMethods.SerializeListObject(Of SimpleMapping)(VariablesGridControl.DataSource))
            mDesignTimeComponent.SetComponentProperty("ConnectionManagerMappings", SharedMethods.SerializeListObject(Of SimpleMapping)(ConnectionManagersGridControl.DataSource))
            ' The stored value is the lookup edit value, a task host ID; ValidateForm has already
            ' rejected Nothing and the "0" placeholder entry.
            mDesignTimeComponent.SetComponentProperty("DataFlowTaskID", ChooseDataFlowTaskLookupEdit.EditValue)

            mDesignTimeComponent.SetComponentProperty("PackageLocation", PackageLocationComboBox.EditValue)

            ' Save the column mappings
            For Each columnMapping As ExternalColumnMapping In InputsGridControl.DataSource
                ' Each input row stores its chosen nugget column ID as "MappedColumnID" on the
                ' matching input column, which LoadInputsGrid reads back. An empty choice blanks
                ' the value rather than deleting the property.
                Dim inputCol As IDTSInputColumn100 = mMetaData.InputCollection(0).InputColumnCollection.FindObjectByID(Convert.ToInt32(columnMapping.InputColumnIdentifier))
                If Not String.IsNullOrEmpty(columnMapping.ExternalColumnIdentifer.ToString()) Then
                    Dim customProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(inputCol.CustomPropertyCollection, "MappedColumnID")
                    ' The property is created when it is absent or when its current value is empty
                    ' text.
                    If customProp Is Nothing OrElse customProp.Value.ToString().Length <= 0 Then
                        customProp = SharedMethods.CreateCustomPropertyInCollection(inputCol.CustomPropertyCollection, "MappedColumnID", "Mapped column from Nugget", "")
                    End If
                    customProp.Value = columnMapping.ExternalColumnIdentifer
                Else
                    Dim customProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(inputCol.CustomPropertyCollection, "MappedColumnID")
                    If customProp IsNot Nothing Then
                        customProp.Value = String.Empty
                    End If
                End If
            Next

            ' For location value 1 no runtime connection is kept. For any other location a runtime
            ' connection named "PackageLocationConnectionManager" is created on the first save and
            ' pointed at the chosen manager by interface and ID, which the constructor reads back
            ' to preselect it.
            If CInt(PackageLocationComboBox.EditValue) = 1 Then
                mMetaData.RuntimeConnectionCollection.RemoveAll()
            Else
                If mMetaData.RuntimeConnectionCollection.Count = 0 Then
                    Dim connection As IDTSRuntimeConnection100 = mMetaData.RuntimeConnectionCollection.New()
                    connection.Name = "PackageLocationConnectionManager"
                    connection.Description = "Connection for package location (if needed)"
                End If

                mMetaData.RuntimeConnectionCollection("PackageLocationConnectionManager").ConnectionManager = Microsoft.SqlServer.Dts.Runtime.DtsConvert.GetExtendedInterface(mConnections(ConnectionManagerCombobox.SelectedItem.ToString()))
                mMetaData.RuntimeConnectionCollection("PackageLocationConnectionManager").ConnectionManagerID = mConnections(ConnectionManagerCombobox.SelectedItem.ToString()).ID
            End If
            ' Runs after the other properties are set; it needs mEndInput from the chosen task and
            ' reshapes this component's output columns from the output grid.
            SaveColumnMappings()

            ' DialogResult OK tells the caller to keep the changes made to the metadata.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' A new task reloads its end points and, when a start was found, force-reloads every dependent
    ''' list so rows from a previously chosen task are discarded. LoadInputsGrid rebuilds too
    ''' because LoadStartAndEndPoints set mInputMappings to Nothing.
    ''' </summary>
    Private Sub ChooseDataFlowTaskLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles ChooseDataFlowTaskLookupEdit.EditValueChanged
        Try
            If ChooseDataFlowTaskLookupEdit.EditValue Is Nothing Then Return
            LoadStartAndEndPoints(ChooseDataFlowTaskLookupEdit.EditValue.ToString())
            ' No start output means the task was rejected or failed to load; the lists are left as
            ' they are.
            If mStartOutput Is Nothing Then Return
            LoadFlowletInputLookupEdit(True)
            LoadInputsGrid()
            LoadOutputsGrid(Nothing, True)
            LoadFlowletVariablesCombobox(True)
            LoadVariablesGrid()
            LoadFlowletConnectionManagersCombobox(True)
            LoadConnectionManagersGrid()
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Error loading package", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Resets both end points and the input mappings, looks the task up by ID, aligns this
    ''' component's output with the task's outputs, then finds the placeholder source and terminator
    ''' destination. Any failure shows its message and leaves mSetDataflowTask False; nothing
    ''' happens when no package is loaded.
    ''' </summary>
    Private Sub LoadStartAndEndPoints(ByVal dataFlowTaskid As String)
        Try
            If targetPackage IsNot Nothing Then
                mStartOutput = Nothing
                mEndInput = Nothing
                mInputMappings = Nothing
                Dim packageExecutables As Executables = targetPackage.Executables
                ' "0" is the value of the "<Choose Data Flow Task>" entry added by
                ' LoadDataFlowTasksLookupEdit.
                If dataFlowTaskid = "0" Then
                    mSetDataflowTask = False
                    MessageBox.Show("You must select a data flow task")
                    Return
                End If
                ' Executables are indexed here by the task host ID string stored as the lookup
                ' value.
                Dim th As TaskHost = packageExecutables(dataFlowTaskid)

                If ((TypeOf (th.InnerObject) Is MainPipe)) Then
                    Dim flowlet As MainPipe = CType(th.InnerObject, MainPipe)

                    ' If any component other than the placeholder source has an asynchronous
                    ' output, this component's first output is made asynchronous too, with no
                    ' synchronous input and exclusion group 0. Otherwise an output that is
                    ' currently asynchronous loses its columns and becomes synchronous on the
                    ' first input with exclusion group 1.
                    If DoAnyAsynchOutputsExist(flowlet) Then
                        mMetaData.OutputCollection(0).SynchronousInputID = 0
                        mMetaData.OutputCollection(0).ExclusionGroup = 0
                    ElseIf mMetaData.OutputCollection(0).SynchronousInputID = 0 Then
                        mMetaData.OutputCollection(0).OutputColumnCollection.RemoveAll()
                        mMetaData.OutputCollection(0).SynchronousInputID = mMetaData.InputCollection(0).ID
                        mMetaData.OutputCollection(0).ExclusionGroup = 1
                    End If
                    ' Only shows a message and clears the task lookup, which re-enters
                    ' EditValueChanged with Nothing and returns; the end points are still searched
                    ' below.
                    ValidateNuggetInNugget(flowlet)
                    ' FindStart and FindEnd throw when their component is missing or duplicated;
                    ' the Catch below reports it.
                    mStartOutput = FindStart(flowlet)
                    If mStartOutput IsNot Nothing Then
                        mEndInput = FindEnd(flowlet)
                    End If
                End If
                ' Both stay Nothing when the selected executable is not a data flow task, so these
                ' checks also cover that case.
                If mStartOutput Is Nothing Then
                    Throw New Exception("Could not find the place holder source component in " + th.Name + ". Choose another data flow task that contains the place holder source.")
                End If
                If mEndInput Is Nothing Then
                    Throw New Exception("Could not find the terminator destination component in " + th.Name + ". Choose another data flow task that contains the terminator destination.")
                End If
                ' Marks the task as usable only when a task is still selected, which
                ' ValidateNuggetInNugget may have cleared.
                mSetDataflowTask = ChooseDataFlowTaskLookupEdit.EditValue IsNot Nothing
            End If
        Catch ex As Exception
            mSetDataflowTask = False
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


    ''' <summary>
    ''' Restores in dependency order: location first, then path and password, then the package, then
    ''' task, variables, connection managers and output names. Everything after the location runs
    ''' only when a package path was saved.
    ''' </summary>
    Private Sub LoadSavedProperties()
        Dim packageLocationProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(mMetaData.CustomPropertyCollection, "PackageLocation")
        If packageLocationProperty IsNot Nothing AndAlso packageLocationProperty.Value.ToString().Length > 0 Then
            ' The location must be set before loading, because LoadTargetPackage reads the combo
            ' to choose file or server loading.
            PackageLocationComboBox.EditValue = CType(CInt(packageLocationProperty.Value), Enums.SSISStorageLocation)
        End If

        Dim dataFlowNuggetProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(mMetaData.CustomPropertyCollection, "DataFlowNuggetPackage")
        If dataFlowNuggetProperty IsNot Nothing AndAlso dataFlowNuggetProperty.Value.ToString().Length > 0 Then
            PackagePathTextbox.Text = dataFlowNuggetProperty.Value.ToString()
            ' Matching mCurrentPath keeps the Leave handler from loading the package again.
            mCurrentPath = PackagePathTextbox.Text

            Dim dataFlowNuggetPasswordProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(mMetaData.CustomPropertyCollection, "DataFlowNuggetPackagePassword")
            If dataFlowNuggetPasswordProperty IsNot Nothing AndAlso dataFlowNuggetPasswordProperty.Value.ToString().Length > 0 Then
                PasswordTextbox.Text = dataFlowNuggetPasswordProperty.Value.ToString()
            End If

            ' LoadTargetPackage clears every grid and the task list, so all saved mappings are
            ' applied after it.
            LoadTargetPackage()

            'DataFlowTaskID
            Dim dataFlowTaskIdProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(mMetaData.CustomPropertyCollection, "DataFlowTaskID")
            If dataFlowTaskIdProperty IsNot Nothing AndAlso _
               dataFlowTaskIdProperty.Value.ToString().Length > 0 AndAlso _
               targetPackage IsNot Nothing Then
                ' Setting the saved ID raises the task lookup handler, which already loads end
                ' points and all lists. The following calls load the end points again, which
                ' resets mInputMappings, and rebuild the input grid from the saved MappedColumnID
                ' values.
                LoadDataFlowTasksLookupEdit(targetPackage.Executables, Convert.ToString(dataFlowTaskIdProperty.Value))
                LoadStartAndEndPoints(Convert.ToString(dataFlowTaskIdProperty.Value))
                LoadFlowletInputLookupEdit()
                LoadInputsGrid()
            End If


            'VariableMappings
            Dim variableMapProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(mMetaData.CustomPropertyCollection, "VariableMappings")
            If variableMapProperty IsNot Nothing AndAlso variableMapProperty.Value.ToString().Length > 0 Then
                Try
                    ' A deserialization failure is reported and the remaining properties are still
                    ' restored.
                    Dim variableMappings As List(Of SimpleMapping) = SharedMethods.DeserializeListObject(Of SimpleMapping)(variableMapProperty.Value.ToString())
                    LoadFlowletVariablesCombobox()
                    ' forceRefresh replaces the grid built by the task handler with one whose
                    ' targets come from the saved mappings.
                    LoadVariablesGrid(variableMappings, True)
                Catch ex As Exception
                    MessageHandler.ShowMessage("Could not load variable mappings. Error was: " + ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try
            End If

            'ConnectionManagerMappings
            Dim connMapProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(mMetaData.CustomPropertyCollection, "ConnectionManagerMappings")
            If connMapProperty IsNot Nothing AndAlso connMapProperty.Value.ToString().Length > 0 Then
                Try
                    Dim connMappings As List(Of SimpleMapping) = SharedMethods.DeserializeListObject(Of SimpleMapping)(connMapProperty.Value.ToString())

                    ' The combo fills only if still empty; the grid is forced to rebuild with the
                    ' saved targets.
                    LoadFlowletConnectionManagersCombobox()
                    LoadConnectionManagersGrid(connMappings, True)
                Catch ex As Exception
                    MessageHandler.ShowMessage("Could not load connection manager mappings. Error was: " + ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try
            End If

            ' Each existing output column tagged with "OutputColumnName" becomes a row from that
            ' nugget column name to its current output name. Example: an output column "CustName"
            ' tagged "Name" yields the row Name to CustName, which LoadOutputsGrid keeps as the
            ' target.
            Dim outputGridSource As New List(Of SimpleMapping)
            For Each output As IDTSOutputColumn100 In mMetaData.OutputCollection(0).OutputColumnCollection
                Dim outputColumnNameProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(output.CustomPropertyCollection, "OutputColumnName")
                If outputColumnNameProperty IsNot Nothing AndAlso outputColumnNameProperty.Value.ToString().Length > 0 Then
                    Dim mapping As New SimpleMapping
                    mapping.SourceObject = outputColumnNameProperty.Value.ToString()
                    mapping.TargetObject = output.Name
                    outputGridSource.Add(mapping)
                End If
            Next


            LoadOutputsGrid(outputGridSource, True)
        End If

    End Sub

    ''' <summary>
    ''' Case-insensitive name test, so "ID" and "id" count as the same column.
    ''' </summary>
    Private Function DoesColumnExistInOutput(ByVal output As IDTSOutput100, ByVal columnName As String) As Boolean
        For Each outputColumn As IDTSOutputColumn100 In output.OutputColumnCollection
            If String.Compare(outputColumn.Name, columnName, True) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' For an asynchronous output, clears the columns and recreates one per terminator virtual
    ''' input column, each tagged with "OutputColumnName". Each grid row then renames its matching
    ''' column or creates a new one typed from the terminator column. Finally columns whose names
    ''' match no grid target are removed.
    ''' </summary>
    Private Sub SaveColumnMappings()
        Dim mappings As List(Of SimpleMapping) = OutputGridControl.DataSource
        Dim start As IDTSOutput100 = mMetaData.OutputCollection(0)
        ' SynchronousInputID 0 marks an asynchronous output, which needs its own column set.
        If start.SynchronousInputID = 0 Then
            start.OutputColumnCollection.RemoveAll()
            ' start over with cloning the end columns.
            For Each column As IDTSVirtualInputColumn100 In mEndInput.GetVirtualInput.VirtualInputColumnCollection
                ' Duplicate names are skipped case-insensitively; two upstream columns both named
                ' "ID" yield a single output column.
                If Not DoesColumnExistInOutput(start, column.Name) Then
                    Dim newColumn As IDTSOutputColumn100 = start.OutputColumnCollection.New()
                    newColumn.Name = column.Name
                    newColumn.SetDataTypeProperties(column.DataType, column.Length, column.Precision, column.Scale, column.CodePage)
                    SharedMethods.CreateCustomPropertyInCollection(newColumn.CustomPropertyCollection, "OutputColumnName", "", column.Name)
                End If

            Next
        End If

        ' Set the output name and column name properties for each.
        Dim columnsToRemove As New List(Of Integer)
        ' Rows match columns by their "OutputColumnName" tag with an exact, case-sensitive
        ' comparison, unlike the removal pass below.
        For Each mapping As SimpleMapping In mappings
            Dim foundColumn As Boolean = False
            For Each column As IDTSOutputColumn100 In start.OutputColumnCollection
                Dim outputColumnNameProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(column.CustomPropertyCollection, "OutputColumnName")

                If outputColumnNameProperty IsNot Nothing AndAlso outputColumnNameProperty.Value.ToString() = mapping.SourceObject Then
                    foundColumn = True
                    ' Both the early exit and the jump skip the creation block, because
                    ' foundColumn is already True.
                    If column.Name = mapping.TargetObject Then Exit For
                    column.Name = mapping.TargetObject
                    GoTo OutputColumnWasNameChanged
                End If
            Next
            If Not foundColumn Then
                ' A row with no tagged column gets a new column named by its target, typed from
                ' the terminator column whose name equals the row's source.
                Dim mappedVirtualColumn As IDTSVirtualInputColumn100 = mEndInput.GetVirtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByName(String.Empty, mapping.SourceObject)
                Dim newColumn As IDTSOutputColumn100 = start.OutputColumnCollection.New
                newColumn.Name = mapping.TargetObject
                newColumn.SetDataTypeProperties(mappedVirtualColumn.DataType, mappedVirtualColumn.Length, mappedVirtualColumn.Precision, mappedVirtualColumn.Scale, mappedVirtualColumn.CodePage)
                SharedMethods.CreateCustomPropertyInCollection(newColumn.CustomPropertyCollection, "OutputColumnName", "", mapping.SourceObject)
            End If
OutputColumnWasNameChanged:
        Next

        ' If an output has been removed, remove it from the pane.
        For Each outputColumn As IDTSOutputColumn100 In start.OutputColumnCollection
            Dim foundColumn As Boolean = False
            For Each sm As SimpleMapping In mappings
                If String.Compare(sm.TargetObject, outputColumn.Name, True) = 0 Then
                    foundColumn = True
                End If
            Next
            If Not foundColumn Then
                columnsToRemove.Add(outputColumn.ID)
            End If
        Next
        For Each columnIDToRemove As Integer In columnsToRemove
            start.OutputColumnCollection.RemoveObjectByID(columnIDToRemove)
        Next
    End Sub

    ''' <summary>
    ''' The first missing prerequisite returns its single message at once; past those checks, one
    ''' line is appended per problem. An empty result means the form is valid.
    ''' </summary>
    Private Function ValidateForm() As String
        Dim err As String = String.Empty
        If PackagePathTextbox.Text.Trim().Length = 0 Then
            Return "You must choose a package"
        ElseIf targetPackage Is Nothing Then
            Return "You must choose a valid package"
        ElseIf (ChooseDataFlowTaskLookupEdit.EditValue Is Nothing OrElse ChooseDataFlowTaskLookupEdit.EditValue.ToString() = "0") Then
            Return "You must select the data flow task."
        ElseIf InputColumnsLookupEdit.DataSource Is Nothing Then
            Return "You must map the input columns before saving."
        ElseIf OutputGridControl.DataSource Is Nothing Then
            Return "You must map the output columns before saving."
        ElseIf CInt(PackageLocationComboBox.EditValue) <> 1 AndAlso ConnectionManagerCombobox.Text = SelectConnectionManager Then
            Return "Choose a connection manager for the package location."
        End If

        ' Every nugget column in the lookup, skipping the "<ignore>" entry whose value is empty,
        ' must be chosen by some input row; IDs compare as integers. Example: lookup column 42
        ' with no row mapped to 42 adds a message.
        For Each item As ListItem In InputColumnsLookupEdit.DataSource
            If (Not String.IsNullOrEmpty(item.Value.ToString())) Then
                Dim found As Boolean = False
                For Each mapping As ExternalColumnMapping In Me.mInputMappings
                    If ((Not String.IsNullOrEmpty(mapping.ExternalColumnIdentifer.ToString()) AndAlso Not String.IsNullOrEmpty(item.Value.ToString())) AndAlso ((Convert.ToInt32(item.Value) = Convert.ToInt32(mapping.ExternalColumnIdentifer)))) Then
                        found = True
                    End If
                Next
                If Not found Then
                    err += String.Format("The Data Flow Nugget column '{0}' needs to be mapped to an input column.", item.Text) + vbCrLf
                End If
            End If
        Next

        Dim usedExternalColumns As New List(Of String)
        ' ensure that a column is used only once
        For Each mapping As ExternalColumnMapping In Me.mInputMappings
            If (Not String.IsNullOrEmpty(mapping.ExternalColumnIdentifer.ToString()) AndAlso mapping.ExternalColumnIdentifer.ToString() <> "0") Then
                If usedExternalColumns.Contains(mapping.ExternalColumnIdentifer.ToString()) Then
                    err += String.Format("The Data Flow Nugget column '{0}' can only be mapped to one input column.", FindNuggetColumnById(mapping.ExternalColumnIdentifer.ToString()).Text) + vbCrLf
                Else
                    usedExternalColumns.Add(mapping.ExternalColumnIdentifer.ToString())
                End If
            End If
        Next

        Dim usedVariableColumns As New List(Of String)
        ' ensure that a variable is used only once
        For Each mapping As SimpleMapping In VariablesGridControl.DataSource
            If (Not String.IsNullOrEmpty(mapping.TargetObject) AndAlso mapping.TargetObject <> "<ignore>") Then

                If usedVariableColumns.Contains(mapping.TargetObject) Then
                    err += String.Format("The Data Flow Nugget variable '{0}' can only be mapped to one variable.", mapping.TargetObject) + vbCrLf
                Else
                    usedVariableColumns.Add(mapping.TargetObject)
                End If
            End If
        Next

        Dim usedConnectionManagerColumns As New List(Of String)
        ' ensure that a connection manager is used only once
        For Each mapping As SimpleMapping In ConnectionManagersGridControl.DataSource
            If (Not String.IsNullOrEmpty(mapping.TargetObject) AndAlso mapping.TargetObject <> "<ignore>") Then
                If usedConnectionManagerColumns.Contains(mapping.TargetObject) Then
                    err += String.Format("The Data Flow Nugget connection manager '{0}' can only be mapped to one variable.", mapping.TargetObject) + vbCrLf
                Else
                    usedConnectionManagerColumns.Add(mapping.TargetObject)
                End If
            End If
        Next

        Return err
    End Function

    ''' <summary>
    ''' Returns the lookup entry whose value text equals id, or Nothing when there is none.
    ''' </summary>
    Private Function FindNuggetColumnById(ByVal id As String) As ListItem
        For Each item As ListItem In InputColumnsLookupEdit.DataSource
            If (item.Value.ToString() = id) Then
                Return item
            End If
        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' Clears every grid, the task list and mSetDataflowTask, then loads the package from a file or
    ''' from a server through the selected connection manager and fills the task list. Load errors
    ''' are reported in one message instead of being thrown.
    ''' </summary>
    Private Sub LoadTargetPackage(Optional loadConnectionsAndVariables As Boolean = True)
        Dim pkgApp As New Microsoft.SqlServer.Dts.Runtime.Application()
        Dim pkgFileName = PackagePathTextbox.Text.Trim()
        Dim passwordSuccessful As Boolean = False
        Me.mSetDataflowTask = False
        InputsGridControl.DataSource = Nothing
        OutputGridControl.DataSource = Nothing
        ConnectionManagersGridControl.DataSource = Nothing
        VariablesGridControl.DataSource = Nothing
        ChooseDataFlowTaskLookupEdit.Properties.DataSource = Nothing
        ChooseDataFlowTaskLookupEdit.EditValue = Nothing

        Dim locationType As Enums.SSISStorageLocation = CType(CInt(PackageLocationComboBox.EditValue), Enums.SSISStorageLocation)

        Try
            ' Repeats until a load succeeds; the password branch below also ends the loop after
            ' its nested load.
            While (Not passwordSuccessful)
                Try
                    ' only pass a password when one was entered
                    If (PasswordTextbox.Text.Trim().Length > 0) Then
                        pkgApp.PackagePassword = PasswordTextbox.Text
                    End If

                    If locationType = Enums.SSISStorageLocation.File_System Then
                        ShowLoading(String.Empty, "Loading Package...")
                        targetPackage = pkgApp.LoadPackage(pkgFileName, Nothing)
                    ElseIf locationType = Enums.SSISStorageLocation.SQL_Server Then
                        Dim cm As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = mConnections(ConnectionManagerCombobox.Text)

                        ' The server part is the text before the first backslash and only its
                        ' length is used; the rest is the package path. Example: "srv\Folder\Pkg"
                        ' gives "Folder\Pkg". Text without a backslash makes Substring throw,
                        ' which ends in the error message.
                        Dim serverName = pkgFileName.Substring(0, pkgFileName.IndexOf("\"))
                        Dim packagePath = pkgFileName.Substring(serverName.Length + 1)

                        ' The connection is released in Finally whether or not the server load
                        ' succeeds.
                        Dim rawConnection As Object = cm.AcquireConnection(Nothing)
                        Try
                            targetPackage = pkgApp.LoadFromSqlServer2(packagePath, rawConnection, Nothing)
                        Finally
                            cm.ReleaseConnection(rawConnection)
                        End Try
                    End If

                    Dim packageExecutables = targetPackage.Executables

                    LoadDataFlowTasksLookupEdit(packageExecutables)

                    passwordSuccessful = True
                Catch ex As Exception
                    ' An error whose message contains this code is handled by asking for a
                    ' password and loading again through a nested call with it; cancelling
                    ' rethrows to the outer error message.
                    If (ex.Message.Contains("C0014037")) Then
                        ' prompt for password
                        HideLoading()

                        Dim pass As PasswordForm = New PasswordForm()
                        If pass.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            PasswordTextbox.Text = pass.PasswordTextbox.Text
                            LoadTargetPackage(False)
                            passwordSuccessful = True
                        Else
                            Throw
                        End If
                    Else
                        Throw
                    End If
                End Try
            End While
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while loading the package: " + ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            HideLoading()
        End Try

    End Sub

    ''' <summary>
    ''' Lists the data flow tasks directly in the given executables, after a first entry with value
    ''' 0, and binds them with a hidden ID column and a visible name column. A non-empty selectedId
    ''' becomes the selected value, which raises the task lookup handler.
    ''' </summary>
    Private Sub LoadDataFlowTasksLookupEdit(ByVal packageExecutables As Executables, Optional ByVal selectedId As String = "")
        ChooseDataFlowTaskLookupEdit.Properties.Columns.Clear()
        Dim sourceOutputs As New List(Of ListItem)
        sourceOutputs.Add(New ListItem() With {.Value = 0, .Text = "<Choose Data Flow Task>"})
        Dim executableEnumerator As ExecutableEnumerator = packageExecutables.GetEnumerator()

        While (executableEnumerator.MoveNext())
            Dim th As TaskHost = TryCast(executableEnumerator.Current(), TaskHost)

            ' Only task hosts whose inner object is a data flow pipeline are offered.
            If (th IsNot Nothing AndAlso TypeOf th.InnerObject Is MainPipe) Then
                Dim li As New ListItem With {.Value = th.ID, .Text = th.Name}
                sourceOutputs.Add(li)
            End If
        End While

        With Me.ChooseDataFlowTaskLookupEdit.Properties
            Dim cIndex = 0

            .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            .Columns(cIndex).Visible = False
            cIndex = cIndex + 1
            .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            .Columns(cIndex).Caption = "Input Columns"

            .DisplayMember = "Text"
            .ValueMember = "Value"

            .DataSource = sourceOutputs
        End With
        Me.ChooseDataFlowTaskLookupEdit.Enabled = True
        If (Not String.IsNullOrEmpty(selectedId)) Then
            Me.ChooseDataFlowTaskLookupEdit.EditValue = selectedId
        End If


    End Sub

    ''' <summary>
    ''' Returns the components of the given class ID whose "UserComponentTypeName" property equals
    ''' the given name, ignoring case, or starts with it when partialMatch is True. Example: "A.B"
    ''' matches "A.B" and, with prefix matching, "A.B.C".
    ''' </summary>
    Private Function FindMatchingComponents(ByVal flowlet As MainPipe, ByVal componentClassId As String, Optional ByVal userComponentTypeName As String = "", Optional ByVal partialMatch As Boolean = True) As IEnumerable(Of IDTSComponentMetaData100)
        Dim components As List(Of IDTSComponentMetaData100) = New List(Of IDTSComponentMetaData100)
        For i = 0 To flowlet.ComponentMetaDataCollection.Count - 1
            Dim componentMetaData As IDTSComponentMetaData100 = flowlet.ComponentMetaDataCollection(i)
            If componentMetaData.ComponentClassID = componentClassId Then
                If String.IsNullOrEmpty(userComponentTypeName) Then
                    components.Add(componentMetaData)
                End If
                Dim custom As String = componentMetaData.CustomPropertyCollection("UserComponentTypeName").Value.ToString()
                If userComponentTypeName.Equals(custom, StringComparison.OrdinalIgnoreCase) Then
                    components.Add(componentMetaData)
                ElseIf partialMatch AndAlso custom.StartsWith(userComponentTypeName, StringComparison.OrdinalIgnoreCase) Then
                    components.Add(componentMetaData)
                End If
            End If
        Next
        Return components
    End Function

    ''' <summary>
    ''' True when any component with outputs, other than the placeholder source, has an output with
    ''' no synchronous input. The placeholder source is skipped because its own output would
    ''' otherwise always make the result True.
    ''' </summary>
    Private Function DoAnyAsynchOutputsExist(ByVal flowlet As MainPipe) As Boolean
        For Each component As IDTSComponentMetaData100 In flowlet.ComponentMetaDataCollection
            Dim placeholderSourceName As String = "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource"
            If component.OutputCollection.Count > 0 Then
                If component.ComponentClassID = "{2E42D45B-F83C-400F-8D77-61DDE6A7DF29}" Then
                    Dim custom As String = component.CustomPropertyCollection("UserComponentTypeName").Value.ToString()
                    ' Recognizes the placeholder source by the same exact-or-prefix test that
                    ' FindMatchingComponents uses.
                    If (placeholderSourceName.Equals(custom, StringComparison.OrdinalIgnoreCase) OrElse custom.StartsWith(placeholderSourceName, StringComparison.OrdinalIgnoreCase)) Then
                        Continue For
                    End If
                End If
                For Each output As IDTSOutput100 In component.OutputCollection
                    If output.SynchronousInputID = 0 Then
                        Return True
                    End If
                Next
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Requires exactly one placeholder source in the task and returns its first output; zero or
    ''' several raise an exception with a matching message.
    ''' </summary>
    Private Function FindStart(ByVal flowlet As MainPipe) As IDTSOutput100
        Dim components As IEnumerable(Of IDTSComponentMetaData100) = FindMatchingComponents(flowlet, "{2E42D45B-F83C-400F-8D77-61DDE6A7DF29}", "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource")
        If (components.Count = 0) Then
            Throw New Exception("The data flow nugget does not contain a Placeholder Source component.")
        ElseIf (components.Count <> 1) Then
            Throw New Exception("The data flow nugget can have one and only one Placeholder Source component.")
        End If

        For Each comp As IDTSComponentMetaData100 In components
            Return comp.OutputCollection(0)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A task that itself contains this kind of transform is rejected by a message and by clearing
    ''' the task selection.
    ''' </summary>
    Private Sub ValidateNuggetInNugget(ByVal flowlet As MainPipe)
        Dim components As IEnumerable(Of IDTSComponentMetaData100) = FindMatchingComponents(flowlet, "{2E42D45B-F83C-400F-8D77-61DDE6A7DF29}", "ZENMEFEN.TaskFactory.DynamicData.DataFlowNugget")
        If components.Count > 0 Then
            MessageHandler.ShowMessage("The Data Flow you have selected contains an additional Data Flow Nugget Transform. Please select a different Data Flow.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ChooseDataFlowTaskLookupEdit.EditValue = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Requires exactly one terminator destination in the task and returns its first input; zero or
    ''' several raise an exception.
    ''' </summary>
    Private Function FindEnd(ByVal flowlet As MainPipe) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInput100
        Dim components As IEnumerable(Of IDTSComponentMetaData100) = FindMatchingComponents(flowlet, "{2E42D45B-F83C-400F-8D77-61DDE6A7DF29}", "ZENMEFEN.TaskFactory.TerminatorDestination.TerminatorDestination")
        If (components.Count = 0) Then
            Throw New Exception("The nugget package does not contain a Terminator Destination component.")
        ElseIf (components.Count <> 1) Then
            Throw New Exception("The nugget package can have one and only one Terminator Destination component.")
        End If
        For Each comp As IDTSComponentMetaData100 In components
            Return comp.InputCollection(0)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' All five panels are sent back and the chosen one brought forward, so only that step's panel
    ''' shows; the description label follows the step.
    ''' </summary>
    Private Sub ShowHidePanels(ByVal currentStep As PageSteps)
        Dim panelToBringToFront As DevExpress.XtraEditors.PanelControl = Nothing
        Dim descriptionLabelText As String = String.Empty
        Me.MapInputsPanel.SendToBack()
        Me.FlowletPanel.SendToBack()
        Me.MapOutletPanel.SendToBack()
        Me.VariablesPanel.SendToBack()
        Me.ConnectionManagersPanel.SendToBack()

        Select Case currentStep
            Case PageSteps.ChooseFlowlet
                panelToBringToFront = Me.FlowletPanel
                descriptionLabelText = "Choose the package that contains the data flow task which has Placeholder Source and Terminator Destination that will be used as the starting and ending points for this Data Flow Nugget Transform. You must choose a Data Flow Task that contains both a Placeholder Source and Terminator Destination."
            Case PageSteps.MapInputs
                panelToBringToFront = Me.MapInputsPanel
                descriptionLabelText = "In this step you must map all of the input columns from the Data Flow Nugget Transform package."
            Case PageSteps.ShowOutputs
                panelToBringToFront = Me.MapOutletPanel
                descriptionLabelText = "In this step you can rename output columns from the Data Flow Nugget Package."
            Case PageSteps.MapVariables
                panelToBringToFront = Me.VariablesPanel
                descriptionLabelText = "In this step you can map variables from this package to variables in the Data Flow Nugget Transform package."
            Case PageSteps.MapConnectionManagers
                panelToBringToFront = Me.ConnectionManagersPanel
                descriptionLabelText = "In this step you can map connection managers from this package to connection managers in the Data Flow Nugget Transform package."

        End Select
        DescriptionLabel.Text = descriptionLabelText
        panelToBringToFront.BringToFront()
    End Sub

    ''' <summary>
    ''' Fills the grid's target choices with "&lt;ignore&gt;" and the non-System, writable variables
    ''' of the chosen task as "Namespace::Name". An existing list is kept unless forceClear is True.
    ''' </summary>
    Private Sub LoadFlowletVariablesCombobox(Optional ByVal forceClear As Boolean = False)
        If forceClear Then FlowletsVariableCombobox.Items.Clear()
        If FlowletsVariableCombobox.Items.Count = 0 Then
            FlowletsVariableCombobox.Items.Clear()
            FlowletsVariableCombobox.Items.Add("<ignore>")
            If ChooseDataFlowTaskLookupEdit.EditValue IsNot Nothing AndAlso Not String.IsNullOrEmpty(ChooseDataFlowTaskLookupEdit.EditValue.ToString()) Then
                Dim flowletParent As DtsContainer = CType(targetPackage.Executables(ChooseDataFlowTaskLookupEdit.EditValue.ToString()), DtsContainer)
                Dim vares As VariableEnumerator = flowletParent.Variables.GetEnumerator()
                While vares.MoveNext()
                    Dim var As Microsoft.SqlServer.Dts.Runtime.Variable = vares.Current

                    If Not var.Namespace = "System" AndAlso Not var.ReadOnly Then
                        FlowletsVariableCombobox.Items.Add(var.Namespace + "::" + var.Name)
                    End If
                End While
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the first mapping whose target equals value, ignoring case, or Nothing.
    ''' </summary>
    Private Function FindMappingByTarget(ByVal mappings As List(Of SimpleMapping), ByVal value As String) As SimpleMapping
        For Each mapping As SimpleMapping In mappings
            If String.Compare(mapping.TargetObject, value, True) = 0 Then
                Return mapping
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first mapping whose source equals value, ignoring case, or Nothing.
    ''' </summary>
    Private Function FindMappingBySource(ByVal mappings As List(Of SimpleMapping), ByVal value As String) As SimpleMapping
        For Each mapping As SimpleMapping In mappings
            If String.Compare(mapping.SourceObject, value, True) = 0 Then
                Return mapping
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds one row per non-System variable of this package, unlike the combobox, which also
    ''' drops read-only ones. The target comes from a saved mapping with the same source, else
    ''' "&lt;ignore&gt;". Example: saved "User::Count" to "User::Total" gives that row the target
    ''' "User::Total".
    ''' </summary>
    Private Sub LoadVariablesGrid(Optional ByVal variableMappings As List(Of SimpleMapping) = Nothing, Optional ByVal forceRefresh As Boolean = False)
        If forceRefresh Then
            VariablesGridControl.DataSource = Nothing
        End If
        If VariablesGridControl.DataSource Is Nothing Then
            Dim sourceOutputs As List(Of SimpleMapping) = New List(Of SimpleMapping)
            Dim vares As VariableEnumerator = mVariables.GetEnumerator()
            While vares.MoveNext()
                Dim var As Microsoft.SqlServer.Dts.Runtime.Variable = vares.Current

                If var.Namespace <> "System" Then
                    Dim sm As New SimpleMapping()
                    sm.SourceObject = var.Namespace + "::" + var.Name
                    If variableMappings IsNot Nothing Then
                        Dim mapping As SimpleMapping = FindMappingBySource(variableMappings, sm.SourceObject)
                        If mapping IsNot Nothing Then
                            sm.TargetObject = mapping.TargetObject
                        Else
                            sm.TargetObject = "<ignore>"
                        End If
                    Else
                        sm.TargetObject = "<ignore>"
                    End If
                    sourceOutputs.Add(sm)
                End If
            End While
            VariablesGridControl.DataSource = sourceOutputs
        End If
    End Sub

    ''' <summary>
    ''' Target choices are "&lt;ignore&gt;" plus the name of each connection manager in the loaded
    ''' package; an existing list is kept unless forceClear is True.
    ''' </summary>
    Private Sub LoadFlowletConnectionManagersCombobox(Optional ByVal forceClear As Boolean = False)
        If forceClear Then
            ConnectionManagerRepositoryCombobox.Items.Clear()
        End If
        If ConnectionManagerRepositoryCombobox.Items.Count = 0 Then
            ConnectionManagerRepositoryCombobox.Items.Clear()
            ConnectionManagerRepositoryCombobox.Items.Add("<ignore>")
            Dim connEnum As ConnectionEnumerator = targetPackage.Connections.GetEnumerator()
            While connEnum.MoveNext()
                Dim connMan As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = connEnum.Current
                ConnectionManagerRepositoryCombobox.Items.Add(connMan.Name)
            End While
        End If
    End Sub

    ''' <summary>
    ''' One row per connection manager of this package, taking its saved target by source name or
    ''' "&lt;ignore&gt;"; an existing grid is kept unless forceRefresh is True.
    ''' </summary>
    Private Sub LoadConnectionManagersGrid(Optional ByVal connMappings As List(Of SimpleMapping) = Nothing, Optional ByVal forceRefresh As Boolean = False)
        If forceRefresh Then
            ConnectionManagersGridControl.DataSource = Nothing
        End If
        If Me.ConnectionManagersGridControl.DataSource Is Nothing Then
            Dim sourceOutputs As List(Of SimpleMapping) = New List(Of SimpleMapping)
            Dim connEnum As ConnectionEnumerator = mConnections.GetEnumerator()
            While connEnum.MoveNext()
                Dim cm As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = connEnum.Current
                Dim sm As New SimpleMapping()
                sm.SourceObject = cm.Name
                If connMappings IsNot Nothing Then
                    Dim mapping As SimpleMapping = FindMappingBySource(connMappings, sm.SourceObject)
                    If mapping IsNot Nothing Then
                        sm.TargetObject = mapping.TargetObject
                    Else
                        sm.TargetObject = "<ignore>"
                    End If

                Else
                    sm.TargetObject = "<ignore>"
                End If

                sourceOutputs.Add(sm)

            End While
            ConnectionManagersGridControl.DataSource = sourceOutputs
        End If
    End Sub

    ''' <summary>
    ''' Offers "&lt;ignore&gt;" with an empty value, then each placeholder output column by ID; the
    ''' empty value is what ValidateForm and OKButton_Click treat as unmapped.
    ''' </summary>
    Private Sub LoadFlowletInputLookupEdit(Optional ByVal forceClear As Boolean = False)
        If forceClear Then
            InputColumnsLookupEdit.DataSource = Nothing
        End If
        If InputColumnsLookupEdit.DataSource Is Nothing Then
            Me.InputColumnsLookupEdit.Columns.Clear()
            Dim sourceOutputs As New List(Of ListItem)
            sourceOutputs.Add(New ListItem() With {.Value = "", .Text = "<ignore>"})
            For Each col As IDTSOutputColumn100 In mStartOutput.OutputColumnCollection
                sourceOutputs.Add(New ListItem() With {.Value = col.ID, .Text = FormatColumnName(col)})
            Next

            With Me.InputColumnsLookupEdit
                Dim cIndex = 0

                .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
                .Columns(cIndex).Visible = False
                cIndex = cIndex + 1
                .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
                .Columns(cIndex).Caption = "Column Name | Data Type (Length)"

                .DisplayMember = "Text"
                .ValueMember = "Value"

                .DataSource = sourceOutputs
            End With
        End If
    End Sub

    ''' <summary>
    ''' Length is shown only for numeric, decimal, string and byte types. Example: a DT_WSTR column
    ''' "Name" of length 50 shows "Name | DT_WSTR (50 )".
    ''' </summary>
    Private Function FormatColumnName(ByVal column As IDTSOutputColumn100) As String
        Select Case column.DataType
            Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DECIMAL, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES
                Return column.Name + " | " + column.DataType.ToString() + " (" & column.Length & " )"
            Case Else
                Return column.Name + " | " + column.DataType.ToString()
        End Select
    End Function

    ''' <summary>
    ''' One row per terminator input column, source and target defaulting to the column name or
    ''' taking a saved target. When this component's output is synchronous, columns whose names
    ''' match a placeholder output column, ignoring case, are left out of the grid.
    ''' </summary>
    Private Sub LoadOutputsGrid(Optional ByVal mappings As List(Of SimpleMapping) = Nothing, Optional ByVal forceRefresh As Boolean = False)
        If forceRefresh Then
            OutputGridControl.DataSource = Nothing
        End If
        If OutputGridControl.DataSource Is Nothing Then
            Dim columnMappings As List(Of SimpleMapping) = New List(Of SimpleMapping)
            For Each inputCol As IDTSInputColumn100 In mEndInput.InputColumnCollection
                Dim foundOutput As Boolean = False
                If mMetaData.OutputCollection(0).SynchronousInputID > 0 Then
                    For Each output As IDTSOutputColumn100 In mStartOutput.OutputColumnCollection
                        If String.Compare(inputCol.Name, output.Name, True) = 0 Then
                            foundOutput = True
                        End If
                    Next
                End If
                ' don't allow the default column to map
                If Not foundOutput Then
                    Dim simple As New SimpleMapping()
                    If mappings IsNot Nothing Then
                        Dim mapping As SimpleMapping = FindMappingBySource(mappings, inputCol.Name())
                        If mapping IsNot Nothing Then
                            simple.SourceObject = inputCol.Name()
                            simple.TargetObject = mapping.TargetObject
                        Else
                            simple.SourceObject = inputCol.Name()
                            simple.TargetObject = inputCol.Name()
                        End If
                    Else
                        simple.SourceObject = inputCol.Name()
                        simple.TargetObject = inputCol.Name()
                    End If
                    columnMappings.Add(simple)
                End If

            Next

            OutputGridControl.DataSource = columnMappings
        End If
    End Sub

    ''' <summary>
    ''' Returns the text between the first "[" and the first "]"; "Columns[Name]" gives "Name".
    ''' </summary>
    Private Function GetIndexValue(ByVal refIdPart As String) As String
        Dim openBracket As Integer = refIdPart.IndexOf("[", StringComparison.Ordinal)
        Dim closeBracket As Integer = refIdPart.IndexOf("]", StringComparison.Ordinal)
        Return refIdPart.Substring(openBracket + 1, closeBracket - openBracket - 1)
    End Function

    ''' <summary>
    ''' Takes the third dot-separated part; "Pkg\Task.Inputs[In].Columns[Col]" gives "Col".
    ''' </summary>
    Private Function GetColumnNameFromRefID(ByVal refId As String) As String
        Dim parts As String() = refId.Split(New String() {"."}, StringSplitOptions.None)
        Return GetIndexValue(parts(2))
    End Function


    ''' <summary>
    ''' Builds rows only when mInputMappings is Nothing, one per input column not used read-only.
    ''' Saved "MappedColumnID" values are looked up in the placeholder output; a lookup that throws
    ''' or finds nothing leaves the row unmapped.
    ''' </summary>
    Private Sub LoadInputsGrid()
        If mInputMappings Is Nothing Then
            mInputMappings = New List(Of ExternalColumnMapping)()
            Dim inputColumns As IDTSInputColumnCollection100 = mMetaData.InputCollection(0).InputColumnCollection
            For Each col As IDTSInputColumn100 In inputColumns
                If col.UsageType <> Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSUsageType.UT_READONLY Then
                    Dim inputCol As IDTSInputColumn100 = mMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(col.LineageID)
                    Dim columnMapping As New ExternalColumnMapping()
                    columnMapping.InputColumnIdentifier = inputCol.ID
                    columnMapping.InputColumnName = inputCol.Name
                    columnMapping.InputDataType = inputCol.DataType.ToString()
                    columnMapping.InputLength = inputCol.Length
                    columnMapping.InputPrecision = inputCol.Precision

                    Dim customProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(inputCol.CustomPropertyCollection, "MappedColumnID")
                    If customProp IsNot Nothing AndAlso customProp.Value.ToString().Length > 0 Then
                        Dim externalColumn As IDTSOutputColumn100 = Nothing
                        Try
                            externalColumn = mStartOutput.OutputColumnCollection.FindObjectByID(Convert.ToInt32(customProp.Value))
                        Catch
                        End Try
                        If externalColumn IsNot Nothing Then
                            columnMapping.ExternalColumnIdentifer = externalColumn.ID
                            ' The display text joins name, type and length with "|", as in
                            ' "Name|DT_WSTR|50".
                            columnMapping.ExternalColumnName = externalColumn.Name + "|" + externalColumn.DataType.ToString() + "|" & externalColumn.Length
                        End If
                    End If
                    mInputMappings.Add(columnMapping)
                End If
            Next
        End If

        ' The grid is rebound on every call, including when the cached mappings are reused.
        InputsGridControl.DataSource = mInputMappings
    End Sub

    Private Sub InputColumnsLookupEdit_EditValueChanged(sender As System.Object, e As System.EventArgs) Handles InputColumnsLookupEdit.EditValueChanged

    End Sub
End Class
End Namespace
