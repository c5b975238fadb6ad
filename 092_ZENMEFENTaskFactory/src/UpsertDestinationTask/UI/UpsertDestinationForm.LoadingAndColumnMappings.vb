Imports DevExpress.XtraTreeList.Nodes
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.Core100
Imports ZENMEFEN.TaskFactory.Framework.UI.Forms
Imports ZENMEFEN.TaskFactory.Framework.UI.TaskUI
Imports ZENMEFEN.TaskFactory.PWDTSDestUI100
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities100

Namespace UpsertDestinationTask.UI
    Partial Public Class UpsertDestinationForm
        Inherits MappedColumnsBaseForm

#Region "Private Methods"

        ''' <summary>
        ''' Copies every stored custom property into its control, and sets the previous-selection
        ''' fields that later change checks compare against. A property that is missing or has no
        ''' value leaves its control at its designer default, except the command timeout, which
        ''' falls back to "0". The order matters: the saved table name and the mappings are read
        ''' before LoadColumnMappingsAndMetadataTables is called, and the access mode is set before
        ''' it is tested.
        ''' </summary>
        Private Sub LoadFormPropertiesAndSetPreviousVariables()

            'load destination table name and variables first
            Dim destinationTableProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
            If destinationTableProperty IsNot Nothing AndAlso destinationTableProperty.Value IsNot Nothing Then
                ' The saved name is added as the only item in the table combo box, so index 0
                ' selects it. The refresh flag and button are set so that the full table list can
                ' be fetched later; the combo box holds just this one name for now.
                mPreviousSelectedDestinationTableName = destinationTableProperty.Value.ToString
                cboDestinationTableName.Items.Add(mPreviousSelectedDestinationTableName)
                cboDestinationTableName.SelectedIndex = 0
                mTablesNeedRefreshed = True
                RefreshMetadataButton.Enabled = True
            End If

            'fill the mappings from the metadata first
            mColumnMappings = CreateColumnMappingsFromMetadata(mMetaData)
            ' Mappings come from the saved metadata here, before any table is read.
            ' LoadListViewWithColumns rebuilds them from the metadata tables only when
            ' mColumnMappings is Nothing.
            mColumnUpdateMappings = CreateUpdateMappingsFromMetadata(mMetaData)

            'Load form properties
            'Enable Identity Insert
            Dim identityInsertProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("ENABLE_IDENTITY_INSERT")
            If identityInsertProperty IsNot Nothing AndAlso identityInsertProperty.Value IsNot Nothing Then
                ' The stored value is converted with Convert.ToBoolean, so it may be a Boolean or
                ' a string such as "True".
                chkEnableIdentityInsert.Checked = Convert.ToBoolean(identityInsertProperty.Value)
            End If

            Dim insertRowsProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE")
            If insertRowsProperty IsNot Nothing AndAlso insertRowsProperty.Value IsNot Nothing Then
                ' FindStringExact returns -1 when the saved variable name is not in the list, and
                ' setting SelectedIndex to -1 leaves the combo box with no selection instead of
                ' throwing.
                InsertRowCountVariableComboBox.SelectedIndex = _
                    InsertRowCountVariableComboBox.FindStringExact(insertRowsProperty.Value.ToString)
            End If

            Dim updateRowsProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE")
            If updateRowsProperty IsNot Nothing AndAlso updateRowsProperty.Value IsNot Nothing Then
                UpdateRowCountVariableComboBox.SelectedIndex = _
                       UpdateRowCountVariableComboBox.FindStringExact(updateRowsProperty.Value.ToString)
            End If

            Dim actionUpdateProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("ACTION_UPDATE")
            If actionUpdateProperty IsNot Nothing AndAlso actionUpdateProperty.Value IsNot Nothing Then
                UpdateActionCheckbox.Checked = Convert.ToBoolean(actionUpdateProperty.Value)
            End If

            Dim actionInsertProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("ACTION_INSERT")
            If actionInsertProperty IsNot Nothing AndAlso actionInsertProperty.Value IsNot Nothing Then
                InsertActionCheckbox.Checked = Convert.ToBoolean(actionInsertProperty.Value)
                ' Identity insert can only be changed while the insert action is on. For example,
                ' a saved ACTION_INSERT of False leaves the identity insert checkbox disabled.
                chkEnableIdentityInsert.Enabled = InsertActionCheckbox.Checked
            End If

            Dim commitTransactionProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("TURN_OFF_INTERNAL_TRANSACTION")
            If commitTransactionProperty IsNot Nothing AndAlso commitTransactionProperty.Value IsNot Nothing Then
                CommitTransactionCheckbox.Checked = Convert.ToBoolean(commitTransactionProperty.Value)
            End If

            Dim postUpdateColumnProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("POST_UPDATE_COLUMN")
            If postUpdateColumnProperty IsNot Nothing AndAlso postUpdateColumnProperty.Value IsNot Nothing Then
                ' The post-update column is only kept in a field here. No control is selected from
                ' it in this method.
                mSelectedPostUpdateColumn = postUpdateColumnProperty.Value.ToString
            End If

            UseMergeStatementCheckbox.Checked = Convert.ToBoolean(mMetaData.CustomPropertyCollection("Use Merge Statement").Value)

            FailAfterScriptCheckbox.Checked = _
                Convert.ToBoolean(mMetaData.CustomPropertyCollection("Fail Component If After Script Throws Exception").Value)

            FailBeforeScriptCheckbox.Checked = _
               Convert.ToBoolean(mMetaData.CustomPropertyCollection("Fail Component If Before Script Throws Exception").Value)

            If mMetaData.CustomPropertyCollection("Before Script").Value IsNot Nothing Then
                ' Script text is shown in a syntax box that uses the SQL syntax definition
                ' resource named in the call. A script with no stored value leaves the box as it
                ' is.
                ControlsHelper.LoadSyntaxBox(mMetaData.CustomPropertyCollection("Before Script").Value.ToString, BeforeScriptTextbox, "ZENMEFEN.TaskFactory.SQLServer7_SQL.syn", True, True)
            End If

            If mMetaData.CustomPropertyCollection("After Script").Value IsNot Nothing Then
                ControlsHelper.LoadSyntaxBox(mMetaData.CustomPropertyCollection("After Script").Value.ToString, AfterScriptTextBox, "ZENMEFEN.TaskFactory.SQLServer7_SQL.syn", True, True)
            End If

            Dim commandTimeoutProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("COMMAND_TIMEOUT")
            If commandTimeoutProperty IsNot Nothing AndAlso commandTimeoutProperty.Value IsNot Nothing Then
                CommandTimeoutTextbox.Text = commandTimeoutProperty.Value.ToString()
            Else
                ' A missing timeout is shown as "0", so the textbox never starts empty.
                CommandTimeoutTextbox.Text = "0"
            End If

            Dim accessModeProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("AccessMode")
            If accessModeProperty IsNot Nothing AndAlso accessModeProperty.Value IsNot Nothing Then
                ' The access mode is stored as the underlying ListItem value, not as display text,
                ' so it is matched against each item's Value.
                TableAccessModeCombobox.SelectedIndex = GetSelectedIndexFromListItem(TableAccessModeCombobox, accessModeProperty.Value)
            End If

            ' In TableFromVariable mode the destination table name is the value held in a package
            ' variable, not the combo box text.
            If CInt(DirectCast(TableAccessModeCombobox.SelectedItem, ListItem).Value) = Enums.UpsertAccessModeEnum.TableFromVariable Then
                'load the variable and destination table
                Dim variableProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("OpenRowsetVariable")
                If variableProperty IsNot Nothing AndAlso variableProperty.Value IsNot Nothing Then
                    TableVariableCombobox.SelectedIndex = TableVariableCombobox.FindStringExact(variableProperty.Value.ToString)

                    If TableVariableCombobox.SelectedIndex >= 0 Then
                        ' mVariables is indexed by the variable name, and that variable's value
                        ' becomes the previous table name. For example, with a variable holding
                        ' "dbo.Customers" selected, later change checks compare against
                        ' "dbo.Customers". The lookup only runs when the name was found in the
                        ' combo box.
                        mPreviousSelectedDestinationTableName = mVariables(variableProperty.Value).Value.ToString
                    End If
                End If
            End If

            'load the packaged metadata
            mExternalColumnsCopy = _
                GetExternalMetadataCopyFromExternalColumns(mMetaData.InputCollection(0).ExternalMetadataColumnCollection)

            ' This runs after mColumnMappings and mExternalColumnsCopy are set and uses the
            ' previous table name worked out above. In variable mode, that name is the variable's
            ' value rather than the DESTINATION_TABLE_NAME property.
            LoadColumnMappingsAndMetadataTables(mPreviousSelectedDestinationTableName)

            Dim updateMethodProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("UPDATE_METHOD")
            If updateMethodProperty IsNot Nothing AndAlso updateMethodProperty.Value IsNot Nothing Then
                ' The update and upsert methods are matched by ListItem value, like the access
                ' mode. A stored value with no matching item gives index -1, which leaves the
                ' combo box with no selection.
                UpdateMethodComboBox.SelectedIndex = GetSelectedIndexFromListItem(UpdateMethodComboBox, updateMethodProperty.Value)
            End If

            Dim upsertMethodProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("UPSERT_METHOD")
            If upsertMethodProperty IsNot Nothing AndAlso upsertMethodProperty.Value IsNot Nothing Then
                UpsertMethodCombobox.SelectedIndex = GetSelectedIndexFromListItem(UpsertMethodCombobox, upsertMethodProperty.Value)
            End If

            Dim rowFlagColumnProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN")
            If rowFlagColumnProperty IsNot Nothing AndAlso rowFlagColumnProperty.Value IsNot Nothing Then
                ' This match works only because UpsertDestinationForm_Load fills
                ' RowFlagColumnCombobox with the source columns before this method runs.
                RowFlagColumnCombobox.SelectedIndex = _
                       RowFlagColumnCombobox.FindStringExact(rowFlagColumnProperty.Value.ToString)
            End If

            Dim insertValueProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN_INSERT_VALUE")
            If insertValueProperty IsNot Nothing AndAlso insertValueProperty.Value IsNot Nothing Then
                ' The four row-flag values are shown as plain text. They are not checked or
                ' converted here.
                InsertValueForRowFlagTextbox.Text = insertValueProperty.Value.ToString
            End If

            Dim updateValueProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN_UPDATE_VALUE")
            If updateValueProperty IsNot Nothing AndAlso updateValueProperty.Value IsNot Nothing Then
                UpdateValueForRowFlagTextbox.Text = updateValueProperty.Value.ToString
            End If

            Dim deleteValueProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN_DELETE_VALUE")
            If deleteValueProperty IsNot Nothing AndAlso deleteValueProperty.Value IsNot Nothing Then
                DeleteValueForRowFlagTextbox.Text = deleteValueProperty.Value.ToString
            End If

            Dim rejectValueProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN_REJECT_VALUE")
            If rejectValueProperty IsNot Nothing AndAlso rejectValueProperty.Value IsNot Nothing Then
                RejectValueForRowFlagTextbox.Text = rejectValueProperty.Value.ToString
            End If

            Dim useCustomTempTableProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("Use Custom Temp Table")
            If useCustomTempTableProperty IsNot Nothing AndAlso useCustomTempTableProperty.Value IsNot Nothing Then
                ' The checkbox and the temp table definition are loaded separately, so a stored
                ' definition is shown even when the checkbox is off.
                UseCustomTempTableCheckbox.Checked = Convert.ToBoolean(useCustomTempTableProperty.Value)
            End If

            Dim tempTableDefinitionProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("Custom Temp Table Definition")
            If tempTableDefinitionProperty IsNot Nothing AndAlso tempTableDefinitionProperty.Value IsNot Nothing Then
                ControlsHelper.LoadSyntaxBox(tempTableDefinitionProperty.Value.ToString, TempTableSyntaxBox, "ZENMEFEN.TaskFactory.SQLServer7_SQL.syn", True, True)
            End If

        End Sub

        ''' <summary>
        ''' Returns the index of the first item whose ListItem.Value equals the given value, using
        ''' Visual Basic's runtime Object comparison. It returns -1 when no item matches or the
        ''' combo box is empty, and the callers assign that straight to SelectedIndex.
        ''' </summary>
        Private Function GetSelectedIndexFromListItem(ByVal comboBox As ComboBox, ByVal value As Object) As Integer
            For i As Integer = 0 To comboBox.Items.Count - 1
                If DirectCast(comboBox.Items(i), ListItem).Value = value Then
                    Return i
                End If
            Next

            Return -1
        End Function

#End Region

#Region "Event Methods"

        ''' <summary>
        ''' Sets up the form in a fixed order: it rejects a component with no input columns, fills
        ''' the row-flag combo box, restores the saved properties, then sets the header text and
        ''' icon. mIsLoading stays True for the whole load and is cleared in Finally.
        ''' </summary>
        Private Sub UpsertDestinationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                mIsLoading = True

                Dim virtualColumns As IDTSVirtualInputColumnCollection100 = mMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection
                ' The destination needs at least one upstream column. With none, the user is told
                ' and the form is closed before anything is loaded.
                If virtualColumns Is Nothing OrElse virtualColumns.Count = 0 Then
                    'There are no columns so this destination cannot run
                    MessageHandler.ShowMessage _
                    ("You must add an input with at least one column before using the upsert destination task.", _
                                     "Add Input", MessageBoxButtons.OK, MessageBoxIcon.Error, Nothing)
                    ' Close does not leave this method, so Exit Sub skips the load steps below.
                    Me.Close()
                    Exit Sub
                End If

                ' The Finally block also runs on the early Exit Sub above, so HideLoading is
                ' called and mIsLoading is reset on every path out of this method.
                BaseForm.ShowLoading("", "")

                ' This fill must come before LoadFormPropertiesAndSetPreviousVariables, which
                ' looks up the saved row-flag column by exact text in this combo box.
                LoadColumnsSourceIntoCombobox(RowFlagColumnCombobox)

                LoadFormPropertiesAndSetPreviousVariables()
                TreeList1.Dock = DockStyle.Fill

                TaskNameLabel.Text = "Upsert Destination"
                TaskDescriptionLabel.Text = "Configure the properties below to Upsert data to a destination"
                IconPictureBox.Image = DirectCast(My.Resources.ResourceManager.GetObject("Upsert_small1"), Image)
            Catch ex As Exception
                ' Any load failure is shown to the user and the form is closed, so a half-loaded
                ' form is never left open.
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
                Me.Close()
            Finally
                mIsLoading = False
                BaseForm.HideLoading()
            End Try

        End Sub

        Private Function GetSelectedConnectionManager() As ConnectionManager
            ' The connection manager is found by the display name of the selected combo item
            ' within mConnections.
            Return MyBase.GetSelectedConnectionManager(cboDestinationConnectionManager.SelectedItem.ToString, mConnections)

        End Function

        ''' <summary>
        ''' Code changes where the first time the control is selected
        ''' </summary>
        Private Sub ChangeFormToShowDestinationOptions()

            ' The reset disables the table name combo box, and the next lines enable it again
            ' together with the other destination controls.
            ResetOptionalControlToNotVisible()

            lblDestinationTableName.Visible = True
            cboDestinationTableName.Enabled = True
            TableAccessModeCombobox.Enabled = True
            TableVariableCombobox.Enabled = True

        End Sub

        ''' <summary>
        ''' Only the table name combo box is disabled; no control is hidden here.
        ''' </summary>
        Private Sub ResetOptionalControlToNotVisible()
            cboDestinationTableName.Enabled = False
        End Sub

        ''' <summary>
        ''' Binds mColumnMappings to the grid. When the list is Nothing, because no saved mappings
        ''' existed or ClearPreviousColumnMappingsIfFormValuesChanged discarded them, it is first
        ''' rebuilt from the input and destination metadata. Errors are reported but not rethrown,
        ''' so the form stays open.
        ''' </summary>
        Private Sub LoadListViewWithColumns()
            Try
                If mColumnMappings Is Nothing Then
                    'Fill list with values for the mapping from the metadata tables
                    mColumnMappings = GetColumnMappingsFromMetaDataTables(mMetaData, mInputMetaDataTable, mExternalColumnsCopy)
                    ' Identity insert is switched on automatically when a mapping list is rebuilt
                    ' for a destination that has any identity column. It is never switched off
                    ' here.
                    If mExternalColumnsCopy.Where(Function(t) t.IsIdentity).Select(Function(t) t).Count > 0 Then
                        chkEnableIdentityInsert.Checked = True
                    End If
                End If

                GridControl1.DataSource = mColumnMappings

            Catch ex As Exception
                MessageHandler.ShowMessage("Failed to load listview with columns: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

            End Try

        End Sub

        ''' <summary>
        ''' Adds an unmapped entry, with an empty input column and input ID, for each destination
        ''' column that has no mapping with the same destination name. For example, destination
        ''' columns A, B and C with mappings for A and B gain one new entry for C. Existing entries
        ''' are kept unchanged.
        ''' </summary>
        Private Sub AddNewlyAddedColumns()
            'Add any newly added columns during failed run and add them to mappings
            For Each metadataColumn As ExternalMetadataColumnCopy In mExternalColumnsCopy
                ' Because each new entry is added to mColumnMappings within the loop, a
                ' destination name that appears twice in mExternalColumnsCopy gets only one entry.
                If mColumnMappings.FirstOrDefault(Function(p) p.DestinationColumn = metadataColumn.Name) Is Nothing Then
                    Dim colMap As New ColumnMapping
                    colMap.InputColumn = ""
                    colMap.InputColumnID = ""

                    colMap.DestinationColumn = metadataColumn.Name

                    mColumnMappings.Add(colMap)

                End If

            Next
        End Sub

        ''' <summary>
        ''' Records the current table and connection selections as the baseline for the next
        ''' ClearPreviousColumnMappingsIfFormValuesChanged call. A selection that is Nothing leaves
        ''' the stored value unchanged.
        ''' </summary>
        Private Sub SetPreviouslySelectedProperties()

            If Me.cboDestinationTableName.SelectedItem IsNot Nothing Then
                mPreviousSelectedDestinationTableName = cboDestinationTableName.SelectedItem.ToString
            End If
            If cboDestinationConnectionManager.SelectedItem IsNot Nothing Then
                mPreviousSelectedDestinationManager = cboDestinationConnectionManager.SelectedItem.ToString
            End If

        End Sub

        ''' <summary>
        ''' Sets mColumnMappings to Nothing when the destination differs from the recorded baseline,
        ''' so the list is rebuilt for the new target. Nothing is cleared while a baseline value is
        ''' still Nothing. For example, on the first pass with no saved table, the mappings are
        ''' kept.
        ''' </summary>
        Private Sub ClearPreviousColumnMappingsIfFormValuesChanged()
            If mPreviousSelectedDestinationManager IsNot Nothing AndAlso cboDestinationConnectionManager.SelectedItem IsNot Nothing Then
                If cboDestinationConnectionManager.SelectedItem.ToString <> mPreviousSelectedDestinationManager Then
                    mColumnMappings = Nothing
                End If
            End If

            If mPreviousSelectedDestinationTableName IsNot Nothing Then
                ' In Table mode, the selected table name is compared with the baseline. In any
                ' other access mode, the value of the selected variable is compared instead.
                If CInt(DirectCast(TableAccessModeCombobox.SelectedItem, ListItem).Value) = Enums.UpsertAccessModeEnum.Table Then
                    If cboDestinationTableName.SelectedItem IsNot Nothing Then
                        If cboDestinationTableName.SelectedItem.ToString <> mPreviousSelectedDestinationTableName Then
                            mColumnMappings = Nothing
                        End If
                    End If
                Else
                    ' AndAlso binds tighter than OrElse, so the mappings are cleared when the "new
                    ' variable" entry is selected, or when the selected variable's value differs
                    ' from the baseline table name.
                    If TableVariableCombobox.SelectedItem IsNot Nothing AndAlso _
                    TableVariableCombobox.SelectedItem.ToString = SelectNewVariable OrElse _
                    (TableVariableCombobox.SelectedItem IsNot Nothing AndAlso _
                      mVariables(TableVariableCombobox.SelectedItem.ToString).Value.ToString <> mPreviousSelectedDestinationTableName) Then
                        mColumnMappings = Nothing
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Saves the form properties first, then the column mappings. The dialog result is set to
        ''' OK and the form is hidden only if both succeed. A mapping error keeps the form open so
        ''' the user can correct it.
        ''' </summary>
        Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles btnSave.Click
            Try
                If SaveFormProperties() Then

                    Try
                        SaveColumnMappings(mMetaData, mColumnMappings, mExternalColumnsCopy, UpdateActionCheckbox.Checked)
                    Catch ex As Exception
                        ' SaveColumnMappings throws an exception with an empty message when the
                        ' user chooses to go back and define a key, so nothing is shown in that
                        ' case and the save is just abandoned.
                        If ex.Message.Length > 0 Then
                            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        End If
                        Exit Sub
                    End Try
                    DialogResult = Windows.Forms.DialogResult.OK
                    ' The form is hidden rather than closed, with DialogResult already set to OK.
                    Me.Hide()

                End If
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)

            End Try
        End Sub

#End Region

#Region "Protected Methods"

        ''' <summary>
        ''' Rebuilds the input's external metadata from the current mappings. For each mapping whose
        ''' destination column exists, it creates one external column, and if an input column is
        ''' mapped it sets that column to read-only, links it and tags it with mapping, key,
        ''' identity and update-match properties. Unmapped input columns are then ignored, and the
        ''' method checks the key rules and that at least one mapping matched a destination column.
        ''' It returns the mappings that matched, or throws with a message for the user.
        ''' </summary>
        Protected Function SaveColumnMappings(ByVal metaData As IDTSComponentMetaData100, ByVal currentMappings As List(Of ColumnMapping), ByVal destinationMetaDataTAble As List(Of ExternalMetadataColumnCopy), Optional ByVal isUsingUpdate As Boolean = True) As List(Of ColumnMapping)
            For Each p As IDTSInputColumn100 In mMetaData.InputCollection(0).InputColumnCollection
                ' Every input column is unlinked before the external columns are removed below, so
                ' no input column keeps the ID of a removed external column.
                p.ExternalMetadataColumnID = 0

            Next

            RemovePropertiesFromInputColumns(metaData)

            Dim returnMapping As List(Of ColumnMapping)
            Dim tmpMappings As New List(Of ColumnMapping)
            Dim keyPresent As Boolean = False
            Dim updateFound As Boolean = False

            If currentMappings IsNot Nothing Then
                ' The combo box's ListItem value is converted to Integer and then to the update
                ' method enum.
                Dim updateMethod As Enums.UpsertUpdateMethod = CInt(DirectCast(UpdateMethodComboBox.SelectedItem, ListItem).Value)

                Dim updateMappings As List(Of ColumnMapping) = Nothing
                ' With Bulk Update no match columns are marked, so updateMappings stays
                ' Nothing.
                If updateMethod <> Enums.UpsertUpdateMethod.BulkUpdate Then
                    'if they are using a update statement then here
                    updateMappings = GetUpdateMethodColumnMappings()
                End If

                Dim input As IDTSInput100 = mMetaData.InputCollection(0)
                Dim virtualInput As IDTSVirtualInput100 = input.GetVirtualInput
                'Reset the external metadata column array for the input
                input.ExternalMetadataColumnCollection.RemoveAll()

                For Each colMapping As ColumnMapping In currentMappings
                    Dim destinationColumn As ExternalMetadataColumnCopy = (From p In destinationMetaDataTAble _
                                                                Where p.Name = colMapping.DestinationColumn _
                                                                Select p).FirstOrDefault

                    ' A mapping whose destination name is not in destinationMetaDataTAble is
                    ' skipped entirely. It is not returned, and it does not count toward the key
                    ' or "at least one column" checks.
                    If destinationColumn IsNot Nothing Then
                        colMapping.IsDestinationIdentity = destinationColumn.IsIdentity

                        'Setup the mappings for later
                        tmpMappings.Add(colMapping)

                        Dim extColumn As IDTSExternalMetadataColumn100

                        ' The collection indexer throws when the name is absent, and the Catch
                        ' then creates the column with the destination's type details. All columns
                        ' were removed before the loop, so a lookup only succeeds for a
                        ' destination name already added earlier in this loop, which is then
                        ' reused.
                        Try
                            'See if the column exists in the dictionary
                            extColumn = input.ExternalMetadataColumnCollection.Item(colMapping.DestinationColumn)
                        Catch
                            'Add the column
                            extColumn = input.ExternalMetadataColumnCollection.New()
                            'Set the values for the external column
                            extColumn.Name = colMapping.DestinationColumn
                            extColumn.DataType = destinationColumn.DataType
                            extColumn.Length = destinationColumn.Length
                            extColumn.Precision = destinationColumn.Precision
                            extColumn.Scale = destinationColumn.Scale
                            extColumn.CodePage = destinationColumn.CodePage
                        End Try

                        ' InputColumnID holds the upstream lineage ID as text. An empty value
                        ' means the destination column has no source, so no input column is
                        ' created or tagged for it.
                        If String.IsNullOrEmpty(colMapping.InputColumnID) = False Then

                            Dim inputColumn As IDTSVirtualInputColumn100 = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(Convert.ToInt32(colMapping.InputColumnID))

                            Dim inputCol As IDTSInputColumn100

                            ' Setting the usage to read-only on the design-time component adds the
                            ' upstream column to the input if needed and returns the input column,
                            ' which is then linked and tagged.
                            inputCol = _
                               DirectCast( _
                               mDesignTimeComponent, _
                               IDTSDesigntimeComponent100).SetUsageType(input.ID, virtualInput, inputColumn.LineageID, DTSUsageType.UT_READONLY)

                            inputCol.ExternalMetadataColumnID = extColumn.ID
                            'Setup the mappings
                            AddOrUpdateMappingProperty(colMapping.DestinationColumn, inputCol)

                            AddOrUpdateColumnProperty(colMapping.IsKey, inputCol, "IsKeyColumn", "Is Column A Key Column")
                            AddOrUpdateColumnProperty(colMapping.IsDestinationIdentity, inputCol, "IsIdentityColumn", "Is Column An Identity Column")

                            ' Only the first update mapping whose input column name equals this
                            ' input column's name is applied. For example, with ColumnCompare
                            ' nodes checked for "Amount" and "Status", only those two input
                            ' columns get the UseAsUpdateMatchColumn property.
                            If updateMethod <> Enums.UpsertUpdateMethod.BulkUpdate AndAlso updateMappings IsNot Nothing Then
                                'Mark the key column for updates if a update statement is being used.
                                For Each updatemap As ColumnMapping In updateMappings
                                    If updatemap.InputColumn = inputCol.Name Then
                                        AddOrUpdateColumnProperty(True, inputCol, "UseAsUpdateMatchColumn", "Set to true if the column will be used as a column match during updates")
                                        If String.IsNullOrEmpty(updatemap.DestinationColumn) = False Then
                                            AddOrUpdateColumnProperty(updatemap.DestinationColumn, inputCol, "UpdateMethodDestinationColumn", "Update Method Destination Column")
                                        End If

                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        ' Despite its name, this flag records that at least one mapping matched a
                        ' destination column, whether or not an input column was mapped to it.
                        updateFound = True

                        If colMapping.IsKey Then
                            keyPresent = True
                        End If
                    End If
                Next

                'Remove all the metadata columns that are no longer needed and its corresponding mapped input column
                RemoveMappedInputColumnsNotInUse(virtualInput, input)

                ' Single-input modes must have a key whenever updates are used. Row Flag Compare
                ' only warns, because rows can then be told apart by the row flag column.
                If CInt(DirectCast(UpsertMethodCombobox.SelectedItem, ListItem).Value) <> Enums.UpsertMethod.RowFlagCompare Then
                    ' A missing key is only an error when updates are in use. btnSave_Click passes
                    ' the update checkbox state, so an insert-only save without a key succeeds.
                    If keyPresent = False And isUsingUpdate = True Then
                        Throw New Exception("The mappings do not have a key selected for the destination table. A key must be selected.")
                    End If
                Else
                    ' The row-flag column is set to read-only and tagged after
                    ' RemoveMappedInputColumnsNotInUse has run, so that cleanup does not set it
                    ' back to ignored.
                    Try
                        Dim virtualCol As IDTSVirtualInputColumn100 = virtualInput.VirtualInputColumnCollection.Item(RowFlagColumnCombobox.SelectedItem.ToString)
                        Dim iCol As IDTSInputColumn100
                        iCol = _
                            DirectCast( _
                            mDesignTimeComponent, _
                            IDTSDesigntimeComponent100).SetUsageType(input.ID, virtualInput, virtualCol.LineageID, DTSUsageType.UT_READONLY)

                        'Mark the input column as the row flag column
                        AddOrUpdateColumnProperty(True, iCol, "IsRowFlagColumn", "Is Row Flag Column")

                    Catch ex As Exception
                        'Row flag column has not been selected yet
                    End Try

                    If keyPresent = False Then

                        If MessageHandler.ShowMessage _
                            ("A key has not been defined. If any updates or deletes are detected during the Upsert process they will be redirected to the error output. Would you like to define a key before saving?", "No key defined", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, Nothing) = Windows.Forms.DialogResult.Yes Then

                            ' The empty message tells btnSave_Click to show nothing and leave the
                            ' form open.
                            Throw New Exception("") 'user has chosen to define a key, so the save is cancelled

                        End If
                    End If

                End If

                If updateFound Then
                    returnMapping = tmpMappings
                Else
                    Throw New Exception("You must map at least one column before saving.")
                End If
            Else
                Throw New Exception("The mappings need to be set before saving.")
            End If
            Return returnMapping
        End Function

        ''' <summary>
        ''' Removes all the mapped input columns to the input that are no longer in the metadata table
        ''' </summary>
        ''' <param name="virtualInput"></param>
        ''' <param name="input"></param>
        Protected Sub RemoveMappedInputColumnsNotInUse(ByVal virtualInput As IDTSVirtualInput100, ByVal input As IDTSInput100)
            ' Gathers the lineage IDs of input columns to drop, then sets each one's usage to
            ' ignored. An input column is kept only when it has a DestinationColumn property and
            ' no IsRowFlagColumn property. The IDs are collected first so the input column
            ' collection is not changed while it is being enumerated.
            Try

                Dim tmpMapping As New List(Of Integer)

                For Each inputColumn As IDTSInputColumn100 In input.InputColumnCollection
                    If SharedMethods.GetCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "DestinationColumn") IsNot Nothing Then
                        If SharedMethods.GetCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "IsRowFlagColumn") Is Nothing Then
                            Continue For
                        End If
                    End If

                    ' Reached for a column with no DestinationColumn property, or for one that
                    ' also carries IsRowFlagColumn.
                    tmpMapping.Add(inputColumn.LineageID)

                Next

                For Each lineageId As Integer In tmpMapping
                    Try
                        Dim columnToRemove As IDTSVirtualInputColumn100 = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(lineageId)

                        DirectCast( _
                                mDesignTimeComponent, _
                                IDTSDesigntimeComponent100).SetUsageType _
                            (input.ID, virtualInput, columnToRemove.LineageID, DTSUsageType.UT_IGNORED)
                    Catch
                        ' A column that cannot be set to ignored is skipped; the rest are still
                        ' removed.
                    End Try

                Next

            Catch ex As Exception
                'do nothing if an error occurs here, because we are just trying to clean up
                'something that is already in a not mapped state.

            End Try

        End Sub

#End Region

#Region "Private Methods 2"

        ''' <summary>
        ''' ColumnCompare returns every checked node in TreeList1.Nodes. TimestampCompare and
        ''' LastUpdateCompare return exactly one pair, taken from the two combo boxes, which must both
        ''' have a selection. Any other method returns an empty list.
        ''' </summary>
        Private Function GetUpdateMethodColumnMappings() As List(Of ColumnMapping)
            ' Builds the update match pairs for SaveColumnMappings, which tags each matching input
            ' column as an update match column.
            Dim returnList As New List(Of ColumnMapping)
            Dim selectedMethod As Enums.UpsertUpdateMethod = CInt(DirectCast(UpdateMethodComboBox.SelectedItem, ListItem).Value)

            If selectedMethod = Enums.UpsertUpdateMethod.ColumnCompare Then
                For Each node As TreeListNode In TreeList1.Nodes
                    If node.Checked Then
                        ' Each checked node supplies its InputColumn and DestinationColumn field
                        ' values as text.
                        returnList.Add(New ColumnMapping With {.InputColumn = node("InputColumn").ToString, .DestinationColumn = node("DestinationColumn").ToString})
                    End If
                Next
            ElseIf selectedMethod = Enums.UpsertUpdateMethod.TimestampCompare Or selectedMethod = Enums.UpsertUpdateMethod.LastUpdateCompare Then
                ' Both combo boxes must have a selection here, or SelectedItem.ToString throws.
                ' SaveColumnMappings then reports the error to the user through btnSave_Click.
                Dim oUpsertUpdateMapping As New ColumnMapping With {.InputColumn = SourceUpdateMethodColumnComboBox.SelectedItem.ToString, .DestinationColumn = DestinationUpdateMethodColumnComboBox.SelectedItem.ToString}
                returnList.Add(oUpsertUpdateMapping)

            End If

            ' An empty list is returned when no tree nodes are checked, and no update match
            ' columns are tagged in that case.
            Return returnList

        End Function

#End Region

    End Class
End Namespace
