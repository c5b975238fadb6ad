Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.UpdateBatchTransform.Utils
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities.SharedMethods
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities.Common
Imports DevExpress.Skins
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors

Namespace UpdateBatchTransform.UI
''' <summary>
''' Settings dialog for the batch update step. Nothing reaches the component metadata until OK,
''' except Refresh Metadata, which writes the connection and table name straight away. Saving
''' rejects mappings that have no key column, map one input column twice, or map nothing.
''' </summary>
Public Class UpdateBatchForm
    Inherits MappedColumnsBaseForm

#Region "Variables"

    Private mConnections As Connections = Nothing
    Private mMetaData As IDTSComponentMetaData100 = Nothing
    Private mDesignTimeComponent As CManagedComponentWrapper = Nothing
    Private mInputMetaDataTable As DataTable = Nothing
    Private mColumnMappings As List(Of ColumnMapping) = Nothing
    Private mServiceProvider As System.IServiceProvider
    Private mTablesNeedRefreshed As Boolean = False
    Private mPreviousSelectedDestinationManager As String = Nothing
    Private mPreviousSelectedDestinationTableName As String = Nothing
    Private mExternalColumnsCopy As List(Of ExternalMetadataColumnCopy)
    ''' <summary>
    ''' True only while the constructor fills the controls. The SelectedIndexChanged handlers exit
    ''' early on it, so loading the saved table or connection doesn't clear the cached schema or
    ''' reload the grid a second time.
    ''' </summary>
    Private mIsLoading As Boolean = False
    Private mListOfAvailableColumns As List(Of ListItem)

#End Region

#Region "Properties"

    ' Overriden Helplinkurl
    Protected Overrides Property HelpLinkURL() As String
        Get
            ' Help key the base form uses to open this dialog's help page. Assignments are
            ' ignored.
            Return "taskfactory-help-updatebatch"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

#End Region

#Region "Form Constructors"

    Public Sub New(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider)
        ' Skin the form
        Try
            ' A skinning failure leaves the default look and does not stop the dialog from
            ' opening.
            UserLookAndFeel.Default.SkinName = "Black"
            SkinManager.EnableFormSkins()
            LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
            ' Go Default
        End Try

        ' Load designer stuff
        InitializeComponent()

        Try
            ' Set form to load so we won't run events like cboChange.
            mIsLoading = True
            mConnections = connections
            mMetaData = metaData
            mServiceProvider = serviceProvider

            ' Must run before LoadFormPropertiesAndSetPreviousVariables. LoadColumnMappings only
            ' builds the grid when a connection item is already selected.
            LoadADOConnectionsList(cboDestinationConnectionManager, mConnections, GetConnectionManagerID("DestinationConnection", mMetaData))

            ' The saved table is selected here while mIsLoading is True, so its
            ' SelectedIndexChanged handler does nothing. This method calls LoadColumnMappings
            ' itself instead.
            LoadFormPropertiesAndSetPreviousVariables()

            ' used for saving and reload
            mDesignTimeComponent = mMetaData.Instantiate()
        Catch ex As Exception
            ' Errors are only shown. The form is still built, and any field not reached keeps its
            ' initial Nothing.
            MessageHandler.ShowMessage(ex.Message, "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Me)
        Finally
            ' Finished loading
            mIsLoading = False
        End Try
    End Sub
#End Region

#Region "Form Load Methods"

    Private Sub LoadFormPropertiesAndSetPreviousVariables()
        ' Load the previously saved destination table name
        Dim tableName As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
        If Not tableName Is Nothing AndAlso Not tableName.Value Is Nothing Then
            ' Only the saved name is put in the list, so the dialog opens without querying the
            ' server. mTablesNeedRefreshed makes the first click on the combo load the full table
            ' list.
            mPreviousSelectedDestinationTableName = tableName.Value.ToString()
            cboDestinationTableName.Items.Add(mPreviousSelectedDestinationTableName)
            cboDestinationTableName.SelectedIndex = 0
            mTablesNeedRefreshed = True
            RefreshMetadataButton.Enabled = True
        End If

        ' Load the existing column mappings
        mColumnMappings = CreateColumnMappingsFromMetadata(mMetaData)

        ' Rebuild mExternalColumnsCopy cache so the columns aren't reloaded each time
        ' the user changes the connection manager which was slow.
        mExternalColumnsCopy = GetExternalMetadataCopyFromExternalColumns(mMetaData.InputCollection(0).ExternalMetadataColumnCollection)

        Dim commandTimeout As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("COMMAND_TIMEOUT")
        If Not commandTimeout Is Nothing AndAlso Not commandTimeout.Value Is Nothing Then
            ' A missing or null property shows "0", which the label defines as no timeout.
            CommandTimeoutTextbox.Text = commandTimeout.Value.ToString()
        Else
            CommandTimeoutTextbox.Text = "0"
        End If

        Dim turnOffInternalTransaction As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("TURN_OFF_INTERNAL_TRANSACTION")
        If Not turnOffInternalTransaction Is Nothing AndAlso Not turnOffInternalTransaction.Value Is Nothing Then
            ' When the property is absent, the checkbox keeps its designer default of unchecked.
            CommitTransactionCheckbox.Checked = Convert.ToBoolean(turnOffInternalTransaction.Value)
        End If

        'Load mapping grid
        LoadColumnMappings()
    End Sub

#End Region

#Region "Form Events"

    ' On Form load
    Private Sub UpsertDestinationForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            ' Get Input Columns
            Dim inputColumns As IDTSVirtualInputColumnCollection100 = mMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection
            ' Close does not leave this handler. The label and icon lines below still run before
            ' the form closes.
            If inputColumns Is Nothing OrElse inputColumns.Count = 0 Then
                MessageHandler.ShowMessage("You must add an input with at least one column before using the update batch transform.", "Add Input", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Nothing)
                Me.Close()
            End If

            ' Set the name of the task
            Me.TaskNameLabel.Text = "Batch Update Transform"

            ' Set the description of the task
            Me.TaskDescriptionLabel.Text = "Configure the properties below to run a batch update"

            ' Set dialog Icon
            Me.IconPictureBox.Image = My.Resources.UpdateBatch_small
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Me)
            Me.Close()
        End Try
    End Sub
#End Region

#Region "Form and Class Methods"
    ' Get destination connection manager
    Private Function GetSelectedConnectionManager() As ConnectionManager
        Return GetSelectedConnectionManager(cboDestinationConnectionManager.SelectedItem.ToString, mConnections)
    End Function

    ' Build the forms
    Private Sub ChangeFormToShowDestinationOptions()
        ResetOptionalControlToNotVisible()

        ' Show options
        cboDestinationTableName.Enabled = True

    End Sub

    ' Hide controls
    Private Sub ResetOptionalControlToNotVisible()

        'hide options
        cboDestinationTableName.Enabled = False
    End Sub

    ' Create column mappings
    Private Sub CreateColumnMappings()
        Try
            ' Create a copy of the meta data columns and put it into the virtual grid control
            If mColumnMappings Is Nothing Then
                ' Mappings are built only when none exist. Saved or edited mappings survive a
                ' reload unless ClearPreviousColumnMappingsIfFormValuesChanged has set them to
                ' Nothing.
                mColumnMappings = GetColumnMappingsFromMetaDataTables(mMetaData, mInputMetaDataTable, mExternalColumnsCopy)
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage("Failed to load mappings grid with columns: " & ex.Message, "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    ' Sets the previous value defaults for destination table
    Private Sub SetPreviouslySelectedProperties()
        If Not Me.cboDestinationTableName.SelectedItem Is Nothing Then
            ' Recorded so the next LoadColumnMappings can tell whether the table selection changed
            ' and drop mappings made for the old table.
            mPreviousSelectedDestinationTableName = Me.cboDestinationTableName.SelectedItem.ToString
        End If
        If Not Me.cboDestinationConnectionManager.SelectedItem Is Nothing Then
            mPreviousSelectedDestinationManager = Me.cboDestinationConnectionManager.SelectedItem.ToString
        End If
    End Sub

    ' Clears the column mappings if the user change the table name after
    ' they have added added mappings.  If they didn't we can't be sure that
    ' they have mapped the destination columns correctly.
    Private Sub ClearPreviousColumnMappingsIfFormValuesChanged()
        ' destination manager
        If Not mPreviousSelectedDestinationManager Is Nothing AndAlso Not Me.cboDestinationConnectionManager.SelectedItem Is Nothing AndAlso Me.cboDestinationConnectionManager.SelectedItem.ToString <> mPreviousSelectedDestinationManager Then
            mColumnMappings = Nothing
        End If

        ' destination table name
        If Not mPreviousSelectedDestinationTableName Is Nothing AndAlso Not Me.cboDestinationTableName.SelectedItem Is Nothing AndAlso Me.cboDestinationTableName.SelectedItem.ToString <> mPreviousSelectedDestinationTableName Then
            ' Mappings made against one table can't be trusted for another, so they are rebuilt
            ' from the new schema.
            mColumnMappings = Nothing
        End If
    End Sub

    ' Save button
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        Try

            ' Save form properties
            '-----------------------------
            If Not SaveFormProperties() Then
                Exit Sub
            End If

            ' Save the column mappings
            '------------------------------
            SaveColumnMappings(mMetaData, mColumnMappings, mExternalColumnsCopy)

            ' Close the form
            '---------------------
            Me.DialogResult = Windows.Forms.DialogResult.OK
            ' Hidden rather than closed, so the caller can still read DialogResult and the form
            ' state after ShowDialog returns.
            Me.Hide()

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Me)
        End Try
    End Sub

    'Saves the column mappings if ok
    Private Function SaveColumnMappings(ByVal metaData As IDTSComponentMetaData100, ByVal currentMappings As List(Of ColumnMapping), ByVal destinationMetaDataTAble As List(Of ExternalMetadataColumnCopy)) As List(Of ColumnMapping)

        ' A repeated input column, an ignored key or no key is refused before anything is written,
        ' so a refused OK followed by Cancel keeps the saved mappings.
        If Not currentMappings Is Nothing Then
            Dim checkedIDs As New List(Of String)
            For Each mapping In currentMappings.Where(Function(m) destinationMetaDataTAble.Any(Function(a) a.Name = m.DestinationColumn))
                If String.IsNullOrEmpty(mapping.InputColumnID) Then
                    If mapping.IsKey Then Throw New Exception("The selected key column '" & mapping.DestinationColumn & "' cannot have its destination set to <ignore>")
                ElseIf checkedIDs.Contains(mapping.InputColumnID) Then
                    Throw New Exception("The input column '" & mapping.InputColumn & "' is mapped to more than one destination column.")
                Else
                    checkedIDs.Add(mapping.InputColumnID)
                End If
            Next
            If Not currentMappings.Any(Function(m) m.IsKey AndAlso Not String.IsNullOrEmpty(m.InputColumnID) AndAlso destinationMetaDataTAble.Any(Function(a) a.Name = m.DestinationColumn)) Then
                Throw New Exception("The mappings do not have a key selected for the destination table. A key must be selected.")
            End If
        End If

        ' Reset the input external metadata column ID
        For Each existingInputColumn As IDTSInputColumn100 In mMetaData.InputCollection(0).InputColumnCollection
            ' Every input column is unlinked first. A column that ends up unmapped keeps ID 0
            ' instead of pointing at a stale external column.
            existingInputColumn.ExternalMetadataColumnID = 0
        Next

        ' Remove existing custom mapping property from input columns. We will add them back in based on the mappings below.
        RemovePropertiesFromInputColumns(metaData)

        Dim finalColumnMappings As New List(Of ColumnMapping)
        Dim mappedInputColumnList As New ArrayList
        Dim atLeastOneKeyMapped As Boolean = False

        ' Save through metadata IdentityColumn,KeyColumn custom properties and set the input column types
        If Not currentMappings Is Nothing Then

            Dim input As IDTSInput100 = mMetaData.InputCollection(0)
            Dim vInput As IDTSVirtualInput100 = input.GetVirtualInput()

            For Each mapping In currentMappings

                ' Matched by name against the cached destination schema. A mapping whose
                ' destination column is no longer in the cache is skipped entirely. It gets no
                ' external column and is not returned.
                Dim correctDestinationColumn As ExternalMetadataColumnCopy = destinationMetaDataTAble.Where(Function(a) a.Name = mapping.DestinationColumn).Select(
                    Function(a)
                        Return a
                    End Function).FirstOrDefault

                If Not correctDestinationColumn Is Nothing Then
                    ' Save whether or not the destination column is an identity
                    ' We will use this in the component later when we're batch updating.
                    ' If it's an identity, allow the component to default to using a 
                    ' computed SET clause that will ignore inputs with a default value
                    mapping.IsDestinationIdentity = correctDestinationColumn.IsIdentity
                    finalColumnMappings.Add(mapping)
                    ' Add/Update the external column
                    Dim extColumn As IDTSExternalMetadataColumn100
                    ' Item throws when no external column has that name. The Catch creates one
                    ' with the cached type, length, precision, scale and code page. An existing
                    ' column keeps its current type settings.
                    Try
                        extColumn = input.ExternalMetadataColumnCollection.Item(mapping.DestinationColumn)
                    Catch
                        extColumn = input.ExternalMetadataColumnCollection.New
                        extColumn.Name = mapping.DestinationColumn
                        extColumn.DataType = correctDestinationColumn.DataType
                        extColumn.Length = correctDestinationColumn.Length
                        extColumn.Precision = correctDestinationColumn.Precision
                        extColumn.Scale = correctDestinationColumn.Scale
                        extColumn.CodePage = correctDestinationColumn.CodePage
                    End Try

                    If Not String.IsNullOrEmpty(mapping.InputColumnID) Then
                        ' An input column may feed only one destination column. A repeat is
                        ' refused at the start, before any column is changed.
                        If Not mappedInputColumnList.Contains(mapping.InputColumnID) Then
                            ' Save the input column properties
                            Dim virtualInputColumn As IDTSVirtualInputColumn100 = vInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(Convert.ToInt32(mapping.InputColumnID))
                            ' Going through the design-time component lets it add the input column
                            ' as read-only and return it. Setting the usage directly on the
                            ' collection would bypass the component.
                            Dim mappedInputColumn As IDTSInputColumn100 = DirectCast(mDesignTimeComponent, IDTSDesigntimeComponent100).SetUsageType(input.ID, vInput, virtualInputColumn.LineageID, DTSUsageType.UT_READONLY)

                            ' Set the external meta data column ID
                            mappedInputColumn.ExternalMetadataColumnID = extColumn.ID

                            'Save the mapping
                            AddOrUpdateMappingProperty(mapping.DestinationColumn, mappedInputColumn)

                            ' Save the column type/key
                            AddOrUpdateColumnProperty(mapping.IsKey, mappedInputColumn, "IsKeyColumn", "Is Column A Key Column")
                            AddOrUpdateColumnProperty(mapping.IsDestinationIdentity, mappedInputColumn, "IsIdentityColumn", "Is Column An Identity Column")

                            ' Compared as the lineage ID string. For example, "57" mapped to two
                            ' rows throws on the second row.
                            mappedInputColumnList.Add(mapping.InputColumnID)

                            If mapping.IsKey Then
                                atLeastOneKeyMapped = True
                            End If
                        Else
                            Throw New Exception("The input column '" & mapping.InputColumn & "' is mapped to more than one destination column.")
                        End If
                    Else
                        ' An empty InputColumnID means the row is set to <ignore>. Ignoring a key
                        ' row is rejected because the update would have no match condition for
                        ' that key.
                        If mapping.IsKey Then
                            Throw New Exception("The selected key column '" & mapping.DestinationColumn & "' cannot have its destination set to <ignore>")
                        Else
                            If Not String.IsNullOrEmpty(mapping.InputColumnID) Then
                                Try
                                    Dim ignoredInputColumn As IDTSInputColumn100 = input.InputColumnCollection.GetInputColumnByLineageID(Convert.ToInt32(mapping.InputColumnID))
                                    If Not ignoredInputColumn Is Nothing Then
                                        RemoveMappingPropertyIfExists(ignoredInputColumn)
                                    End If
                                Catch ex As Exception
                                    ' Do nothing
                                End Try
                            End If
                        End If
                    End If
                End If
            Next

            ' Remove all input columns that aren't being used. 
            ' The component only looks at mapped columns that have the DestinationColumn
            ' Custom property present. If one doesn't have that property, the column can cause confusion.
            RemoveMappedInputColumnsNotInUse(vInput, input)

            ' Checked before the mapped-column count, so a grid with nothing mapped reports the
            ' missing key first.
            If Not atLeastOneKeyMapped Then
                Throw New Exception("The mappings do not have a key selected for the destination table. A key must be selected.")
            End If

            If mappedInputColumnList.Count > 0 Then
                Return finalColumnMappings
            Else
                Throw New Exception("You must map at least one column before saving.")
            End If
        Else
            Throw New Exception("The mappings need to be set before saving.")
        End If
    End Function

    Private Sub RemoveMappedInputColumnsNotInUse(ByVal virtualInput As IDTSVirtualInput100, ByVal input As IDTSInput100)

        Try
            ' Lineage IDs are collected first because setting a column to ignored removes it from
            ' InputColumnCollection, which is being enumerated.
            Dim inputColumnsToRemove As New List(Of Integer)
            For Each existingInputColumn As IDTSInputColumn100 In input.InputColumnCollection
                Dim destinationColumnProperty As IDTSCustomProperty100 = GetCustomPropertyInCollection(existingInputColumn.CustomPropertyCollection, "DestinationColumn")
                If destinationColumnProperty Is Nothing Then
                    inputColumnsToRemove.Add(existingInputColumn.LineageID)
                End If
            Next

            For Each inputColumnLineageID As Integer In inputColumnsToRemove
                Try
                    Dim virtualInputColumn As IDTSVirtualInputColumn100 = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(inputColumnLineageID)
                    DirectCast(mDesignTimeComponent, IDTSDesigntimeComponent100).SetUsageType(input.ID, virtualInput, virtualInputColumn.LineageID, DTSUsageType.UT_IGNORED)
                Catch
                    ' A column that cannot be set to ignored is skipped; the rest are still removed.
                End Try
            Next
        Catch ex As Exception
            ' Do nothing
        End Try
    End Sub

    ' Save method for form level properties
    Private Function SaveFormProperties() As Boolean
        ' Do we have a valid connection manager?
        If Me.cboDestinationConnectionManager.SelectedItem Is Nothing OrElse Me.cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager Then
            ' The placeholder entry is selected, so there is no connection to save. False makes
            ' btnSave_Click stop before the mappings are touched.
            MessageHandler.ShowMessage("You must select a connection manager before saving", "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Nothing)
            Return False
        End If

        ' Save connection metadata
        If Not Me.cboDestinationConnectionManager.SelectedItem Is Nothing Then
            ' Both the live connection manager and its ID are stored. The ID is what the saved
            ' package keeps.
            mMetaData.RuntimeConnectionCollection("DestinationConnection").ConnectionManager = DtsConvert.GetExtendedInterface(mConnections(Me.cboDestinationConnectionManager.SelectedItem.ToString))
            mMetaData.RuntimeConnectionCollection("DestinationConnection").ConnectionManagerID = mConnections(Me.cboDestinationConnectionManager.SelectedItem.ToString).ID
        End If

        ' Destination table name
        If Not Me.cboDestinationTableName.SelectedItem Is Nothing Then
            DirectCast(mDesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("DESTINATION_TABLE_NAME", Me.cboDestinationTableName.SelectedItem.ToString)
        End If

        ' Command timeout
        If Me.CommandTimeoutTextbox.Text.Length > 0 Then
            ' The edit mask allows digits only, so the text is a non-negative whole number. Empty
            ' text is stored as 0, meaning no timeout.
            DirectCast(mDesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("COMMAND_TIMEOUT", Me.CommandTimeoutTextbox.Text)
        Else
            DirectCast(mDesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("COMMAND_TIMEOUT", 0)
        End If

        ' Transaction
        DirectCast(mDesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("TURN_OFF_INTERNAL_TRANSACTION", CommitTransactionCheckbox.Checked)

        Return True
    End Function
#End Region

#Region "Form Control Methods"
    ' load column mapping
    Private Sub LoadColumnMappings()

        'Load the conection manager so we can get the destination table
        'If the user changes any values such as the connection manager we clear the column mappings
        If Not Me.cboDestinationConnectionManager.SelectedItem Is Nothing _
                    AndAlso Me.cboDestinationConnectionManager.SelectedItem.ToString.Length > 0 _
                    AndAlso Not Me.cboDestinationTableName.SelectedItem Is Nothing _
                    AndAlso Me.cboDestinationTableName.SelectedItem.ToString.Length > 0 Then

            ' Clear values if user changed one of the values required for loading column mappings
            ClearPreviousColumnMappingsIfFormValuesChanged()

            ' Set the selected properties
            SetPreviouslySelectedProperties()

            '------------------------
            ' Configure the input columns drop down
            mListOfAvailableColumns = GetListOfVirtualColumns(mMetaData)
            ' Every virtual input column is offered here. InputColumnsLookupEdit_Enter_1 narrows
            ' the list per row when a cell is edited.
            LoadVirtualColumnsIntoLookupEdit(mListOfAvailableColumns, InputColumnsLookupEdit)

            ' Load the destinacation table columns
            If Not Me.cboDestinationTableName.SelectedItem Is Nothing AndAlso Me.cboDestinationTableName.SelectedItem.ToString.Length > 0 Then
                Dim tableName As String = FixTableName(Me.cboDestinationTableName.SelectedItem.ToString())

                If mExternalColumnsCopy Is Nothing Then
                    ' The schema is queried only when the cache is empty. Changing the table sets
                    ' it to Nothing first, so the new table's columns are fetched.
                    mExternalColumnsCopy = GetDestinationSchemaTableColumns(tableName, cboDestinationConnectionManager.SelectedItem.ToString, mConnections)
                End If

                ' Must be set before CreateColumnMappings, which reads it when building new
                ' mappings.
                mInputMetaDataTable = GetInputSchemaTable(mMetaData)

                ' Create the column mappings
                CreateColumnMappings()

                ' Load the column mappings into the grid
                GridControl1.DataSource = mColumnMappings

            Else
                MessageHandler.ShowMessage("You must select a table from the 'Destination Table' list", "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Nothing)
            End If
        End If
    End Sub

    Private Sub cboDestinationTableName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDestinationTableName.SelectedIndexChanged
        Try
            ' Selections made by the constructor must not discard the cached schema or mappings
            ' loaded from metadata.
            If mIsLoading Then Exit Sub

            ' reset mapping so we reload mapping after destination table is selected
            mExternalColumnsCopy = Nothing
            ' load column mapping
            LoadColumnMappings()

            ' A table is now chosen, so there is something to refresh metadata against.
            RefreshMetadataButton.Enabled = True
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Me)
        End Try
    End Sub

    ' close button
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelNew.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    ' clear form
    Private Sub ClearForm()
        ResetOptionalControlToNotVisible()
    End Sub

    ' dest conn mgr
    Private Sub cboDestinationConnectionManager_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboDestinationConnectionManager.SelectedIndexChanged
        Try
            If mIsLoading Then Exit Sub

            ' The placeholder means no connection. ClearForm disables the table combo until a real
            ' connection is picked.
            If Me.cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager Then
                ClearForm()
                Exit Sub
            End If

            ' Sentinel list entry. It opens the package connection dialog instead of selecting a
            ' connection.
            If Me.cboDestinationConnectionManager.SelectedItem.ToString = "<Create New ADO.net Connection>" Then

                ' Create a new connection manager
                Dim svc As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)

                If Not svc Is Nothing Then
                    Dim conn As System.Collections.ArrayList = svc.CreateConnection("ADO.NET:SQL")
                    Dim cm As ConnectionManager
                    If Not conn Is Nothing AndAlso conn.Count > 0 Then
                        cm = TryCast(conn(0), ConnectionManager)

                        If Not cm Is Nothing Then
                            ' Only ADO.NET connections to SQL Server are accepted. Any other kind
                            ' is refused and the list is reloaded with nothing preselected.
                            If cm.CreationName.Contains("ADO.NET:SQL") OrElse cm.CreationName.Contains("ADO.NET:System.Data.SqlClient") Then
                                LoadADOConnectionsList(cboDestinationConnectionManager, mConnections, cm.ID)
                            Else
                                MessageHandler.ShowMessage("You must select an ADO.NET that is a SQL Server Database", "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Nothing)
                                LoadADOConnectionsList(cboDestinationConnectionManager, mConnections, String.Empty)
                            End If
                        Else
                            LoadADOConnectionsList(cboDestinationConnectionManager, mConnections, String.Empty)
                        End If
                    Else
                        ' The dialog was cancelled or created nothing, so the combo goes back to
                        ' its first entry.
                        cboDestinationConnectionManager.SelectedIndex = 0
                    End If
                    Exit Sub
                End If
            End If

            ' The table combo and mappings group are enabled only once the selected name resolves
            ' to a connection manager.
            If Not GetSelectedConnectionManager() Is Nothing Then
                mTablesNeedRefreshed = True
                ChangeFormToShowDestinationOptions()
                Me.MappingsGroup.Enabled = True
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Me)
        End Try
    End Sub

    ' cmd timeout
    Private Sub CommandTimeoutTextbox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CommandTimeoutTextbox.Validating
        Dim result As Integer = 0
        ' Non-numeric, empty, negative or out-of-range text keeps focus in the box. For example,
        ' "2147483648" fails TryParse.
        If Not Int32.TryParse(Me.CommandTimeoutTextbox.Text, result) Then
            e.Cancel = True
        Else
            If result < 0 Then
                e.Cancel = True
            End If
        End If
    End Sub

    ' Handles row style color change if the user selected the key attribute
    Private Sub GridView1_RowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        Dim view As GridView = CType(sender, GridView)
        ' Only data rows have non-negative handles. Other row handles have no ColumnMapping behind
        ' them.
        If e.RowHandle >= 0 Then
            If CType(view.GetRow(e.RowHandle), ColumnMapping).IsKey Then
                e.Appearance.BackColor = System.Drawing.Color.LightGreen
            Else
                e.Appearance.BackColor = System.Drawing.Color.White
            End If
        End If
    End Sub
#End Region

    'cbo destination table name click
    Private Sub cboDestinationTableName_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cboDestinationTableName.Click
        Try
            ' Offline mode would make the table query fail, so the user is told instead.
            If IsPackageInOfflineMode(Me.GetSelectedConnectionManager) Then
                MessageHandler.ShowMessage("Package is in offline mode. Cannot retrieve list of tables.", "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Nothing)
                Return
            End If

            ' The table list is fetched on the first click, on the first click after the dialog
            ' opened with only the saved name in the list, or after the connection changed.
            If cboDestinationTableName.Items.Count = 0 OrElse mTablesNeedRefreshed Then
                mTablesNeedRefreshed = False
                LoadTablesFromConnectionManagerIntoCombobox(Me.GetSelectedConnectionManager(), cboDestinationTableName, False)
                If Not String.IsNullOrEmpty(mPreviousSelectedDestinationTableName) Then
                    ' FindStringExact returns -1 when the saved table no longer exists, which
                    ' leaves nothing selected.
                    cboDestinationTableName.SelectedIndex = cboDestinationTableName.FindStringExact(mPreviousSelectedDestinationTableName)
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    'Sets the metadata
    Private Sub RefreshMetadataButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RefreshMetadataButton.Click
        Try
            Dim tableName As String = String.Empty

            If IsPackageInOfflineMode(Me.GetSelectedConnectionManager) Then
                MessageHandler.ShowMessage("Package is in offline mode. Cannot retrieve list of tables.", "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Nothing)
                Return
            End If

            ' The early Returns below still pass through Finally, so the loading indicator is
            ' always hidden.
            BaseForm.ShowLoading("", "Refreshing Metadata...")

            ' check if actually typed megadata or selected from combobox
            If cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager Then
                MessageHandler.ShowMessage("Please select a connection manager.", "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Nothing)
                Return
            Else
                If Not cboDestinationTableName.SelectedItem Is Nothing Then
                    tableName = cboDestinationTableName.SelectedItem.ToString
                Else
                    MessageHandler.ShowMessage("Please choose a destination table first", "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Nothing)
                    Return
                End If
            End If

            ' Save connection ID. This is not done already in this component.
            SaveConnectionManager(GetSelectedConnectionManager(), "DestinationConnection", mMetaData)

            ' Set the destination table name just in case it isn't saved yet.
            mMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME").Value = tableName

            ' refresh metadata
            DirectCast(mDesignTimeComponent, IDTSDesigntimeComponent100).AcquireConnections(Nothing)
            Try
                ' ReinitializeMetaData reads the connection and table name written just above. It must
                ' run between AcquireConnections and ReleaseConnections.
                DirectCast(mDesignTimeComponent, IDTSDesigntimeComponent100).ReinitializeMetaData()
            Finally
                DirectCast(mDesignTimeComponent, IDTSDesigntimeComponent100).ReleaseConnections()
            End Try

            ' Clear the input column information from the GUI (cache)
            InputColumnsLookupEdit.DataSource = Nothing

            ' Update the external cache columns for the destination.
            mExternalColumnsCopy = GetDestinationSchemaTableColumns(tableName, cboDestinationConnectionManager.SelectedItem.ToString, mConnections)

            ' Update the grid for changes in the outer columns.
            mColumnMappings = RefreshColumnMappingsFromMetadata(mMetaData, mColumnMappings, mExternalColumnsCopy)

            ' load grid
            LoadColumnMappings()
        Catch ex As Exception
            MessageHandler.ShowMessage(String.Format("Could not refresh metadata. Error was: {0}", ex.Message), "Information", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Nothing)
        Finally
            BaseForm.HideLoading()
        End Try
    End Sub

    ''' <summary>
    ''' Runs when a grid cell's lookup editor gets focus. Sender is that in-place LookUpEdit. It
    ''' limits the list so each input column can be picked in only one row.
    ''' </summary>
    Private Sub InputColumnsLookupEdit_Enter_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles InputColumnsLookupEdit.Enter

        Try

            ' Get LookupEditor and the text in it
            ' Then get the valid values available based on the datasource
            Dim currentEditor As DevExpress.XtraEditors.LookUpEdit = CType(sender, DevExpress.XtraEditors.LookUpEdit)
            Dim currentInputColumnDisplayText As ListItem = Nothing
            ' Empty text or "<ignore>" means the row has no column, so nothing is added back for
            ' it.
            If Not String.IsNullOrEmpty(currentEditor.Text) AndAlso currentEditor.Text <> "<ignore>" Then
                currentInputColumnDisplayText = New ListItem(currentEditor.Text, currentEditor.Properties.GetKeyValueByDisplayText(currentEditor.Text))
            End If

            ' Remove any items in the data sources that were previously set
            ' to something other than the user selected column
            Dim currentMappings As List(Of ColumnMapping) = GridControl1.DataSource
            ' Work on a copy so removing items here never shrinks the master list used by later
            ' rows.
            Dim remainingListOfAvailableColumns As System.Collections.Generic.List(Of ZENMEFEN.TaskFactory.UpdateBatchTransform.ListItem) = mListOfAvailableColumns.ToList()

            For Each currentMapping As UpdateBatchTransform.ColumnMapping In currentMappings
                If Not String.IsNullOrEmpty(currentMapping.InputColumnID) Then
                    ' This also removes the current row's own column. It is added back below so
                    ' the editor can still show the row's value.
                    Dim itemToRemove As ListItem = remainingListOfAvailableColumns.FirstOrDefault(Function(item) item.Value.ToString = currentMapping.InputColumnID)
                    If Not itemToRemove Is Nothing Then
                        remainingListOfAvailableColumns.Remove(itemToRemove)
                    End If
                End If
            Next

            If Not currentInputColumnDisplayText Is Nothing Then
                remainingListOfAvailableColumns.Add(currentInputColumnDisplayText)
            End If

            ' Reloads the cbo associated with the column mappings
            ReloadInputColumnsComboBox(currentEditor, remainingListOfAvailableColumns)

        Catch
            ' Don't do anything
        End Try

    End Sub

    ' Reloads the input columsn combobox with the collection of input columns provided
    Protected Sub ReloadInputColumnsComboBox(ByVal currentEditor As DevExpress.XtraEditors.LookUpEdit, ByVal columns As List(Of ZENMEFEN.TaskFactory.UpdateBatchTransform.ListItem))

        ' Set datasource to emtpy. Avoids some missing object references below.
        currentEditor.Properties.DataSource = Nothing

        ' Clear all columns
        CType(currentEditor.Properties.Columns, CollectionBase).Clear()

        ' We have to sort the columns independently of the inpputcolumnLoolupEdit.ListSource as
        ' that matches the grid rows and the values don't get correctly correlated with grid values.
        ' Our solution is to save the datasource, clear it, sort it, and then reload it.
        Dim testList As New List(Of ListItem)
        ' The list is sorted on a separate copy. Sorting the editor's bound source would move
        ' values out of line with the grid rows.
        testList.AddRange(columns.ToArray())
        testList.Sort(Function(x, y) String.Compare(x.Text, y.Text))
        ' Inserted after sorting so "<ignore>" is always first. Its empty Value is what
        ' SaveColumnMappings treats as an unmapped row.
        testList.Insert(0, New ListItem() With {.Value = "", .Text = "<ignore>"})

        Dim editor_prv As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit = currentEditor.Properties
        editor_prv.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
        ' Columns(0) and (1) rely on the Clear above and this add order: Value stays hidden and
        ' Text is shown.
        editor_prv.Columns(0).Visible = False

        editor_prv.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
        editor_prv.Columns(1).Caption = "Input Columns"

        editor_prv.DisplayMember = "Text"
        editor_prv.ValueMember = "Value"
        ' DataSource is set last, after the columns and members are defined, so the editor binds
        ' to the right fields.
        editor_prv.DataSource = testList
    End Sub
End Class
End Namespace
