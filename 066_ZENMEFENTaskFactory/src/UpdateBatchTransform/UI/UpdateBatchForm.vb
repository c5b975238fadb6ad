' Lets a user configure an SSIS data-flow component that updates a destination table: the
' destination ADO.NET connection, the table, a command timeout, an internal-transaction flag, and
' a grid mapping upstream input columns to destination columns with key flags. The constructor
' fills the controls from the component's saved custom properties and external metadata, then
' PopulateInputTableAndGrid binds the cached columnMappings list to the grid. Changing the
' connection or table, or pressing refresh, clears or reloads the cached destination columns and
' mappings before the grid is rebound. On OK, ValidateInput writes the connection and scalar
' settings, then GetMappings checks the grid and rewrites input column usage, external metadata
' columns and per-column properties through the design-time wrapper. The isLoading flag keeps the
' selection-change handlers idle while the constructor fills the combos.
Imports ZENMEFEN.TaskFactory.SSISExtensions
Imports ZENMEFEN.TaskFactory.SharedQueries
Imports ZENMEFEN.TaskFactory.SharedTasks.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports System.ComponentModel
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory.UpdateBatchTransform
Imports ZENMEFEN.TaskFactory.BulkInserts.Forms
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities

Namespace UpdateBatchTransform.UI
Partial Public Class UpdateBatchForm : Inherits MappedColumnsBaseForm

#Region "Instance Variables"
    ''' <summary>
    ''' Package connections; ValidateInput indexes this collection by the connection combo's item
    ''' text.
    ''' </summary>
    Private ConnectionManagers As Connections = Nothing
    ''' <summary>
    ''' Metadata of the component being edited; every setting this form reads or saves goes through
    ''' it, and only input 0 is used.
    ''' </summary>
    Private componentMetaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Design-time interface created by Instantiate at the end of the constructor, after
    ''' InitializeDialog, so code reached from InitializeDialog cannot rely on it; the save and
    ''' refresh paths use it for SetUsageType, SetComponentProperty and connection handling.
    ''' </summary>
    Private componentWrapper As CManagedComponentWrapper = Nothing
    ''' <summary>
    ''' Schema of the upstream input, read in PopulateInputTableAndGrid and used only when
    ''' columnMappings has to be rebuilt.
    ''' </summary>
    Private inputSchemaTable As DataTable = Nothing
    ''' <summary>
    ''' Grid data source. Nothing means the next PopulateInputTableAndGrid rebuilds it;
    ''' CheckIfNeedToRefreshMappingsGrid sets it to Nothing when the connection or table text
    ''' changes.
    ''' </summary>
    Private columnMappings As List(Of ColumnMapping) = Nothing
    Private services As System.IServiceProvider
    ''' <summary>
    ''' When True, the next click on the table combo reloads its list from the connection; the click
    ''' handler then sets it back to False so later clicks keep the loaded list.
    ''' </summary>
    Private loadedTableList As Boolean = False
    ''' <summary>
    ''' Holds the connection combo's item text as recorded by the last PopulateInputTableAndGrid,
    ''' compared against the current selection to detect a change.
    ''' </summary>
    Private selectedConnectionManagerID As String = Nothing
    ''' <summary>
    ''' Table name last saved or selected; used to detect a table change and to reselect the table
    ''' after the list is reloaded.
    ''' </summary>
    Private selectedTableSchema As String = Nothing
    ''' <summary>
    ''' Cached destination table columns. They filter which grid rows count as mappings and supply
    ''' type details for new external columns; Nothing makes PopulateInputTableAndGrid query the
    ''' database again.
    ''' </summary>
    Private destinationExternalColumns As List(Of ExternalMetadataColumnCopy)
    ''' <summary>
    ''' True while the constructor fills controls, so the SelectedIndexChanged handlers return at
    ''' once instead of reacting to programmatic selections.
    ''' </summary>
    Private isLoading As Boolean = False
    ''' <summary>
    ''' Upstream virtual columns as display text plus a value that is compared, as text, with
    ''' ColumnMapping.InputColumnID.
    ''' </summary>
    Private inputSchemaList As List(Of ListItem)

#End Region

    ''' <summary>
    ''' Order matters: controls are created, the connection list is filled with the saved
    ''' destination connection preselected, saved settings are loaded, and only then is the
    ''' design-time wrapper instantiated.
    ''' </summary>
    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider)
        MyBase.New()

        ' Skinning is best effort; a failure here is swallowed so the dialog still opens.
        Try
            'Force themeing: 
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
            'No need to do anything because it may happen just because no skin has been selected yet in the properties project.
        End Try

        InitializeComponent()

        Try
            ' Set before any combo is filled so the change handlers ignore these selections; the
            ' Finally clears it even when loading fails.
            isLoading = True
            Me.ConnectionManagers = connections
            Me.componentMetaData = metaData
            Me.services = serviceProvider

            LoadADOConnectionsList(Me.cboDestinationConnectionManager, Me.ConnectionManagers, GetConnectionManagerID("DestinationConnection", Me.componentMetaData))
            InitializeDialog()
            Me.componentWrapper = componentMetaData.Instantiate

        Catch ex As Exception
            ' A loading error is shown as information and the form is still constructed with
            ' whatever was loaded before the failure.
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
        Finally
            isLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Fixed help key for this dialog; the setter discards assigned values.
    ''' </summary>
    Protected Overrides Property HelpLinkURL As String
        Get
            Return "taskfactory-help-updatebatch"
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' Loads saved settings into the controls without querying the database: the table combo gets
    ''' only the saved name, and the mappings and destination columns come from the component's
    ''' metadata. Because columnMappings and destinationExternalColumns are set before
    ''' PopulateInputTableAndGrid runs, that call neither rebuilds the mappings nor fetches the
    ''' table schema.
    ''' </summary>
    Private Sub InitializeDialog()
        Dim customProp As IDTSCustomProperty100 = Nothing
        customProp = componentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
        If Not customProp Is Nothing Then
            If Not customProp.Value Is Nothing Then
                ' The saved name becomes the combo's single item; the full table list is loaded
                ' later from DestinationTable_Click.
                selectedTableSchema = (customProp.Value).ToString
                'Set it to the current value from the pkg
                Me.cboDestinationTableName.Items.Add(selectedTableSchema)
                ' This raises SelectedIndexChanged, but isLoading makes the handler return.
                Me.cboDestinationTableName.SelectedIndex = 0
                loadedTableList = True 'Make sure we do not parse it off the list next time by turning this on.
                Me.RefreshMetadataButton.Enabled = True 'Need to do this else the users will not be able to refresh it.

            End If
        End If

        'Make sure we load the destination metadata first then check the destination metadata in the below function. 
        columnMappings = CreateColumnMappingsFromMetadata(componentMetaData)
        ' The component's current external columns for input 0 serve as the destination column
        ' list until a table change or refresh reads the schema from the database.
        destinationExternalColumns = GetExternalMetadataCopyFromExternalColumns(Me.componentMetaData.InputCollection(0).ExternalMetadataColumnCollection)


        ' A missing timeout property shows "0" in the textbox.
        customProp = componentMetaData.CustomPropertyCollection("COMMAND_TIMEOUT")
        If Not customProp Is Nothing AndAlso Not customProp.Value Is Nothing Then
            Me.CommandTimeoutTextbox.Text = customProp.Value.ToString
        Else
            Me.CommandTimeoutTextbox.Text = "0"
        End If

        ' When the property or its value is missing, the checkbox keeps its designer state;
        ' otherwise the stored value goes through Convert.ToBoolean.
        customProp = componentMetaData.CustomPropertyCollection("TURN_OFF_INTERNAL_TRANSACTION")
        If Not customProp Is Nothing Then
            If Not customProp.Value Is Nothing Then
                Me.CommitTransactionCheckbox.Checked = Convert.ToBoolean(customProp.Value)
            End If
        End If
        PopulateInputTableAndGrid()
    End Sub

    ''' <summary>
    ''' Refuses to configure a component whose input has no upstream columns: the user is told and
    ''' the form closes. Any error while checking is shown and also closes the form.
    ''' </summary>
    Private Sub UpdateBatchForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim dr As DialogResult
        Try
            ' Assumes the component has an input at index 0; if it does not, the exception is
            ' caught below and the form closes.
            Dim virtualInputColumnCollection As IDTSVirtualInputColumnCollection100 = componentMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection
            If virtualInputColumnCollection Is Nothing OrElse virtualInputColumnCollection.Count = 0 Then
                dr = MessageHandler.ShowMessage("You must add an input with at least one column before using the update batch transform.", "Add Input", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
            End If

            TaskNameLabel.Text = "Batch Update Transform"
            TaskDescriptionLabel.Text = "Configure the properties below to run a batch update"
            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("UpdateBatch_small"), Image)

        Catch ex As Exception
            dr = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the connection manager by the combo's item text; SelectedItem must not be Nothing
    ''' here, or ToString throws.
    ''' </summary>
    Private Function GetConnManagerNoPrompt() As ConnectionManager
        Return GetSelectedConnectionManager(Me.cboDestinationConnectionManager.SelectedItem.ToString, Me.ConnectionManagers)
    End Function

    ''' <summary>
    ''' The net effect is to leave the table combo enabled; the grid is not touched.
    ''' </summary>
    Private Sub FillInputColumnsGrid()
        DisableTableSelection()
        'Enable the DDL lists since connection has been established.
        Me.cboDestinationTableName.Enabled = True
    End Sub

    Private Sub DisableTableSelection()
        Me.cboDestinationTableName.Enabled = False
    End Sub

    ''' <summary>
    ''' Builds mappings from metadata, the input schema and destination columns only when none are
    ''' cached, so edits already made in the grid survive a repopulate. On failure a message is
    ''' shown and columnMappings stays Nothing, so the grid is bound to Nothing.
    ''' </summary>
    Private Sub LoadInputsToColumnMappings()
        Try
            If Me.columnMappings Is Nothing Then
                Me.columnMappings = GetColumnMappingsFromMetaDataTables(Me.componentMetaData, Me.inputSchemaTable, Me.destinationExternalColumns)
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage("Failed to load mappings grid with columns: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


    ''' <summary>
    ''' Records the table combo's text; with no selection the previously recorded name is kept.
    ''' </summary>
    Private Sub CacheInputTableFromDropDown()
        If Not Me.cboDestinationTableName.SelectedItem Is Nothing Then
            selectedTableSchema = Me.cboDestinationTableName.SelectedItem.ToString
        End If
    End Sub

    ''' <summary>
    ''' Compares the current combo selections against the texts recorded by the last populate and
    ''' drops cached mappings on a difference. Example: recorded table "dbo.A", user now picks
    ''' "dbo.B", so columnMappings becomes Nothing and is rebuilt. Nothing is cleared on the first
    ''' populate, when nothing has been recorded. It must run before the recorded values are
    ''' overwritten, or it would compare the new selection with itself.
    ''' </summary>
    Private Sub CheckIfNeedToRefreshMappingsGrid()
        If Not selectedConnectionManagerID Is Nothing Then
            If Not Me.cboDestinationConnectionManager.SelectedItem Is Nothing Then
                If Not Me.cboDestinationConnectionManager.SelectedItem.ToString = selectedConnectionManagerID Then
                    columnMappings = Nothing
                End If
            End If
        End If

        If Not selectedTableSchema Is Nothing Then
            If Not Me.cboDestinationTableName.SelectedItem Is Nothing Then
                If Not Me.cboDestinationTableName.SelectedItem.ToString = selectedTableSchema Then
                    columnMappings = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' ValidateInput writes the connection, table, timeout and transaction values before
    ''' GetMappings checks the grid, so those values are already in the component if GetMappings
    ''' throws. A thrown check is shown and the form stays open for correction.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            If Not ValidateInput() Then Return
            Dim mappings As List(Of ColumnMapping) = Me.GetMappings(Me.componentMetaData, Me.columnMappings, Me.destinationExternalColumns)
            'Only set the DialogResult member if you have a button on the form whose DialogResult is set to 
            'the desired result.  Any button with DialogResult set on a form makes the form automatically
            'close when that button is pressed.  For unattended or wizard-like forms, do not set the
            'DialogResult property for the button; simply set the DialogResult member for the form in the
            'button's Click event handler, and the form will close automatically just as if the result
            'had been set through the button's DialogResult property.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            ' The form is hidden, not closed; the caller reads DialogResult after the dialog
            ' returns.
            Me.Hide()

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the input columns and external metadata from the grid. Throws when an input column
    ''' is mapped twice, when a key has no input column, when no key is set, when nothing is mapped,
    ''' or when there are no mappings. The first three are checked before anything is written, so
    ''' a refused OK followed by Cancel keeps the saved mappings.
    ''' </summary>
    Private Function GetMappings(ByVal componentMetaData As IDTSComponentMetaData100, ByVal columnMappings As List(Of ColumnMapping), ByVal destinationExternalColumns As List(Of ExternalMetadataColumnCopy)) As List(Of ColumnMapping)

        ' Checks run only over rows whose destination column exists in destinationExternalColumns,
        ' the same filter the write loop below uses. Example: destinations X and Y both set to
        ' lineage 5 throws at Y before anything in the component changes.
        If Not columnMappings Is Nothing Then
            Dim checkedIDs As New List(Of String)
            For Each mapping As ColumnMapping In columnMappings.Where(Function(m) destinationExternalColumns.Any(Function(x) x.Name = m.DestinationColumn))
                If String.IsNullOrEmpty(mapping.InputColumnID) Then
                    If mapping.IsKey Then Throw New Exception("The selected key column '" & mapping.DestinationColumn & "' cannot have its destination set to <ignore>")
                ElseIf checkedIDs.Contains(mapping.InputColumnID) Then
                    Throw New Exception("The input column '" & mapping.InputColumn & "' is mapped to more than one destination column.")
                Else
                    checkedIDs.Add(mapping.InputColumnID)
                End If
            Next
            ' A key counts only when it is mapped to an input column and its destination column
            ' still exists.
            If Not columnMappings.Any(Function(m) m.IsKey AndAlso Not String.IsNullOrEmpty(m.InputColumnID) AndAlso destinationExternalColumns.Any(Function(x) x.Name = m.DestinationColumn)) Then
                Throw New Exception("The mappings do not have a key selected for the destination table. A key must be selected.")
            End If
        End If

        ' Detaches every input column from its external column so only the mappings written below
        ' remain linked.
        For Each existingInputColumn As IDTSInputColumn100 In Me.componentMetaData.InputCollection(0).InputColumnCollection
            existingInputColumn.ExternalMetadataColumnID = 0
        Next

        RemovePropertiesFromInputColumns(componentMetaData)
        Dim myDestinationMappings As New List(Of ColumnMapping)
        ' Lineage IDs already bound in this pass; its count also decides whether at least one
        ' column was mapped.
        Dim processedMappedIDsList As New ArrayList()
        Dim hasKey As Boolean = False
        If Not columnMappings Is Nothing Then
            Dim input As IDTSInput100 = Me.componentMetaData.InputCollection(0)
            Dim vInput As IDTSVirtualInput100 = input.GetVirtualInput
            For Each mapping As ColumnMapping In columnMappings
                ' Finds the destination column by name; rows whose destination column is absent
                ' are left out of the result and the metadata.
                Dim destinationColumnCopy As ExternalMetadataColumnCopy = destinationExternalColumns.Where(Function(x) x.Name = mapping.DestinationColumn).Select(Function(x) x).FirstOrDefault

                'If the destination column exists then...
                If Not destinationColumnCopy Is Nothing Then
                    ' The identity flag is copied from the destination schema and stored below as
                    ' the IsIdentityColumn property.
                    mapping.IsDestinationIdentity = destinationColumnCopy.IsIdentity
                    myDestinationMappings.Add(mapping)

                    'add in a new external metadata column.
                    Dim destExternalColumn As IDTSExternalMetadataColumn100
                    Try

                        ' Indexing by a name that is not in the collection throws; the Catch then
                        ' creates the external column with the destination's type, length,
                        ' precision, scale and code page. An external column that already exists
                        ' keeps its current type attributes.
                        destExternalColumn = input.ExternalMetadataColumnCollection(mapping.DestinationColumn)

                    Catch ex As Exception

                        'If not available add it.
                        destExternalColumn = input.ExternalMetadataColumnCollection.New
                        destExternalColumn.Name = mapping.DestinationColumn
                        destExternalColumn.DataType = destinationColumnCopy.DataType
                        destExternalColumn.Length = destinationColumnCopy.Length
                        destExternalColumn.Precision = destinationColumnCopy.Precision
                        destExternalColumn.Scale = destinationColumnCopy.Scale
                        destExternalColumn.CodePage = destinationColumnCopy.CodePage
                    End Try
                    ' A mapped row makes the upstream column a read-only input column, links it to
                    ' the external column and stores destination name, key flag and identity flag
                    ' on it.
                    If Not String.IsNullOrEmpty(mapping.InputColumnID) Then
                        If Not processedMappedIDsList.Contains(mapping.InputColumnID) Then
                            ' InputColumnID holds a lineage ID as text, so Convert.ToInt32 turns
                            ' it back into the number the virtual input is searched by.
                            Dim virtualInputColumn As IDTSVirtualInputColumn100 = vInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(Convert.ToInt32(mapping.InputColumnID))
                            ' SetUsageType through the wrapper adds the column to input 0, or
                            ' returns it if it is already there, so the component's own validation
                            ' runs.
                            Dim mappedInputColumn As IDTSInputColumn100 = CType(Me.componentWrapper, IDTSDesigntimeComponent100).SetUsageType(input.ID, vInput, virtualInputColumn.LineageID, DTSUsageType.UT_READONLY)

                            'Point the input column to the destination column.
                            mappedInputColumn.ExternalMetadataColumnID = destExternalColumn.ID
                            AddOrUpdateMappingProperty(mapping.DestinationColumn, mappedInputColumn)
                            AddOrUpdateColumnProperty(mapping.IsKey, mappedInputColumn, "IsKeyColumn", "Is Column A Key Column")
                            AddOrUpdateColumnProperty(mapping.IsDestinationIdentity, mappedInputColumn, "IsIdentityColumn", "Is Column An Identity Column")
                            processedMappedIDsList.Add(mapping.InputColumnID)
                            If mapping.IsKey = True Then
                                hasKey = True
                            End If
                        Else
                            Throw New Exception("The input column '" & mapping.InputColumn & "' is mapped to more than one destination column.")
                        End If
                    Else

                        'Check to see if the key column is ignored. Throw error if so. 

                        If mapping.IsKey Then
                            Throw New Exception("The selected key column '" & mapping.DestinationColumn & "' cannot have its destination set to <ignore>")
                        End If

                        'No input column is set on this mapping so remove any associations that my exist for this destination column externalmetadatacolumn.
                        'Also let us remove any associated mapping on that input column for that prev destination column mapping.
                        If Not String.IsNullOrEmpty(mapping.InputColumnID) Then
                            Try
                                Dim myInputColumn As IDTSInputColumn100 = input.InputColumnCollection.GetInputColumnByLineageID(Convert.ToInt32(mapping.InputColumnID))

                                If Not myInputColumn Is Nothing Then
                                    RemoveMappingPropertyIfExists(myInputColumn)
                                End If
                            Catch
                            End Try
                        End If

                    End If
                End If
            Next

            ' Runs after the loop: input columns left without a DestinationColumn custom property
            ' are set to ignored, which removes them from the input.
            SetKeyAssociations(vInput, input)

            'Remove any external metadata columns that are no longer in the destination.
            Delete_old_InputExternalMetaDatacolumns()

            ' The same key check as at the start, which has already refused a grid without a key.
            If hasKey = False Then
                Throw New Exception("The mappings do not have a key selected for the destination table. A key must be selected.")
            End If
            ' By this point input columns, external columns and properties have already been
            ' rewritten.
            If processedMappedIDsList.Count > 0 Then
                Return myDestinationMappings
            Else
                Throw New Exception("You must map at least one column before saving.")
            End If
        Else
            Throw New Exception("The mappings need to be set before saving.")
        End If
    End Function

    ''' <summary>
    ''' Collects IDs first and removes afterwards, so the external column collection is not changed
    ''' while it is being enumerated. The name match is ordinal, so a column whose name differs from
    ''' the destination list only in letter case is removed.
    ''' </summary>
    Private Sub Delete_old_InputExternalMetaDatacolumns()
        'Remove any orphaned external metadata columns that are not in the destination column list.
        Dim DeleteIDs As New List(Of Int32)
        For Each externalColumn As IDTSExternalMetadataColumn100 In Me.componentMetaData.InputCollection(0).ExternalMetadataColumnCollection
            If Me.destinationExternalColumns.FirstOrDefault(Function(x) String.CompareOrdinal(x.Name, externalColumn.Name) = 0) Is Nothing Then
                DeleteIDs.Add(externalColumn.ID)
            End If
        Next

        For Each deletedColumn As Int32 In DeleteIDs
            Me.componentMetaData.InputCollection(0).ExternalMetadataColumnCollection.RemoveObjectByID(deletedColumn)
        Next

    End Sub

    ''' <summary>
    ''' The second parameter is the input itself. Lineage IDs are gathered in one pass and set to
    ''' ignored in a second, because setting a column to ignored removes it from the collection
    ''' being enumerated. The outer Catch discards any error, so a failure here never stops the
    ''' save.
    ''' </summary>
    Private Sub SetKeyAssociations(ByVal vInput As IDTSVirtualInput100, ByVal TargetInputColumn As IDTSInput100)
        Try
            'If metadata.SetUsageType fails, then it doesn't return.  Therefore, it is possible that some of the input columns might not have a
            'mapping property. Set those columns to ignored.
            Dim noKeyList As List(Of Integer) = New List(Of Integer)

            For Each column As IDTSInputColumn100 In TargetInputColumn.InputColumnCollection

                Dim customProp As IDTSCustomProperty100

                ' A Nothing result is treated as an unmapped column.
                customProp = SharedMethods.GetCustomPropertyInCollection(column.CustomPropertyCollection, "DestinationColumn")
                If customProp Is Nothing Then
                    noKeyList.Add(column.LineageID)
                End If

            Next

            For Each lineageID As Integer In noKeyList
                Try
                    Dim vColumn As IDTSVirtualInputColumn100 = vInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(lineageID)
                    Dim ignoredColumn As IDTSInputColumn100 = CType(Me.componentWrapper, IDTSDesigntimeComponent100).SetUsageType(TargetInputColumn.ID, vInput, vColumn.LineageID, DTSUsageType.UT_IGNORED)
                Catch
                    'A column that cannot be set to ignored is skipped; the rest are still set.
                End Try
            Next


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Besides checking the connection, this writes the connection, table, timeout and transaction
    ''' settings into the component. It returns False only when no connection or the placeholder
    ''' connection is selected.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        ' SelectConnectionManager is the placeholder item text; choosing it counts as no
        ' connection.
        If Me.cboDestinationConnectionManager.SelectedItem Is Nothing OrElse Me.cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager Then
            MessageHandler.ShowMessage("You must select a connection manager before saving", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        If Not Me.cboDestinationConnectionManager.SelectedItem Is Nothing Then
            ' Both the extended interface and the manager ID are written so the runtime connection
            ' named DestinationConnection refers to the chosen manager, found by its combo text.
            Me.componentMetaData.RuntimeConnectionCollection("DestinationConnection").ConnectionManager = DtsConvert.GetExtendedInterface(Me.ConnectionManagers(Me.cboDestinationConnectionManager.SelectedItem.ToString))
            Me.componentMetaData.RuntimeConnectionCollection("DestinationConnection").ConnectionManagerID = Me.ConnectionManagers(Me.cboDestinationConnectionManager.SelectedItem.ToString).ID
        End If

        If Not Me.cboDestinationTableName.SelectedItem Is Nothing Then
            ' With no table selected, the previously saved table name is left unchanged.
            Dim t As IDTSCustomProperty100 = Me.componentWrapper.SetComponentProperty("DESTINATION_TABLE_NAME", Me.cboDestinationTableName.SelectedItem.ToString)
        End If

        ' The timeout goes in as the textbox text; the Validating handler keeps non-integer or
        ' negative text from leaving the box, and empty text saves 0.
        If Me.CommandTimeoutTextbox.Text.Length > 0 Then
            Me.componentWrapper.SetComponentProperty("COMMAND_TIMEOUT", Me.CommandTimeoutTextbox.Text)
        Else
            Me.componentWrapper.SetComponentProperty("COMMAND_TIMEOUT", 0)
        End If
        ' Stored as the checkbox state, matching how InitializeDialog reads it back with
        ' Convert.ToBoolean.
        Me.componentWrapper.SetComponentProperty("TURN_OFF_INTERNAL_TRANSACTION", Me.CommitTransactionCheckbox.Checked)
        Return True
    End Function


    ''' <summary>
    ''' Needs non-empty connection and table selections, else does nothing. Steps: drop stale
    ''' mappings, record the current selections, reload the upstream column list into the lookup,
    ''' read the destination schema only if none is cached, then rebuild mappings if needed and bind
    ''' them. Example: on open both caches are set, so no database query runs; after a table change
    ''' the handler has cleared destinationExternalColumns, so the schema is read for the new table.
    ''' </summary>
    Private Sub PopulateInputTableAndGrid()
        If Not Me.cboDestinationConnectionManager.SelectedItem Is Nothing Then
            If Not Me.cboDestinationConnectionManager.SelectedItem.ToString.Length = 0 Then
                If Not Me.cboDestinationTableName.SelectedItem Is Nothing Then
                    If Not Me.cboDestinationTableName.SelectedItem.ToString.Length = 0 Then
                        ' Must come before the two lines that record the new selections, since it
                        ' compares against the old ones.
                        CheckIfNeedToRefreshMappingsGrid()
                        CacheInputTableFromDropDown()
                        selectedConnectionManagerID = Me.cboDestinationConnectionManager.SelectedItem.ToString
                        Me.inputSchemaList = GetListOfVirtualColumns(Me.componentMetaData)
                        LoadVirtualColumnsIntoLookupEdit(Me.inputSchemaList, Me.InputColumnsLookupEdit)
                        If Not Me.cboDestinationTableName.SelectedItem Is Nothing AndAlso Me.cboDestinationTableName.SelectedItem.ToString.Length > 0 Then

                            Dim tableName As String = SharedMethods.FixTableName(Me.cboDestinationTableName.SelectedItem.ToString)
                            If Me.destinationExternalColumns Is Nothing Then
                                Me.destinationExternalColumns = GetDestinationSchemaTableColumns(tableName, Me.cboDestinationConnectionManager.SelectedItem.ToString, Me.ConnectionManagers)
                            End If

                            inputSchemaTable = GetInputSchemaTable(Me.componentMetaData)
                            LoadInputsToColumnMappings()
                            Me.GridControl1.DataSource = columnMappings
                        Else
                            MessageHandler.ShowMessage("You must select a table from the 'Destination Table' list", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clearing destinationExternalColumns forces the new table's schema to be read; the table text
    ''' change also makes CheckIfNeedToRefreshMappingsGrid drop the old mappings.
    ''' </summary>
    Private Sub DestinationTableSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDestinationTableName.SelectedIndexChanged
        Try
            If isLoading Then Exit Sub

            Me.destinationExternalColumns = Nothing
            Me.PopulateInputTableAndGrid()

            Me.RefreshMetadataButton.Enabled = True
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel writes nothing itself; it only hides the form with a Cancel result.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelNew.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub SetUserInterfaceDefaultState()
        DisableTableSelection()
    End Sub

    ''' <summary>
    ''' Three cases: the placeholder disables table selection; the create-new item opens the
    ''' connection service's dialog; any other item is treated as an existing manager and enables
    ''' table loading and the mappings group.
    ''' </summary>
    Private Sub cboDestinationConnectionManager_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDestinationConnectionManager.SelectedIndexChanged
        Try
            If isLoading Then Exit Sub

            'Need to make sure the table list is not used until a connection is selected.
            If Me.cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager Then
                SetUserInterfaceDefaultState()
                Exit Sub
            ElseIf Me.cboDestinationConnectionManager.SelectedItem.ToString = "<Create New ADO.net Connection>" Then
                Dim connectionName As String = String.Empty
                ' The connection service comes from the designer's service provider; when it is
                ' not available, handling continues below with the create-new item still selected.
                Dim srvc As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(Me.services.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)
                If Not srvc Is Nothing Then
                    ' An empty or Nothing list means the user created no connection.
                    Dim connList As ArrayList = srvc.CreateConnection("ADO.NET:SQL")
                    If Not connList Is Nothing AndAlso connList.Count > 0 Then
                        Dim connMgr As ConnectionManager = TryCast(connList(0), ConnectionManager)
                        If connMgr IsNot Nothing Then
                            ' Only a manager whose creation name contains one of the two SqlClient
                            ' texts is accepted and reselected by ID; any other is rejected with a
                            ' message and the list is reloaded with nothing preselected.
                            If connMgr.CreationName.Contains("ADO.NET:SQL") OrElse connMgr.CreationName.Contains("ADO.NET:System.Data.SqlClient") Then
                                LoadADOConnectionsList(Me.cboDestinationConnectionManager, Me.ConnectionManagers, connMgr.ID)
                            Else
                                Dim r As DialogResult = MessageHandler.ShowMessage("You must select an ADO.NET that is a SQL Server Database", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                LoadADOConnectionsList(Me.cboDestinationConnectionManager, Me.ConnectionManagers, String.Empty)
                            End If

                        Else
                            LoadADOConnectionsList(Me.cboDestinationConnectionManager, Me.ConnectionManagers, String.Empty)
                        End If
                    Else
                        ' No connection was created, so the combo returns to its first item.
                        Me.cboDestinationConnectionManager.SelectedIndex = 0
                    End If
                    Exit Sub
                End If
            End If

            ' Setting loadedTableList makes the next click on the table combo load tables for this
            ' connection.
            If Me.GetConnManagerNoPrompt IsNot Nothing Then
                loadedTableList = True
                FillInputColumnsGrid()
                MappingsGroup.Enabled = True
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps focus in the box until it holds a non-negative integer. Example: "30" passes; "-5",
    ''' "abc" and empty text are refused.
    ''' </summary>
    Private Sub CommandTimeoutTextbox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CommandTimeoutTextbox.Validating
        Dim value As Integer = 0
        If Int32.TryParse(CommandTimeoutTextbox.Text, value) = False Then
            e.Cancel = True
        Else
            If value < 0 Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Limits the dropdown to upstream columns that no grid row uses yet, plus the editor's current
    ''' column so its own choice stays selectable. Example: inputs A, B, C with rows mapped to A and
    ''' B; entering the row showing B lists B and C under &lt;ignore&gt;. Errors are swallowed so
    ''' entering the editor never shows a message.
    ''' </summary>
    Private Sub InputColumnsLookupEdit_Enter(sender As Object, e As System.EventArgs) Handles InputColumnsLookupEdit.Enter

        Try
            Dim editor As LookUpEdit = DirectCast(sender, LookUpEdit)
            Dim myIncomingInput As ListItem = Nothing
            If Not String.IsNullOrEmpty(editor.Text) Then
                If editor.Text <> "<ignore>" Then
                    ' The key is recovered from the displayed text, so the current choice can be
                    ' added back after mapped columns are removed.
                    myIncomingInput = New ListItem(editor.Text, editor.Properties.GetKeyValueByDisplayText(editor.Text))
                End If
            End If

            'Get the current list of items. (Remember the LookUpColumnID List is really a list of the ColumnMapping Objects)
            Dim currentMappings As List(Of ColumnMapping) = DirectCast(GridControl1.DataSource, List(Of ColumnMapping))

            'Then get all the input columns.

            Dim filteredMyInputColumns As List(Of ListItem) = Me.inputSchemaList.ToList

            'then remove from the list all columnmappings with the inputcolheaderName in them.
            For Each projection As ColumnMapping In currentMappings
                If Not String.IsNullOrEmpty(projection.InputColumnID) Then
                    ' Matching is by value text against InputColumnID, not by display name.
                    Dim mappedProjection As ListItem = filteredMyInputColumns.FirstOrDefault(Function(x) x.Value.ToString = projection.InputColumnID)
                    If Not mappedProjection Is Nothing Then
                        filteredMyInputColumns.Remove(mappedProjection)
                    End If
                End If
            Next

            'Add in the incoming input column whethe rit is previously an input item or not.

            If Not myIncomingInput Is Nothing Then
                ' Re-added after filtering, because the loop above removed it as mapped.
                filteredMyInputColumns.Add(myIncomingInput)
            End If

            'Redoing source input lookupedit combo.
            ReloadInputColumnsComboBox(editor, filteredMyInputColumns)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Key rows show light green and others white; negative handles, which are not data rows, keep
    ''' their default style.
    ''' </summary>
    Private Sub GridView1_RowStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs) Handles GridView1.RowStyle
        Dim View As GridView = CType(sender, GridView)
        If (e.RowHandle >= 0) Then
            Dim mapping As ColumnMapping = CType(View.GetRow(e.RowHandle), ColumnMapping)
            If (mapping.IsKey) Then
                e.Appearance.BackColor = Color.LightGreen
            Else
                e.Appearance.BackColor = Color.White
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the table list on the first click, or after a connection change set loadedTableList,
    ''' then clears the flag so later clicks keep the list. Offline mode stops the load with a
    ''' message.
    ''' </summary>
    Private Sub DestinationTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDestinationTableName.Click
        Try

            If IsPackageInOfflineMode(Me.GetConnManagerNoPrompt()) Then
                Dim result As DialogResult = MessageHandler.ShowMessage("Package is in offline mode. Cannot retrieve list of tables.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            'Just quick check the first item in the combo
            If Me.cboDestinationTableName.Items.Count = 0 OrElse loadedTableList = True Then
                loadedTableList = False
                ' Table names come from the selected connection manager.
                LoadTablesFromConnectionManagerIntoCombobox(Me.GetConnManagerNoPrompt, Me.cboDestinationTableName, False)
                If Not String.IsNullOrEmpty(selectedTableSchema) Then
                    'Set it to the current value from the pkg
                    Me.cboDestinationTableName.SelectedIndex = Me.cboDestinationTableName.FindStringExact(selectedTableSchema)
                End If

            End If

        Catch ex As Exception
            'This will never be called as no exception should be thrown. Even if no connectionmanager exists. The MessageHandler picks up the exception before it gets here. It comes from the UI. Not from Code.
            'However I left it in just as a failsafe.
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


    ''' <summary>
    ''' Saves connection and table to the component, has the component rebuild its metadata from the
    ''' database, then reloads destination columns, merges them into the current mappings and
    ''' rebinds the grid. The Finally hides the loading indicator on every path, including the early
    ''' Exit Sub returns.
    ''' </summary>
    Private Sub TableRefreshMetadata(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshMetadataButton.Click
        Try
            Dim tableName As String = String.Empty
            If IsPackageInOfflineMode(Me.GetConnManagerNoPrompt()) Then
                Dim result As DialogResult = MessageHandler.ShowMessage("Package is in offline mode. Cannot retrieve list of tables.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Shown after the offline check, so that early return needs no HideLoading, though the
            ' Finally runs anyway.
            BaseForm.ShowLoading("", "Refreshing Metadata...")
            If (Me.cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager) Then
                Dim result As DialogResult = MessageHandler.ShowMessage("Please select a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            Else
                If Me.cboDestinationTableName.SelectedItem Is Nothing Then
                    MessageHandler.ShowMessage("Please choose a destination table first", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                tableName = Me.cboDestinationTableName.SelectedItem.ToString
                SaveConnectionManager(Me.GetConnManagerNoPrompt(), "DestinationConnection", Me.componentMetaData)
                Me.componentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME").Value = tableName
                'Reinitialize the component metadata
                CType(Me.componentWrapper, IDTSDesigntimeComponent100).AcquireConnections(Nothing)
                Try
                    CType(Me.componentWrapper, IDTSDesigntimeComponent100).ReinitializeMetaData()
                Finally
                    CType(Me.componentWrapper, IDTSDesigntimeComponent100).ReleaseConnections()
                End Try

                ' The lookup's data is reloaded by PopulateInputTableAndGrid below.
                InputColumnsLookupEdit.DataSource = Nothing

                'Get the destination schema table from the table name...
                Me.destinationExternalColumns = GetDestinationSchemaTableColumns(SharedMethods.FixTableName(tableName), Me.cboDestinationConnectionManager.SelectedItem.ToString, Me.ConnectionManagers)
                'External destination column collection must have already been updated.
                Me.columnMappings = RefreshColumnMappingsFromMetadata(componentMetaData, columnMappings, Me.destinationExternalColumns)

                ' columnMappings is set, so LoadInputsToColumnMappings keeps the refreshed list
                ' unless the connection or table text changed since the last populate.
                Me.PopulateInputTableAndGrid()

            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(String.Format("Could not refresh metadata. Error was: {0}", ex.Message), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            BaseForm.HideLoading()
        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds a lookup editor as a two-column list: a hidden Value column for the lineage ID text
    ''' and a visible Text column. The items are copied first, so sorting does not reorder the
    ''' caller's list.
    ''' </summary>
    Protected Sub ReloadInputColumnsComboBox(ByVal currentEditor As LookUpEdit, ByVal columns As List(Of ListItem))


        ' The data source and columns are cleared before the new columns are defined, so the
        ' editor never binds to the old layout.
        currentEditor.Properties.DataSource = Nothing
        currentEditor.Properties.Columns.Clear()

        Dim filteredMyInputColumns As New List(Of ListItem)
        filteredMyInputColumns.AddRange(columns.ToArray())
        filteredMyInputColumns.Sort(Function(x, y) String.Compare(x.Text, y.Text))
        ' Inserted after sorting so <ignore> stays first; its empty Value maps to an empty
        ' InputColumnID, which GetMappings treats as unmapped.
        filteredMyInputColumns.Insert(0, New ListItem() With {.Value = "", .Text = "<ignore>"})

        'REDOING LOOKUP EDITOR SO IT CONFORMS TO BEING A GRIDCONTROL.
        With currentEditor.Properties
            ' Columns are added in this order because the next lines address them by index 0 and
            ' 1.
            Dim i = .Columns.Add(New LookUpColumnInfo("Value"))
            'Hide the value column
            .Columns.Item(0).Visible = False
            .Columns.Add(New LookUpColumnInfo("Text"))
            .Columns.Item(1).Caption = "Input Columns"
            .DisplayMember = "Text"
            .ValueMember = "Value"
            ' Assigned last, after the display and value members name the columns of the list.
            .DataSource = filteredMyInputColumns
        End With
    End Sub

End Class
End Namespace
