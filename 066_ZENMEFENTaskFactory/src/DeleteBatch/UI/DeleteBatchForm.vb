' A Windows Forms dialog for an SSIS data flow component that deletes destination rows in batches.
' It edits the destination ADO.NET connection, the destination table, the command timeout, the
' transaction flag, and a grid that maps upstream input columns to destination columns, with at
' least one key. The constructor reads the component's stored properties into the controls while
' _loadingData is set, and LoadMapping binds _mappings to the grid. The combobox and refresh
' handlers clear or re-read _destinationColumns and _mappings before calling LoadMapping again. On
' save, the settings are written through the design-time wrapper _instance, and the component's
' input and external metadata columns are then rebuilt from _mappings.
Imports System.ComponentModel
Imports ZENMEFEN.TaskFactory.SharedLibrary
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory.UI
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Namespace DeleteBatch.UI
Public Class DeleteBatchForm
    Inherits MappedColumnsBaseForm

    Private _connections As Connections = Nothing
    Private _metadata As IDTSComponentMetaData100 = Nothing
    Private _instance As CManagedComponentWrapper = Nothing
    ''' <summary>
    ''' Input schema table from GetInputSchemaTable; it is only used when PopulateListView has to
    ''' build a fresh mapping list.
    ''' </summary>
    Private _table As DataTable = Nothing
    ''' <summary>
    ''' The list bound to GridControl1. Nothing means "rebuild on the next LoadMapping", which is
    ''' how a connection or table change discards old mappings.
    ''' </summary>
    Private _mappings As List(Of ColumnMapping) = Nothing
    Private _serviceProvider As IServiceProvider
    ''' <summary>
    ''' When True, the next click on the table combobox reloads the table list from the server
    ''' instead of reusing the items already in it.
    ''' </summary>
    Private _populateTablesDropDown As Boolean = False
    ''' <summary>
    ''' The connection name and table name that were last applied.
    ''' ClearMappingsIfConnectionManagerChanged compares the current selections against them to
    ''' detect a change.
    ''' </summary>
    Private _currentADOConnectionManagerName As String = Nothing
    Private _currentTableName As String = Nothing
    ''' <summary>
    ''' Copies of the destination table's columns. Nothing makes LoadMapping query the server again
    ''' for the selected table.
    ''' </summary>
    Private _destinationColumns As List(Of ExternalMetadataColumnCopy)
    ''' <summary>
    ''' Set while controls are filled in code, so the SelectedIndexChanged handlers return at once
    ''' instead of reloading mappings.
    ''' </summary>
    Private _loadingData As Boolean = False
    ''' <summary>
    ''' Every upstream virtual column. It is the full list that the input-column lookup is filtered
    ''' from in SelectedInputColumnChanged.
    ''' </summary>
    Private _inputColumns As List(Of ListItem)
    ''' <summary>
    ''' The setter discards any value, so the help key is always the constant returned by the
    ''' getter.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-deletebatch"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' The connection list is filled before the properties are read, so the stored table and
    ''' mappings are loaded against an already-selected connection. Any failure is shown as a
    ''' message and the form still opens.
    ''' </summary>
    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100,
                   ByVal serviceProvider As IServiceProvider)
        ' A failure to apply the skin is swallowed, so a look-and-feel problem never stops the
        ' dialog from opening.
        Try
            'Set the form skin
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
            'Ignore Error
        End Try
        InitializeComponent()
        Try
            ' Set loading data flag to prevent SelectedIndexChanged events from launching calling code (...)
            _loadingData = True

            'top region
            _connections = connections
            _metadata = metaData
            _serviceProvider = serviceProvider

            ' The component's stored DestinationConnection ID is passed so the matching entry is
            ' preselected in the connection combobox.
            LoadADOConnectionsList(cboDestinationConnectionManager, _connections, GetConnectionManagerID("DestinationConnection", _metadata))

            'set properties
            SetCustomProperties()

            'dialog
            _instance = _metadata.Instantiate

        Catch ex As Exception
            ' _instance is created last. SetCustomProperties and the LoadMapping it calls never
            ' touch _instance, so an exception before this point only skips wrapper creation, and
            ' the error is shown here.
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Me)
        Finally
            ' Set loading data flag to prevent SelectedIndexChanged events from launching calling code (...)
            _loadingData = False

        End Try
    End Sub

    ''' <summary>
    ''' Restores the saved component settings into the controls and then binds the stored mappings.
    ''' It runs only from the constructor, while _loadingData suppresses the combobox events.
    ''' </summary>
    Private Sub SetCustomProperties()
        ' Make sure to load connections before trying to load properties in order
        ' that ADO.net list is populated and lookups can work

        Dim tableName As IDTSCustomProperty100 = _metadata.CustomPropertyCollection("DESTINATION_TABLE_NAME")

        If tableName IsNot Nothing Then
            ' Only the saved table name is added, so the combobox shows it without a server round
            ' trip. _populateTablesDropDown then makes the first click fetch the full table list.
            If Not String.IsNullOrEmpty(tableName.Value.ToString()) Then
                _currentTableName = tableName.Value.ToString()
                cboDestinationTableName.Items.Add(_currentTableName)
                cboDestinationTableName.SelectedIndex = 0
                _populateTablesDropDown = True
                RefreshMetadataButton.Enabled = True
            End If
        End If


        'Load the column mappings
        _mappings = CreateColumnMappingsFromMetadata(_metadata)
        'Listview is populated in table name selected event of screen
        _destinationColumns = GetExternalMetadataCopyFromExternalColumns(_metadata.InputCollection(0).ExternalMetadataColumnCollection)

        ' A missing timeout property, or one with no value, shows as "0".
        Dim commandTimeout As IDTSCustomProperty100 = _metadata.CustomPropertyCollection("COMMAND_TIMEOUT")
        If commandTimeout IsNot Nothing AndAlso commandTimeout.Value IsNot Nothing Then
            CommandTimeoutTextbox.Text = commandTimeout.Value.ToString()
        Else
            CommandTimeoutTextbox.Text = "0"
        End If

        ' The transaction checkbox keeps its designer default unless the property exists and has a
        ' value.
        Dim turnOffTransaction As IDTSCustomProperty100 = _metadata.CustomPropertyCollection("TURN_OFF_INTERNAL_TRANSACTION")
        If turnOffTransaction IsNot Nothing Then
            If turnOffTransaction.Value IsNot Nothing Then
                CommitTransactionCheckbox.Checked = Convert.ToBoolean(turnOffTransaction.Value)
            End If
        End If
        ' _destinationColumns was just filled from the component's external metadata, so
        ' LoadMapping uses those stored columns and does not query the database.
        LoadMapping()
    End Sub

    'load form
    Private Sub Dialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' With no upstream columns there is nothing to map, so the user is told and the form
            ' is closed.
            Dim virtualCollection As IDTSVirtualInputColumnCollection100 = _metadata.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection
            If virtualCollection Is Nothing OrElse virtualCollection.Count = 0 Then
                MessageHandler.ShowMessage("You must add an input with at least one column before using the delete batch transform.", "Add Input", MessageBoxButtons.OK, MessageBoxIcon.Hand, Nothing)
                Me.Close()
            End If

            'TaskHost headers
            TaskNameLabel.Text = "Batch Delete Transform"
            TaskDescriptionLabel.Text = "Configure the properties below to run a batch delete"
            IconPictureBox.Image = My.Resources.DeleteBatch_small

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Me)
            Me.Close()
        End Try
    End Sub

    'method to return connection manager
    Private Function GetConn() As ConnectionManager
        ' Requires a selected item in the connection combobox; a Nothing selection raises an
        ' exception when ToString is called.
        Return (GetSelectedConnectionManager(cboDestinationConnectionManager.SelectedItem.ToString(), _connections))
    End Function

    'show controls
    Private Sub ShowControls()

        ' The table controls are hidden first and then shown, so the net effect is that only the
        ' label and the table combobox end up visible.
        HideDataSourceControls()
        lblDestinationTableName.Visible = True
        cboDestinationTableName.Visible = True

    End Sub

    'hide controls
    Private Sub HideDataSourceControls()
        lblDestinationTableName.Visible = False
        cboDestinationTableName.Visible = False
    End Sub

    'populate listview
    Private Sub PopulateListView()
        ' Builds mappings from the component metadata, the input schema table and the destination
        ' columns only when _mappings is Nothing. An existing list, such as one from metadata or a
        ' refresh, is kept as it is. On error a message is shown and _mappings stays Nothing.
        Dim columnsListView As List(Of ColumnMapping)
        Try
            If _mappings Is Nothing Then
                columnsListView = GetColumnMappingsFromMetaDataTables(_metadata, _table, _destinationColumns)
                _mappings = columnsListView
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage("Failed to load listview with columns: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    'Sets the current table name to be reassigned later
    Private Sub GetCurrentTableName()
        ' With no selected table, the previously remembered name is kept.
        If cboDestinationTableName.SelectedItem IsNot Nothing Then
            _currentTableName = cboDestinationTableName.SelectedItem.ToString()
        End If
    End Sub

    'If the connection manager is changed then wipe out the mappings and force the Grid to requery
    Private Sub ClearMappingsIfConnectionManagerChanged()
        ' Either check sets _mappings to Nothing. For example, if the last table was dbo.A and
        ' dbo.B is now selected, the mappings are discarded so PopulateListView rebuilds them. A
        ' comparison is skipped while no previous name is remembered.
        If _currentADOConnectionManagerName IsNot Nothing Then
            If cboDestinationConnectionManager.SelectedItem IsNot Nothing Then
                If cboDestinationConnectionManager.SelectedItem.ToString() <> _currentADOConnectionManagerName Then
                    _mappings = Nothing
                End If
            End If
        End If

        If _currentTableName IsNot Nothing Then
            If cboDestinationTableName.SelectedItem IsNot Nothing Then
                If cboDestinationTableName.SelectedItem.ToString() <> _currentTableName Then
                    _mappings = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the component's input columns and external metadata columns from the grid rows and
    ''' returns the rows kept. A row is kept only if its destination column exists in the copied
    ''' destination schema; other rows are dropped without error. Every input column is reset first,
    ''' so an exception thrown later leaves the component with its columns already reset. Example:
    ''' rows Id→InId (key), Name→InName and Extra→&lt;ignore&gt; give two read-only input columns
    ''' and return all three rows.
    ''' </summary>
    Private Function CreateMappingsListFromUIElements(ByVal metadata As IDTSComponentMetaData100,
                                                      ByVal listOfColumnMappings As List(Of ColumnMapping),
                                                      ByVal listOfExternalMetadateColumnCopy As List(Of ExternalMetadataColumnCopy)) As List(Of ColumnMapping)
        '--BEGIN Remove all references to mappings
        For Each column As IDTSInputColumn100 In _metadata.InputCollection(0).InputColumnCollection
            ' Clearing every link to external metadata first means only the links set in the loop
            ' below survive.
            column.ExternalMetadataColumnID = 0
        Next
        RemovePropertiesFromInputColumns(metadata)

        Dim returnedColumns As New List(Of ColumnMapping)
        Dim mappedInputIDs As New ArrayList
        Dim keySeleted As Boolean = False

        If listOfColumnMappings IsNot Nothing Then
            Dim input As IDTSInput100 = _metadata.InputCollection(0)
            Dim vInput As IDTSVirtualInput100 = input.GetVirtualInput()

            For Each mapping As ColumnMapping In listOfColumnMappings

                ' The lookup is by exact destination column name. A mapping whose name is not
                ' among the copies is skipped entirely and never counts as a mapped column or a
                ' key.
                Dim externalMetadataColumnCopy As ExternalMetadataColumnCopy = (From emcc In listOfExternalMetadateColumnCopy Where emcc.Name = mapping.DestinationColumn Select emcc).FirstOrDefault
                If externalMetadataColumnCopy IsNot Nothing Then
                    mapping.IsDestinationIdentity = externalMetadataColumnCopy.IsIdentity
                    returnedColumns.Add(mapping)

                    Dim destinationExternalMetadataColumn As IDTSExternalMetadataColumn100
                    Try
                        ' Looking up a name that is not present throws, so the catch creates the
                        ' external metadata column, copying type, length, precision, scale and
                        ' code page from the schema copy.
                        destinationExternalMetadataColumn = input.ExternalMetadataColumnCollection.Item(mapping.DestinationColumn)
                    Catch
                        destinationExternalMetadataColumn = input.ExternalMetadataColumnCollection.New
                        destinationExternalMetadataColumn.Name = mapping.DestinationColumn
                        destinationExternalMetadataColumn.DataType = externalMetadataColumnCopy.DataType
                        destinationExternalMetadataColumn.Length = externalMetadataColumnCopy.Length
                        destinationExternalMetadataColumn.Precision = externalMetadataColumnCopy.Precision
                        destinationExternalMetadataColumn.Scale = externalMetadataColumnCopy.Scale
                        destinationExternalMetadataColumn.CodePage = externalMetadataColumnCopy.CodePage
                    End Try

                    If Not String.IsNullOrEmpty(mapping.InputColumnID) Then
                        ' mappedInputIDs holds each input lineage ID already used, so mapping one
                        ' upstream column to two destination columns is rejected.
                        If Not mappedInputIDs.Contains(mapping.InputColumnID) Then
                            Dim virtualColumn As IDTSVirtualInputColumn100 = vInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(Convert.ToInt32(mapping.InputColumnID))
                            ' Marking the virtual column read-only makes it an input column of the
                            ' component, and the returned column is then linked to the destination
                            ' column and tagged with the key and identity flags.
                            Dim input_column As IDTSInputColumn100 = _instance.SetUsageType(input.ID, vInput, virtualColumn.LineageID, DTSUsageType.UT_READONLY)
                            input_column.ExternalMetadataColumnID = destinationExternalMetadataColumn.ID
                            AddOrUpdateMappingProperty(mapping.DestinationColumn, input_column)
                            AddOrUpdateColumnProperty(mapping.IsKey, input_column, "IsKeyColumn", "Is Column A Key Column")
                            AddOrUpdateColumnProperty(mapping.IsDestinationIdentity, input_column, "IsIdentityColumn", "Is Column An Identity Column")
                            mappedInputIDs.Add(mapping.InputColumnID)

                            If mapping.IsKey Then
                                keySeleted = True
                            End If
                        Else
                            Throw New Exception("The input column '" & mapping.InputColumn & "' is mapped to more than one destination column.")
                        End If
                    Else
                        'Make sure a key is not ignored
                        If mapping.IsKey Then
                            ' A key row must carry an input column, because a key without a source
                            ' value is rejected before saving.
                            Throw New Exception("The selected key column '" & mapping.DestinationColumn & "' cannot have its destination set to <ignore>")
                        End If
                        'It's being ignored - remove any potential mapping properties
                        If Not String.IsNullOrEmpty(mapping.InputColumnID) Then
                            Try
                                Dim existingColumn As IDTSInputColumn100
                                existingColumn = input.InputColumnCollection.GetInputColumnByLineageID(Convert.ToInt32(mapping.InputColumnID))
                                If existingColumn IsNot Nothing Then RemoveMappingPropertyIfExists(existingColumn)
                            Catch
                                ' it just isn't there
                            End Try
                        End If

                    End If

                End If

            Next
            'clean up external metadata columns here just in case
            CleanupExternalMetadataColumns(vInput, input)

            ' After this step an input column without a DestinationColumn property is set back to
            ' ignored, and an external column no longer in _destinationColumns is removed.
            CleanupModifiedInputColumns()
            'Make sure a key has been selected
            If keySeleted = False Then
                ' The key check runs before the mapped-count check. So with no rows mapped at all,
                ' the missing-key message is the one shown.
                Throw New Exception("The mappings do not have a key selected for the destination table. A key must be selected.")
            End If

            If mappedInputIDs.Count > 0 Then
                Return returnedColumns
            Else
                Throw New Exception("You must map at least one column before saving.")
            End If
        Else
            Throw New Exception("The mappings need to be set before saving.")
        End If
    End Function

    Private Sub CleanupModifiedInputColumns()

        ' Removes external metadata columns whose names no longer appear, by ordinal comparison,
        ' in the current destination column copies.
        Dim externalColumnsForRemoval As New List(Of Integer)
        For Each externalMetadataColumn As IDTSExternalMetadataColumn100 In _metadata.InputCollection(0).ExternalMetadataColumnCollection
            Dim exists As Boolean

            exists = _destinationColumns.FirstOrDefault(Function(extColumn) String.CompareOrdinal(extColumn.Name, externalMetadataColumn.Name) = 0) IsNot Nothing

            If exists = False Then
                'it no longer exists at the source
                externalColumnsForRemoval.Add(externalMetadataColumn.ID)
            End If
        Next

        ' IDs are gathered first and removed afterwards, so the collection is not modified while
        ' it is being enumerated.
        For Each id As Integer In externalColumnsForRemoval
            'remove the now redundant external columns
            _metadata.InputCollection(0).ExternalMetadataColumnCollection.RemoveObjectByID(id)
        Next
    End Sub

    ''' <summary>
    ''' Setting a column's usage to UT_IGNORED removes it from the component's input columns. The
    ''' lineage IDs are collected before any change for the same reason as above. All errors are
    ''' swallowed, so this cleanup never blocks a save.
    ''' </summary>
    Private Sub CleanupExternalMetadataColumns(ByVal virtualInput As IDTSVirtualInput100, ByVal input As IDTSInput100)
        Try
            Dim inputColumnsForRemoval As New List(Of Integer)
            For Each existingColumn As IDTSInputColumn100 In input.InputColumnCollection
                Dim colProps As IDTSCustomPropertyCollection100 = existingColumn.CustomPropertyCollection
                Dim [property] As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(colProps, "DestinationColumn")
                If [property] Is Nothing Then
                    'no destination column property - this is an unused column (in other words, it has been set to <ignore>)
                    inputColumnsForRemoval.Add(existingColumn.LineageID)
                End If
            Next

            ' Each column is reset independently, so one column that cannot be reset does not stop
            ' the others.
            For Each id As Integer In inputColumnsForRemoval
                'reset the column so that the ExternalMetadataColumn is removed and all properties reset
                Try
                    Dim virtualColumn As IDTSVirtualInputColumn100 = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(id)
                    Dim input_column As IDTSInputColumn100 = _instance.SetUsageType(input.ID, virtualInput, virtualColumn.LineageID, DTSUsageType.UT_IGNORED)
                Catch
                    ' a column that cannot be reset is skipped; the rest are still reset
                End Try
            Next
        Catch ex As Exception
            'ignore errors
        End Try
    End Sub

    'Execute
    Private Sub BtnSaveClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        Try
            ' The connection and component properties are written inside the validation step, so
            ' they are already applied even when the mapping rebuild below throws.
            Dim valid As Boolean = ValidateTaskProperties()
            If valid = False Then Exit Sub

            ' Any exception from the mapping rebuild, such as a missing key or a duplicate input,
            ' is shown to the user and keeps the dialog open.
            Dim mappingList As List(Of ColumnMapping) = CreateMappingsListFromUIElements(_metadata, _mappings, _destinationColumns)

            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Hide()

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Me)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when no real connection is selected. Otherwise it writes the connection,
    ''' table, timeout and transaction settings to the component and returns True.
    ''' </summary>
    Private Function ValidateTaskProperties() As Boolean
        'the connection manager must be populated
        If cboDestinationConnectionManager.SelectedItem Is Nothing OrElse cboDestinationConnectionManager.SelectedItem.ToString() = SelectConnectionManager Then
            MessageHandler.ShowMessage("You must select a connection manager before saving", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            Return False
        End If
        If cboDestinationConnectionManager.SelectedItem IsNot Nothing Then
            ' The runtime connection gets the extended interface of the chosen connection manager
            ' together with its ID, which ties the component to that manager.
            _metadata.RuntimeConnectionCollection("DestinationConnection").ConnectionManager = DtsConvert.GetExtendedInterface(_connections(cboDestinationConnectionManager.SelectedItem.ToString()))
            _metadata.RuntimeConnectionCollection("DestinationConnection").ConnectionManagerID = _connections(cboDestinationConnectionManager.SelectedItem.ToString()).ID
        End If

        If cboDestinationTableName.SelectedItem IsNot Nothing Then
            _instance.SetComponentProperty("DESTINATION_TABLE_NAME", cboDestinationTableName.SelectedItem.ToString)
        End If

        ' Empty text is stored as 0. Other text is passed as typed, and the Validating handler
        ' only lets non-negative integers leave the textbox.
        If CommandTimeoutTextbox.Text.Length > 0 Then
            _instance.SetComponentProperty("COMMAND_TIMEOUT", CommandTimeoutTextbox.Text)
        Else
            _instance.SetComponentProperty("COMMAND_TIMEOUT", 0)
        End If

        _instance.SetComponentProperty("TURN_OFF_INTERNAL_TRANSACTION", CommitTransactionCheckbox.Checked)

        Return True

    End Function

    'Load mapping
    Private Sub LoadMapping()
        'ready to run

        If cboDestinationConnectionManager.SelectedItem IsNot Nothing Then
            ' Runs only when both a connection and a table are selected. It then refreshes the
            ' input lookup, reuses or re-reads the destination columns, builds mappings if needed
            ' and binds the grid.
            If cboDestinationConnectionManager.SelectedItem.ToString().Length > 0 Then
                If cboDestinationTableName.SelectedItem IsNot Nothing Then
                    ' Order matters: the change check compares against the previously stored
                    ' names, so those names are updated only after it runs.
                    ClearMappingsIfConnectionManagerChanged()
                    GetCurrentTableName()
                    _currentADOConnectionManagerName = cboDestinationConnectionManager.SelectedItem.ToString()
                    _inputColumns = GetListOfVirtualColumns(_metadata)
                    LoadVirtualColumnsIntoLookupEdit(_inputColumns, InputColumnsLookupEdit)

                    If cboDestinationTableName.SelectedItem IsNot Nothing Then
                        If cboDestinationTableName.SelectedItem.ToString().Length > 0 Then
                            Dim destTableResult As String = SharedMethods.FixTableName(cboDestinationTableName.SelectedItem.ToString())

                            ' _destinationColumns is Nothing after a table change, so the
                            ' destination columns are re-read from the server only in that case.
                            If _destinationColumns Is Nothing Then
                                'Populate destination tables columns
                                _destinationColumns = GetDestinationSchemaTableColumns(destTableResult, cboDestinationConnectionManager.SelectedItem.ToString(), _connections)
                            End If

                            _table = GetInputSchemaTable(_metadata)
                            'Load Listview with fields
                            PopulateListView()
                            'Load grid with columns
                            GridControl1.DataSource = _mappings
                            ' On success the method returns here. The message below is reached
                            ' only when the selected table text is empty.
                            Return
                        End If
                    End If
                    MessageHandler.ShowMessage("You must select a table from the 'Destination Table' list", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                End If
            End If
        End If

    End Sub

    'cancel screen
    Private Sub btnCancelNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancelNew.Click
        ' Hiding rather than closing lets the caller read DialogResult from the form instance.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub cboDestinationTableName_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboDestinationTableName.SelectedIndexChanged
        Try
            ' During construction the table is set in code, and this guard keeps that from
            ' re-reading the schema.
            If _loadingData Then Exit Sub

            'reset input destination columns
            _destinationColumns = Nothing
            ' Because _destinationColumns was cleared, LoadMapping re-reads the columns. _mappings
            ' is rebuilt only when the table name differs from the remembered one, so reselecting
            ' the same table keeps the existing mappings.
            LoadMapping()
            RefreshMetadataButton.Enabled = True
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Me)
        End Try

    End Sub

    'hide controls
    Private Sub HideControls()
        HideDataSourceControls()
    End Sub

    'display help text and dialog when connection manager selection changes
    Private Sub cboDestinationConnectionManager_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboDestinationConnectionManager.SelectedIndexChanged
        Try
            If _loadingData Then Exit Sub

            ' The placeholder item hides the table controls and leaves the mappings untouched.
            If cboDestinationConnectionManager.SelectedItem.ToString() = SelectConnectionManager Then
                'show/hide controls
                HideControls()
                Exit Sub
            End If

            If cboDestinationConnectionManager.SelectedItem.ToString() = "<Create New ADO.net Connection>" Then
                ' The create option opens the SSIS connection dialog through the designer's
                ' IDtsConnectionService. If that service is unavailable, execution falls through
                ' to the normal path below.
                Dim dtsConnectionService As IDtsConnectionService = TryCast(_serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
                If dtsConnectionService IsNot Nothing Then
                    ' The returned list holds the connection managers that were created. An empty
                    ' list means the user cancelled, and the selection goes back to the first
                    ' item.
                    Dim connections As ArrayList = dtsConnectionService.CreateConnection("ADO.NET:SQL")
                    If connections IsNot Nothing AndAlso connections.Count > 0 Then
                        Dim connection As ConnectionManager = TryCast(connections(0), ConnectionManager)
                        If connection IsNot Nothing Then
                            ' Only a connection whose creation name contains ADO.NET:SQL is
                            ' selected after the list reloads. Any other kind reloads the list
                            ' with no preselection.
                            If connection.CreationName.Contains("ADO.NET:SQL") Then
                                LoadADOConnectionsList(cboDestinationConnectionManager, _connections, connection.ID)
                            Else
                                MessageHandler.ShowMessage("You must select an ADO.NET that is a SQL Server Database", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                                LoadADOConnectionsList(cboDestinationConnectionManager, _connections, String.Empty)
                            End If
                        Else
                            LoadADOConnectionsList(cboDestinationConnectionManager, _connections, String.Empty)
                        End If
                    Else
                        cboDestinationConnectionManager.SelectedIndex = 0
                    End If
                    Exit Sub
                End If
            End If

            'something has changed
            If GetConn() IsNot Nothing Then
                ' A newly chosen connection means the cached table list may be stale, so the next
                ' click on the table combobox re-queries.
                _populateTablesDropDown = True
                ShowControls()
                MappingsGroup.Enabled = True
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Me)
        End Try
    End Sub

    'Checks the value entered in the length textbox on validation
    Private Sub CommandTimeoutTextboxValidating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles CommandTimeoutTextbox.Validating
        Dim value As Integer = 0
        ' Cancelling the Validating event keeps focus in the textbox. For example, "abc" and "-5"
        ' are refused, while "30" and "0" pass. Empty text also fails TryParse here, even though
        ' the save path would store it as 0.
        If Not Integer.TryParse(CommandTimeoutTextbox.Text, value) Then
            e.Cancel = True
            Exit Sub
        Else
            If value < 0 Then
                e.Cancel = True
            End If
        End If
    End Sub
    Private Sub OnMappingGridRowStyle(sender As Object, e As RowStyleEventArgs) Handles GridView1.RowStyle
        Dim View As GridView = CType(sender, GridView)
        ' Only non-negative row handles are data rows that carry a ColumnMapping; negative handles
        ' are skipped.
        If e.RowHandle >= 0 Then
            ' Highlight the rows that are marked as keys
            Dim mapping As ColumnMapping = CType(View.GetRow(e.RowHandle), ColumnMapping)

            If mapping.IsKey Then
                e.Appearance.BackColor = Color.LightGreen
            Else
                e.Appearance.BackColor = Color.White
            End If


        End If
    End Sub

    Private Sub GetTableNamesInSourceADOConnectionManager(ByVal sender As Object, ByVal e As EventArgs) Handles cboDestinationTableName.Click
        Try
            ' GetConn below needs a real connection, so the placeholder selection ends the handler
            ' before any server call.
            If cboDestinationConnectionManager.SelectedItem.ToString() = SelectConnectionManager Then Exit Sub

            If IsPackageInOfflineMode(GetConn()) Then
                MessageHandler.ShowMessage("Package is in offline mode. Cannot retrieve list of tables.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If

            ' Tables are fetched from the server on the first click and again after the connection
            ' changes. The flag is cleared before loading, and later clicks reuse the filled list.
            If cboDestinationTableName.Items.Count = 0 OrElse _populateTablesDropDown Then
                _populateTablesDropDown = False
                LoadTablesFromConnectionManagerIntoCombobox(GetConn(), cboDestinationTableName, False)
                ' After reloading, the remembered table is reselected. If it is missing from the
                ' new list, FindStringExact returns -1 and nothing is selected.
                If Not String.IsNullOrEmpty(_currentTableName) Then
                    cboDestinationTableName.SelectedIndex = cboDestinationTableName.FindStringExact(_currentTableName)
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    Private Sub RefreshMetadataButton_Click(sender As Object, e As EventArgs) Handles RefreshMetadataButton.Click
        Try

            Dim tableName As String = String.Empty

            If IsPackageInOfflineMode(GetConn()) Then
                MessageHandler.ShowMessage("Package is in offline mode. Cannot retrieve list of tables.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If
            ' The loading indicator is shown before the validation exits, so the Finally block's
            ' HideLoading covers those early returns too.
            ShowLoading("", "Refreshing Metadata...")

            ' reinitialize task metadata and refresh data flow
            If cboDestinationConnectionManager.SelectedItem.ToString() = SelectConnectionManager Then
                MessageHandler.ShowMessage("Please select a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If

            If cboDestinationTableName.SelectedItem Is Nothing Then
                MessageHandler.ShowMessage("Please choose a destination table first", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            Else
                tableName = cboDestinationTableName.SelectedItem.ToString()
            End If


            ' The connection and table name are written to the component before
            ' ReinitializeMetaData, so the component rebuilds its metadata against the currently
            ' selected target.
            SaveConnectionManager(GetConn(), "DestinationConnection", _metadata)

            'Reset the table name
            _metadata.CustomPropertyCollection("DESTINATION_TABLE_NAME").Value = tableName

            ' Connections are acquired only around the reinitialization, and the inner Finally
            ' releases them even when reinitializing throws.
            _instance.AcquireConnections(Nothing)
            Try
                _instance.ReinitializeMetaData()
            Finally
                _instance.ReleaseConnections()
            End Try

            'Clear existing columns from combo boxes and listviews
            InputColumnsLookupEdit.DataSource = Nothing

            'get the new set of columns from the database
            _destinationColumns = GetDestinationSchemaTableColumns(tableName, cboDestinationConnectionManager.SelectedItem.ToString(), _connections)
            ' The existing mappings are merged with the freshly read columns rather than
            ' discarded. Because both lists are now non-null, LoadMapping neither re-queries the
            ' server nor rebuilds the mappings.
            _mappings = RefreshColumnMappingsFromMetadata(_metadata, _mappings, _destinationColumns)
            LoadMapping()
        Catch ex As Exception
            MessageHandler.ShowMessage(String.Format("Could not refresh metadata. Error was: {0}", ex.Message), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        Finally
            HideLoading()
        End Try
    End Sub


    Private Sub SelectedInputColumnChanged(ByVal sender As Object, ByVal e As EventArgs) Handles InputColumnsLookupEdit.Enter

        Try

            ' Runs each time the grid's input-column editor gains focus. It limits the choices to
            ' upstream columns that no row maps yet, plus this editor's own current value. Any
            ' error is ignored and the editor keeps its previous list.
            Dim currentEditor As LookUpEdit = CType(sender, LookUpEdit)

            Dim selectedListItem As ListItem = Nothing
            ' The current text becomes a list item keyed by its lookup value, unless it is empty
            ' or <ignore>.
            If Not String.IsNullOrEmpty(currentEditor.Text) AndAlso Not currentEditor.Text = "<ignore>" Then

                selectedListItem = New ListItem(currentEditor.Text, currentEditor.Properties.GetKeyValueByDisplayText(currentEditor.Text))

            End If

            ' The grid's data source is read back as the mapping list, so every row's current
            ' InputColumnID is seen, including the row being edited.
            Dim columnMappings As List(Of ColumnMapping) = DirectCast(GridControl1.DataSource, List(Of ColumnMapping))
            Dim currentColumns As List(Of ListItem) = _inputColumns.ToList()
            For Each column As ColumnMapping In columnMappings
                If Not String.IsNullOrEmpty(column.InputColumnID) Then
                    ' InputColumnID is compared with the item's Value as text. A row whose ID
                    ' matches no item simply removes nothing.
                    Dim selectedColumn As ListItem = currentColumns.FirstOrDefault(Function(comboItem) comboItem.Value.ToString() = column.InputColumnID)
                    If selectedColumn IsNot Nothing Then currentColumns.Remove(selectedColumn)

                End If
            Next

            ' The row's own column was removed above along with the others, so it is added back to
            ' stay selectable. Example: inputs A, B and C, with rows mapped to A and B, editing
            ' the B row offers <ignore>, B and C.
            If selectedListItem IsNot Nothing Then currentColumns.Add(selectedListItem)

            ReloadInputColumnsComboBox(currentEditor, currentColumns)

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the editor's lookup from scratch: the data source and columns are cleared, then a
    ''' sorted copy of the list is bound with a hidden Value column and a visible Text column.
    ''' </summary>
    Protected Sub ReloadInputColumnsComboBox(ByVal currentEditor As LookUpEdit, ByVal columns As List(Of ListItem))
        currentEditor.Properties.DataSource = Nothing
        currentEditor.Properties.Columns.Clear()
        Dim newList As New List(Of ListItem)
        newList.AddRange(columns.ToArray())
        ' The items are sorted by display text with the culture-aware String.Compare, so order
        ' follows the current culture rather than ordinal order.
        newList.Sort(Function(arg1, arg2) String.Compare(arg1.Text, arg2.Text))
        ' <ignore> is always first and carries an empty Value, which matches the empty
        ' InputColumnID that CreateMappingsListFromUIElements treats as an ignored row.
        newList.Insert(0, New ListItem() With {.Value = "", .Text = "<ignore>"})

        With currentEditor.Properties
            .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            .Columns(0).Visible = False
            .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Input Columns"
            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = newList
        End With

    End Sub
End Class
End Namespace
