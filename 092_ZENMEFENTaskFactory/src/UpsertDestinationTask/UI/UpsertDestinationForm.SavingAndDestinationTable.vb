' Validates the upsert destination editor's settings and writes them onto the data flow component,
' and keeps the destination table, column metadata and input-column pickers in step with the
' user's selections. Choosing a table in cboDestinationTableName leads to
' LoadColumnMappingsAndMetadataTables, which rebuilds the input column lists and reads the
' destination columns once into the mExternalColumnsCopy cache. SaveFormProperties later reads
' mColumnMappings and the combo boxes to check the chosen update, upsert and access modes before
' any property is written. The mIsLoading flag stops selection changes made in code from
' re-entering the table handler, and mTablesNeedRefreshed forces the table list to be read again
' on the next click.
Imports Microsoft.SqlServer.Dts.Runtime.Design

Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Design
Imports Microsoft.SqlServer.Dts.Pipeline

Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Namespace UpsertDestinationTask.UI

    Partial Public Class UpsertDestinationForm
        Inherits MappedColumnsBaseForm

#Region "Private Functions"

        ''' <summary>
        ''' Returns True as soon as one mapping's input column resolves to a virtual input column
        ''' named sourceColumn. Each mapping stores its input as a lineage ID held in a string, so
        ''' it is converted and resolved by lineage. Mappings with an empty ID are unmapped and
        ''' skipped, so an empty mapping list gives False.
        ''' </summary>
        Private Function CheckIfColumnIsMappedToDestinationColumn(ByVal sourceColumn As String) As Boolean
            Dim lDTSInputColumn As IDTSVirtualInputColumnCollection100

            ' Only the first input of the component is consulted; the virtual input lists every
            ' upstream column, mapped or not.
            lDTSInputColumn = mMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection
            For Each lColumnMapping As ColumnMapping In mColumnMappings
                If String.IsNullOrEmpty(lColumnMapping.InputColumnID) = False AndAlso lDTSInputColumn.GetVirtualInputColumnByLineageID(Convert.ToInt32(lColumnMapping.InputColumnID)).Name = sourceColumn Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Checks run in a fixed order: connection, update method, upsert method, access mode. Each
        ''' failure shows a message, usually switches to the tab holding the bad control, and
        ''' returns False. Every check comes before the first property write, so a failed save
        ''' leaves the component unchanged. Only when all checks pass are the connection and
        ''' component properties written and True returned.
        ''' </summary>
        Private Function SaveFormProperties() As Boolean

            ' The placeholder entry SelectConnectionManager counts as no selection, the same as
            ' Nothing.
            If cboDestinationConnectionManager.SelectedItem Is Nothing OrElse cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager Then
                MessageHandler.ShowMessage("You must select a connection manager before saving", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return False
            End If

            ' The combo item's Value is converted with CInt and widened to the enum, so the list
            ' items must carry numeric enum values.
            Dim lUpdateMethod As Enums.UpsertUpdateMethod = CInt(DirectCast(UpdateMethodComboBox.SelectedItem, ListItem).Value)

            ' Computed before the branch but read only by the ColumnCompare case, which needs at
            ' least one compare column.
            Dim lUpdateMethodColumnMappings As List(Of ColumnMapping) = GetUpdateMethodColumnMappings()
            If lUpdateMethod = Enums.UpsertUpdateMethod.LastUpdateCompare Then

                ' SelectedIndex -1 means nothing is picked. Both the source and the destination
                ' column must be chosen before the mapping check below is worth doing.
                If SourceUpdateMethodColumnComboBox.SelectedIndex = -1 OrElse DestinationUpdateMethodColumnComboBox.SelectedIndex = -1 Then
                    MessageHandler.ShowMessage("Please select the source and destination 'Last Updated' columns in the Update Methods tab.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    XtraTabControl1.SelectedTabPage = UpdateMethodTabPage
                    Return False
                ElseIf CheckIfColumnIsMappedToDestinationColumn(SourceUpdateMethodColumnComboBox.SelectedItem.ToString) = False Then
                    MessageHandler.ShowMessage(String.Format("The column '{0}' is used as the Last Update column as part of the Update Method but it not mapped to an destination column. Please map '{0}' to a destination column.", SourceUpdateMethodColumnComboBox.SelectedItem.ToString), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    XtraTabControl1.SelectedTabPage = GeneralTabPage
                    Return False
                End If

            ElseIf lUpdateMethod = Enums.UpsertUpdateMethod.TimestampCompare Then

                ' Same two checks as the LastUpdateCompare branch, with Timestamp wording.
                If SourceUpdateMethodColumnComboBox.SelectedIndex = -1 OrElse DestinationUpdateMethodColumnComboBox.SelectedIndex = -1 Then
                    MessageHandler.ShowMessage("Please select the source and destination 'Timestamp' columns in the Update Methods tab.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    XtraTabControl1.SelectedTabPage = UpdateMethodTabPage
                    Return False
                ElseIf CheckIfColumnIsMappedToDestinationColumn(SourceUpdateMethodColumnComboBox.SelectedItem.ToString) = False Then
                    MessageHandler.ShowMessage(String.Format("The column '{0}' is used as the Timestamp column as part of the Update Method but it not mapped to an destination column. Please map '{0}' to a destination column.", SourceUpdateMethodColumnComboBox.SelectedItem.ToString), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    XtraTabControl1.SelectedTabPage = GeneralTabPage
                    Return False
                End If
            ElseIf lUpdateMethod = Enums.UpsertUpdateMethod.ColumnCompare AndAlso lUpdateMethodColumnMappings.Count = 0 Then
                MessageHandler.ShowMessage("Please select the columns that you would like to compare as part of the update process or change the Update Method to Bulk Update.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                XtraTabControl1.SelectedTabPage = UpdateMethodTabPage
                Return False
            End If


            ' Read the same way as the update method; the value decides below whether the row flag
            ' checks run and which error disposition is saved.
            Dim lUpsertMethod As Enums.UpsertMethod = CInt(DirectCast(UpsertMethodCombobox.SelectedItem, ListItem).Value)

            ' Row flag mode needs a source flag column and all four non-blank action values;
            ' whitespace-only text counts as blank because of Trim.
            If lUpsertMethod = Enums.UpsertMethod.RowFlagCompare Then

                ' The Row Flag Column select  one condition
                If RowFlagColumnCombobox.SelectedItem.ToString = SELECT_ROW_FLAG_COLUMN Then
                    MessageHandler.ShowMessage("Please select the Row Flag Column from Source", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    XtraTabControl1.SelectedTabPage = GeneralTabPage
                    Return False
                End If

                ' The Row Flag Insert Value Checks
                If InsertValueForRowFlagTextbox.Text.Trim.Length = 0 Then
                    MessageHandler.ShowMessage("Please enter the Insert Value of the Row Flag Column", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    XtraTabControl1.SelectedTabPage = RowFlagTabPage
                    Return False
                End If

                ' The Row Flag Update Value Check
                If UpdateValueForRowFlagTextbox.Text.Trim.Length = 0 Then
                    MessageHandler.ShowMessage("Please enter the Update Value of the Row Flag Column", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    XtraTabControl1.SelectedTabPage = RowFlagTabPage
                    Return False
                End If

                ' The Row Flag Delete Value Check
                If DeleteValueForRowFlagTextbox.Text.Trim.Length = 0 Then
                    MessageHandler.ShowMessage("Please enter the Delete Value of the Row Flag Column", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    XtraTabControl1.SelectedTabPage = RowFlagTabPage
                    Return False
                End If

                ' The Row Flag Reject Value Check
                If RejectValueForRowFlagTextbox.Text.Trim.Length = 0 Then
                    MessageHandler.ShowMessage("Please enter the Reject Value of the Row Flag Column", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    XtraTabControl1.SelectedTabPage = RowFlagTabPage
                    Return False
                End If


                ' Validate the values for numeric row flag columns.
                Try
                    ' Get the selected column.
                    Dim selectedColumn As IDTSVirtualInputColumn100 = mMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection(RowFlagColumnCombobox.SelectedItem.ToString())

                    ' For these integer types each flag value must parse as a 32-bit Integer. For
                    ' example "3000000000" is rejected even for a DT_I8 column, and " 5" passes
                    ' because TryParse allows surrounding whitespace. Other column types accept
                    ' any non-blank text.
                    If selectedColumn.DataType = DataType.DT_I1 OrElse selectedColumn.DataType = DataType.DT_I2 OrElse selectedColumn.DataType = DataType.DT_I4 OrElse _
                       selectedColumn.DataType = DataType.DT_I8 OrElse selectedColumn.DataType = DataType.DT_UI2 OrElse selectedColumn.DataType = DataType.DT_UI4 Then

                        Dim testValue As Integer = 0
                        Dim errorMessageFormat As String = "The selected column '{0}' is a numeric type and the value entered for the {1} value is non-numeric."

                        If Integer.TryParse(InsertValueForRowFlagTextbox.Text, testValue) = False Then
                            MessageHandler.ShowMessage(String.Format(errorMessageFormat, selectedColumn.Name, "Insert"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                            XtraTabControl1.SelectedTabPage = RowFlagTabPage
                            Return False
                        ElseIf Integer.TryParse(UpdateValueForRowFlagTextbox.Text, testValue) = False Then
                            MessageHandler.ShowMessage(String.Format(errorMessageFormat, selectedColumn.Name, "Update"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                            XtraTabControl1.SelectedTabPage = RowFlagTabPage
                            Return False
                        ElseIf Integer.TryParse(DeleteValueForRowFlagTextbox.Text, testValue) = False Then
                            MessageHandler.ShowMessage(String.Format(errorMessageFormat, selectedColumn.Name, "Delete"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                            XtraTabControl1.SelectedTabPage = RowFlagTabPage
                            Return False
                        ElseIf Integer.TryParse(RejectValueForRowFlagTextbox.Text, testValue) = False Then
                            MessageHandler.ShowMessage(String.Format(errorMessageFormat, selectedColumn.Name, "Reject"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                            XtraTabControl1.SelectedTabPage = RowFlagTabPage
                            Return False
                        End If
                    End If
                Catch ex As Exception
                    ' An exception here shows this message and the function returns False, so
                    ' nothing is saved.
                    MessageHandler.ShowMessage("Could not validate the row flag settings. Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return False
                End Try
            End If

            ' Parsed like the other list-backed combo boxes. Table-from-variable is the only
            ' access mode that needs a further selection.
            Dim lAccessMode As Enums.UpsertAccessModeEnum = CInt(DirectCast(TableAccessModeCombobox.SelectedItem, ListItem).Value)

            ' SelectNewVariable is the placeholder entry, so it is treated as no variable chosen.
            If lAccessMode = Enums.UpsertAccessModeEnum.TableFromVariable AndAlso TableVariableCombobox.SelectedItem.ToString = SelectNewVariable Then
                MessageHandler.ShowMessage("You must select a variable.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return False
            End If

            If cboDestinationConnectionManager.SelectedItem IsNot Nothing Then
                ' mConnections is keyed by the displayed connection manager name. The runtime
                ' connection slot gets both the extended interface and the ID so the component can
                ' locate the manager.
                mMetaData.RuntimeConnectionCollection("DestinationConnection").ConnectionManager = DtsConvert.GetExtendedInterface(mConnections(cboDestinationConnectionManager.SelectedItem.ToString))
                mMetaData.RuntimeConnectionCollection("DestinationConnection").ConnectionManagerID = mConnections(cboDestinationConnectionManager.SelectedItem.ToString).ID
            End If

            If cboDestinationTableName.SelectedItem IsNot Nothing Then
                ' If no table is selected the previously stored table name is left untouched.
                mDesignTimeComponent.SetComponentProperty("DESTINATION_TABLE_NAME", cboDestinationTableName.SelectedItem.ToString)
            End If

            ' The selected items are passed as objects, so an empty selection stores Nothing for
            ' the row count variables.
            mDesignTimeComponent.SetComponentProperty("INSERT_ROWS_COUNT_VARIABLE", InsertRowCountVariableComboBox.SelectedItem)
            mDesignTimeComponent.SetComponentProperty("UPDATE_ROWS_COUNT_VARIABLE", UpdateRowCountVariableComboBox.SelectedItem)

            mDesignTimeComponent.SetComponentProperty("ENABLE_IDENTITY_INSERT", chkEnableIdentityInsert.Checked)
            ' Enum values are stored as-is, and the load side must read them back with the same
            ' enum types.
            mDesignTimeComponent.SetComponentProperty("UPDATE_METHOD", lUpdateMethod)
            mDesignTimeComponent.SetComponentProperty("ACTION_INSERT", InsertActionCheckbox.Checked)
            mDesignTimeComponent.SetComponentProperty("ACTION_UPDATE", UpdateActionCheckbox.Checked)

            mDesignTimeComponent.SetComponentProperty("TURN_OFF_INTERNAL_TRANSACTION", CommitTransactionCheckbox.Checked)
            mDesignTimeComponent.SetComponentProperty("Use Merge Statement", UseMergeStatementCheckbox.Checked)
            mDesignTimeComponent.SetComponentProperty("Fail Component If After Script Throws Exception", FailAfterScriptCheckbox.Checked)
            mDesignTimeComponent.SetComponentProperty("Fail Component If Before Script Throws Exception", FailBeforeScriptCheckbox.Checked)
            ' Script text is taken from the editors' documents, not a Text property, so multi-line
            ' scripts are stored whole.
            mDesignTimeComponent.SetComponentProperty("Before Script", BeforeScriptTextbox.Document.Text)
            mDesignTimeComponent.SetComponentProperty("After Script", AfterScriptTextBox.Document.Text)

            ' The timeout is stored as the entered text; an empty box stores 0.
            If CommandTimeoutTextbox.Text.Length > 0 Then
                mDesignTimeComponent.SetComponentProperty("COMMAND_TIMEOUT", CommandTimeoutTextbox.Text)
            Else
                mDesignTimeComponent.SetComponentProperty("COMMAND_TIMEOUT", 0)
            End If

            ' With no post-update column selected the stored value is kept as it was.
            If PostUpdateColumnComboBox.SelectedItem IsNot Nothing Then
                mDesignTimeComponent.SetComponentProperty("POST_UPDATE_COLUMN", PostUpdateColumnComboBox.SelectedItem.ToString)
            End If

            mDesignTimeComponent.SetComponentProperty("UPSERT_METHOD", lUpsertMethod)
            mDesignTimeComponent.SetComponentProperty("AccessMode", lAccessMode)
            If lAccessMode = Enums.UpsertAccessModeEnum.TableFromVariable Then
                ' The variable is written only in table-from-variable mode; other modes leave the
                ' OpenRowsetVariable property untouched.
                mDesignTimeComponent.SetComponentProperty("OpenRowsetVariable", TableVariableCombobox.SelectedItem)
            End If
            mDesignTimeComponent.SetComponentProperty("Use Custom Temp Table", UseCustomTempTableCheckbox.Checked)

            ' When the custom temp table option is off, the definition is blanked so an old
            ' definition is not kept alongside the unchecked flag.
            If UseCustomTempTableCheckbox.Checked Then
                mDesignTimeComponent.SetComponentProperty("Custom Temp Table Definition", TempTableSyntaxBox.Document.Text)
            Else
                mDesignTimeComponent.SetComponentProperty("Custom Temp Table Definition", String.Empty)
            End If


            ' Row flag mode forces RD_RedirectRow on the input whatever cmbErrorHandling shows.
            ' Other modes take the disposition from the combo box.
            If lUpsertMethod = Enums.UpsertMethod.RowFlagCompare Then
                ' Handle the row flag column values
                mMetaData.InputCollection(0).ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow
                mDesignTimeComponent.SetComponentProperty("ROW_FLAG_COLUMN", RowFlagColumnCombobox.SelectedItem)
                mDesignTimeComponent.SetComponentProperty("ROW_FLAG_COLUMN_INSERT_VALUE", InsertValueForRowFlagTextbox.Text)
                mDesignTimeComponent.SetComponentProperty("ROW_FLAG_COLUMN_UPDATE_VALUE", UpdateValueForRowFlagTextbox.Text)
                mDesignTimeComponent.SetComponentProperty("ROW_FLAG_COLUMN_DELETE_VALUE", DeleteValueForRowFlagTextbox.Text)
                mDesignTimeComponent.SetComponentProperty("ROW_FLAG_COLUMN_REJECT_VALUE", RejectValueForRowFlagTextbox.Text)
            Else
                mMetaData.InputCollection(0).ErrorRowDisposition = ErrorHandlingOption
            End If

            Return True

        End Function

#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Maps cmbErrorHandling's fixed item order to row dispositions: index 1 fail, 2 redirect,
        ''' 3 ignore, and 0 or no selection (-1) not used. The item order in the combo box must
        ''' match these indexes.
        ''' </summary>
        Private Property ErrorHandlingOption() As DTSRowDisposition
            Get
                Select Case cmbErrorHandling.SelectedIndex
                    Case 1
                        Return DTSRowDisposition.RD_FailComponent
                    Case 2
                        Return DTSRowDisposition.RD_RedirectRow
                    Case 3
                        Return DTSRowDisposition.RD_IgnoreFailure
                    Case Else
                        Return DTSRowDisposition.RD_NotUsed
                End Select
            End Get
            Set(ByVal value As DTSRowDisposition)
                ' The setter is the reverse mapping; any disposition not listed selects index 0.
                Select Case value
                    Case DTSRowDisposition.RD_FailComponent
                        cmbErrorHandling.SelectedIndex = 1
                    Case DTSRowDisposition.RD_RedirectRow
                        cmbErrorHandling.SelectedIndex = 2
                    Case DTSRowDisposition.RD_IgnoreFailure
                        cmbErrorHandling.SelectedIndex = 3
                    Case Else
                        cmbErrorHandling.SelectedIndex = 0
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Does nothing unless a connection manager with a non-empty name and a table name are both
        ''' present. Old mappings are cleared before the previous selections are recorded, then the
        ''' input schema, the available input columns and the lookup editor are rebuilt before the
        ''' destination columns are read.
        ''' </summary>
        Private Sub LoadColumnMappingsAndMetadataTables(ByVal tableName As String)
            If cboDestinationConnectionManager.SelectedItem IsNot Nothing AndAlso cboDestinationConnectionManager.SelectedItem.ToString.Length > 0 AndAlso String.IsNullOrEmpty(tableName) = False Then
                ' Clear previous column mappings if the properties for the destination table 
                ' or the connection manager have changed.
                ClearPreviousColumnMappingsIfFormValuesChanged()
                SetPreviouslySelectedProperties()

                ' Get the input metadata schema table.
                mInputMetaDataTable = GetInputSchemaTable(mMetaData)
                ' Get the list of available input columns.
                mListOfAvailableColumns = GetListOfVirtualColumns(mMetaData)
                ' Load the list of input columns into the lookup edit for the source column.
                LoadVirtualColumnsIntoLookupEdit(mListOfAvailableColumns, InputColumnsLookupEdit)

                Try
                    ' The destination columns are read only while the cache is empty. Callers
                    ' clear mExternalColumnsCopy first when a new table is chosen, so a reload for
                    ' the same table reuses the earlier read.
                    If mExternalColumnsCopy Is Nothing Then
                        mExternalColumnsCopy = GetDestinationSchemaTableColumns(tableName, cboDestinationConnectionManager.SelectedItem.ToString(), mConnections)
                    End If
                Catch ex As Exception
                    ' On failure the cache stays Nothing. The list view is still loaded, but the
                    ' post-update column list below is skipped.
                    MessageHandler.ShowMessage("Could not load destination table metadata. Please check your connection.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                End Try

                ' Runs even if the destination read failed, so the list view reflects whatever is
                ' cached at this point.
                LoadListViewWithColumns()
                If mExternalColumnsCopy IsNot Nothing Then
                    ' Only destination columns of DateTime type are offered as the post-update
                    ' column, with mSelectedPostUpdateColumn as the preselected value.
                    LoadColumnsFromMetaDataForType(mExternalColumnsCopy, PostUpdateColumnComboBox, mSelectedPostUpdateColumn, {GetType(DateTime)})
                End If

                ' The action checkboxes and tab visibility apply only to the Standard upsert method.
                If CInt(DirectCast(UpsertMethodCombobox.SelectedItem, ListItem).Value) = Enums.UpsertMethod.Standard Then
                    EnableDMLChecksAndTabsBasedOnSelections()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Both action checkboxes become editable. Identity insert can be changed only while Insert
        ''' is checked, and the Update Methods tab is shown only while Update is checked.
        ''' </summary>
        Private Sub EnableDMLChecksAndTabsBasedOnSelections()
            ' Enable the Update/Insert Action checks
            UpdateActionCheckbox.Enabled = True
            InsertActionCheckbox.Enabled = True


            ' Enable the Enable Identity Insert checkbox if the insert action checkbox is enabled
            chkEnableIdentityInsert.Enabled = InsertActionCheckbox.Checked

            'show\hide tabs based on selected check boxes
            UpdateMethodTabPage.PageVisible = UpdateActionCheckbox.Checked
        End Sub

#End Region

#Region "Configure Connection Manager Events"

        ''' <summary>
        ''' The table list is filled lazily: on the first click, or after mTablesNeedRefreshed is
        ''' set. The flag is cleared before loading, so a failed load is not retried on the next
        ''' click until something sets it again.
        ''' </summary>
        Private Sub cboDestinationTableName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDestinationTableName.Click
            Try
                ' In offline mode no connection is opened; the user only sees a message.
                If IsPackageInOfflineMode(GetSelectedConnectionManager()) = True Then
                    MessageHandler.ShowMessage("Package is in offline mode. Cannot retrieve list of tables.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return
                End If

                If cboDestinationTableName.Items.Count = 0 OrElse mTablesNeedRefreshed Then
                    mTablesNeedRefreshed = False
                    LoadTablesFromConnectionManagerIntoCombobox(GetSelectedConnectionManager(), cboDestinationTableName, True)
                    If String.IsNullOrEmpty(mPreviousSelectedDestinationTableName) = False Then
                        ' FindStringExact returns -1 when the saved name is no longer in the list,
                        ' which clears the selection. Setting SelectedIndex can raise
                        ' SelectedIndexChanged, which loads that table's metadata.
                        cboDestinationTableName.SelectedIndex = cboDestinationTableName.FindStringExact(mPreviousSelectedDestinationTableName)
                    End If
                End If
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End Try
        End Sub

#End Region

#Region "Lookup Edit Events"

        ''' <summary>
        ''' Each time a mapping row's input editor gains focus, its list is rebuilt to show only
        ''' unmapped input columns plus this row's current column. For example, with inputs A, B and
        ''' C where B is mapped on another row and C on this row, B and C are both removed, then C
        ''' is added back, so the list becomes &lt;ignore&gt;, A, C. Any exception is swallowed and
        ''' the editor keeps its previous list.
        ''' </summary>
        Private Sub InputColumnsLookupEdit_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles InputColumnsLookupEdit.Enter

            Dim lSender As LookUpEdit
            Dim lCurrentItem As ListItem

            Try
                lSender = DirectCast(sender, LookUpEdit)
                lCurrentItem = Nothing

                ' Gets the current selected mapping item to add to the list before 
                ' bind the data source due to the fact the DataSource is cleared before
                ' a combo box loads in preparation for the new data source
                If String.IsNullOrEmpty(lSender.Text) = False AndAlso lSender.Text <> "<ignore>" Then
                    ' The key is looked up from the displayed text before the data source is
                    ' cleared, because the lookup needs the old data source.
                    lCurrentItem = New ListItem(lSender.Text, lSender.Properties.GetKeyValueByDisplayText(lSender.Text))
                End If

                Dim lGridColumnMappings As List(Of ColumnMapping) = CType(GridControl1.DataSource, List(Of ColumnMapping))
                ' ToList makes a copy, so removals here leave mListOfAvailableColumns intact for
                ' other rows.
                Dim lAvalailableColumns As List(Of ListItem) = mListOfAvailableColumns.ToList()

                ' remove all mapped input columns from the list displayed to the user
                For Each lColumnMapping As ColumnMapping In lGridColumnMappings
                    If String.IsNullOrEmpty(lColumnMapping.InputColumnID) = False Then
                        ' Find the item in the list of items and remove it
                        Dim lListItemToRemove As ListItem = lAvalailableColumns.FirstOrDefault(Function(lListItem) lListItem.Value = lColumnMapping.InputColumnID)
                        If lListItemToRemove IsNot Nothing Then
                            lAvalailableColumns.Remove(lListItemToRemove)
                        End If
                    End If
                Next

                ' add the current item so the user can still see which column is mapped to the column
                If lCurrentItem IsNot Nothing Then
                    lAvalailableColumns.Add(lCurrentItem)
                End If

                ' reload the data source with the list of unmapped items + the 
                ' selected mapped item to display.
                ReloadInputColumnsComboBox(lSender, lAvalailableColumns)

            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Sorts the given list by display text, then puts "&lt;ignore&gt;" with an empty value
        ''' first. The caller's list itself is changed and becomes the data source, so callers
        ''' should pass a copy. Only the Text column is visible; Value is kept hidden as the key.
        ''' </summary>
        Protected Sub ReloadInputColumnsComboBox(ByVal currentEditor As LookUpEdit, ByVal columns As List(Of ListItem))
            Dim lLookUpEdit As RepositoryItemLookUpEdit = currentEditor.Properties

            ' Clear the columns and data source
            lLookUpEdit.DataSource = Nothing
            lLookUpEdit.Columns.Clear()

            Dim lColumnDataSource As List(Of ListItem) = columns
            ' String.Compare here is culture-aware and case-sensitive, so names that differ only
            ' by case get a fixed but culture-dependent order.
            lColumnDataSource.Sort(Function(x As ListItem, y As ListItem) String.Compare(x.Text, y.Text))
            columns.Insert(0, New ListItem() With {.Value = "", .Text = "<ignore>"})

            With lLookUpEdit
                .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
                .Columns(0).Visible = False

                .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
                .Columns(1).Caption = "Input Columns"
                .DisplayMember = "Text"
                .ValueMember = "Value"
                .DataSource = columns
            End With

        End Sub

#End Region

#Region "SelectedIndexChanged"

        ''' <summary>
        ''' Selections made in code while mIsLoading is True are ignored, which lets this handler
        ''' set SelectedIndex itself without running again.
        ''' </summary>
        Private Sub cboDestinationTableName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDestinationTableName.SelectedIndexChanged
            Dim lNewTableNameCreated As String

            Try
                If (mIsLoading = True) Then
                    Exit Sub
                End If

                If (cboDestinationTableName.SelectedItem Is Nothing) Then
                    Exit Sub
                End If

                ' The "<Create New Table...>" entry opens the create-table dialog instead of
                ' loading metadata. Cancelling leaves that entry selected and loads nothing.
                If (cboDestinationTableName.SelectedItem.ToString = "<Create New Table...>") Then

                    Using lCreateNewTableForm As New CreateNewTableForm(GetSelectedConnectionManager(), mMetaData, mServiceProvider)

                    If lCreateNewTableForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                        lNewTableNameCreated = lCreateNewTableForm.NewTableName

                        cboDestinationTableName.Items.Add(lNewTableNameCreated)

                        ' The new name is appended and selected with mIsLoading set, so the
                        ' handler does not re-enter for the new index while the state is cleared.
                        mIsLoading = True
                        cboDestinationTableName.SelectedIndex = cboDestinationTableName.Items.Count - 1
                        mIsLoading = False

                        ' A new table has no prior mappings or cached columns, so both are cleared
                        ' before loading.
                        mColumnMappings = Nothing
                        mExternalColumnsCopy = Nothing

                        LoadColumnMappingsAndMetadataTables(lNewTableNameCreated)
                    End If
                    End Using
                Else
                    ' The cache is cleared so the newly selected table's columns are read rather
                    ' than those of the previous table.
                    mExternalColumnsCopy = Nothing
                    LoadColumnMappingsAndMetadataTables(cboDestinationTableName.SelectedItem.ToString)
                    ' enable the refresh column mappings button if a table has been selected.
                    RefreshMetadataButton.Enabled = True
                End If
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
            End Try
        End Sub

#End Region

#Region "Button Click Events"

        ''' <summary>
        ''' The form is hidden instead of closed, with Cancel as the result, so the caller can still
        ''' read the form after the dialog returns.
        ''' </summary>
        Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelNew.Click
            DialogResult = Windows.Forms.DialogResult.Cancel
            Hide()
        End Sub

#End Region

        ''' <summary>
        ''' Hides the optional controls and unbinds the mapping grid. mColumnMappings and the cached
        ''' destination columns are left as they are.
        ''' </summary>
        Private Sub ClearForm()
            ResetOptionalControlToNotVisible()
            GridControl1.DataSource = Nothing
        End Sub

    End Class

End Namespace
