' Validates the settings of the upsert destination editor and writes them into the component's
' design-time properties. It also refreshes column lists when the destination connection changes,
' converts the error-handling dropdown to and from a row disposition, and fills the table list on
' demand. SaveComponent runs every check before it writes anything, so a False result leaves the
' component metadata as it was. The refresh routine and the table-list click handler share cached
' form state: _destinationColumns, _sourceColumns, _esi, _ForceRefresh_cboDestinationTableName and
' _oldSelectedDestinationTable.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.Globalization
Imports ADO = Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.TaskFactory.UpsertDestinationTask.UI.Manager
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory.HTMLEditor.HtmlEditor

Namespace UpsertDestinationTask.UI

    Partial Public Class UpsertDestinationForm
        Inherits MappedColumnsBaseForm

        ''' <summary>
        ''' Returns False at the first failed check, after showing a message and usually switching
        ''' to the tab that holds the problem field. It returns True only after every property has
        ''' been written. Every return of False comes before the first write, so a rejected save
        ''' never leaves the properties half updated.
        ''' </summary>
        Private Function SaveComponent() As Boolean

            ' SelectConnectionManager is the placeholder entry, so a placeholder selection counts
            ' the same as no selection.
            If (cboDestinationConnectionManager.SelectedItem Is Nothing OrElse cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager) Then
                Dim res As DialogResult = MessageHandler.ShowMessage("You must select a connection manager before saving", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return False
            End If

            ' The selected entry must be a ListItem whose Value holds the update-method enum. An
            ' empty selection makes the Value access throw, because DirectCast of Nothing returns
            ' Nothing.
            Dim updateMDMethod As Enums.UpsertUpdateMethod = CType(DirectCast(UpdateMethodComboBox.SelectedItem, ListItem).Value, Enums.UpsertUpdateMethod)
            ' Only the ColumnCompare branch below reads this mapping list.
            Dim MDColumnMappings As List(Of ColumnMapping) = GetMappedColumnsAsMDColumnMappings()

            'Last Update/Timestamp we will check if the columns are specified
            If updateMDMethod = Enums.UpsertUpdateMethod.LastUpdated Then
                ' A SelectedIndex of -1 means nothing is chosen, and both the source and the
                ' destination column are required.
                If (SourceUpdateMethodColumnComboBox.SelectedIndex = -1 OrElse DestinationUpdateMethodColumnComboBox.SelectedIndex = -1) Then
                    Dim res As DialogResult = MessageHandler.ShowMessage("Please select the source and destination 'Last Updated' columns in the Update Methods tab.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Me.XtraTabControl1.SelectedTabPage = Me.UpdateMethodTabPage
                    Return False
                Else
                    ' Only the source column's mapping is checked. For example, if "ModifiedDate"
                    ' is chosen as the source but appears in no mapping, the save stops and the
                    ' General tab opens.
                    If (Not ColumnIsMapped(SourceUpdateMethodColumnComboBox.SelectedItem.ToString)) Then
                        Dim res As DialogResult = MessageHandler.ShowMessage(String.Format(CultureInfo.InvariantCulture, "The column '{0}' is used as the Last Update column as part of the Update Method but it not mapped to an destination column. Please map '{0}' to a destination column.", SourceUpdateMethodColumnComboBox.SelectedItem.ToString), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        Me.XtraTabControl1.SelectedTabPage = Me.GeneralTabPage
                        Return False
                    End If
                End If
            ElseIf updateMDMethod = Enums.UpsertUpdateMethod.Timestamp Then
                ' Uses the same rules as the Last Updated branch above, with Timestamp wording.
                If (SourceUpdateMethodColumnComboBox.SelectedIndex = -1 OrElse DestinationUpdateMethodColumnComboBox.SelectedIndex = -1) Then
                    Dim res As DialogResult = MessageHandler.ShowMessage("Please select the source and destination 'Timestamp' columns in the Update Methods tab.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Me.XtraTabControl1.SelectedTabPage = Me.UpdateMethodTabPage
                    Return False
                Else
                    If (Not ColumnIsMapped(SourceUpdateMethodColumnComboBox.SelectedItem.ToString)) Then
                        Dim res As DialogResult = MessageHandler.ShowMessage(String.Format(CultureInfo.InvariantCulture, "The column '{0}' is used as the Timestamp column as part of the Update Method but it not mapped to an destination column. Please map '{0}' to a destination column.", SourceUpdateMethodColumnComboBox.SelectedItem.ToString), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        Me.XtraTabControl1.SelectedTabPage = Me.GeneralTabPage
                        Return False
                    End If
                End If
                'Column compare
            ElseIf updateMDMethod = Enums.UpsertUpdateMethod.ColumnCompare Then
                ' An empty mapping list blocks saving for the column-compare method. Bulk Update
                ' allows it.
                If MDColumnMappings.Count = 0 Then
                    Dim res As DialogResult = MessageHandler.ShowMessage("Please select the columns that you would like to compare as part of the update process or change the Update Method to Bulk Update.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Me.XtraTabControl1.SelectedTabPage = Me.UpdateMethodTabPage
                    Return False
                End If

            End If


            ' This is the upsert method, which is separate from the update method read earlier.
            ' Only RowFlagCompare adds further checks.
            Dim updateMethod As Enums.UpsertMethod = CType(DirectCast(UpsertMethodCombobox.SelectedItem, ListItem).Value, Enums.UpsertMethod)
            'Row flag method
            If updateMethod = Enums.UpsertMethod.RowFlagCompare Then
                ' SelectRowFlagColumn is the placeholder text. An item is assumed to be selected
                ' here.
                If RowFlagColumnCombobox.SelectedItem.ToString = SelectRowFlagColumn Then
                    MessageHandler.ShowMessage("Please select the Row Flag Column from Source", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Me.XtraTabControl1.SelectedTabPage = Me.GeneralTabPage
                    Return False
                End If
                ' Trim makes a value of only spaces count as blank. The four values are checked in
                ' the order Insert, Update, Delete, Reject, and the first blank one stops the
                ' save.
                If (InsertValueForRowFlagTextbox.Text.Trim.Length = 0) Then
                    MessageHandler.ShowMessage("Please enter the Insert Value of the Row Flag Column", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Me.XtraTabControl1.SelectedTabPage = Me.RowFlagTabPage
                    Return False
                End If
                If (UpdateValueForRowFlagTextbox.Text.Trim.Length = 0) Then
                    Dim res As DialogResult = MessageHandler.ShowMessage("Please enter the Update Value of the Row Flag Column", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Me.XtraTabControl1.SelectedTabPage = Me.RowFlagTabPage
                    Return False
                End If
                If (DeleteValueForRowFlagTextbox.Text.Trim.Length = 0) Then
                    MessageHandler.ShowMessage("Please enter the Delete Value of the Row Flag Column", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Me.XtraTabControl1.SelectedTabPage = Me.RowFlagTabPage
                    Return False
                End If
                If (RejectValueForRowFlagTextbox.Text.Trim.Length = 0) Then
                    Dim res As DialogResult = MessageHandler.ShowMessage("Please enter the Reject Value of the Row Flag Column", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Me.XtraTabControl1.SelectedTabPage = Me.RowFlagTabPage
                    Return False
                End If
                ' A failure inside this block shows a message and returns False, so nothing is
                ' saved.
                Try
                    ' Looks up the chosen row flag column by name among the virtual input columns
                    ' of the first input. If the name is not found, the lookup throws and the
                    ' Catch below handles it.
                    Dim virtualInputColumn As IDTSVirtualInputColumn100 = ComponentMetaDataSource.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection(RowFlagColumnCombobox.SelectedItem.ToString)
                    ' Only these integer types trigger the numeric checks. For any other type,
                    ' including strings, any non-blank text passes.
                    If (virtualInputColumn.DataType = DataType.DT_I1) OrElse (virtualInputColumn.DataType = DataType.DT_I2) OrElse _
                        (virtualInputColumn.DataType = DataType.DT_I4) OrElse (virtualInputColumn.DataType = DataType.DT_I8) OrElse (virtualInputColumn.DataType = DataType.DT_UI2) _
                        OrElse (virtualInputColumn.DataType = DataType.DT_UI4) Then
                        ' i only receives the parsed number. TryParse with the current culture
                        ' accepts a leading sign and surrounding spaces, so " -1 " passes.
                        Dim i As Int32 = 0
                        ' {0} is replaced with the column name and {1} with the value being
                        ' checked, for example "Delete".
                        Dim errorMessage As String = "The selected column '{0}' is a numeric type and the value entered for the {1} value is non-numeric."
                        If (Int32.TryParse(InsertValueForRowFlagTextbox.Text, i) = False) Then
                            Dim res As DialogResult = MessageHandler.ShowMessage(String.Format(CultureInfo.InvariantCulture, errorMessage, virtualInputColumn.Name, "Insert"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                            Me.XtraTabControl1.SelectedTabPage = Me.RowFlagTabPage
                            Return False
                        ElseIf (Int32.TryParse(UpdateValueForRowFlagTextbox.Text, i) = False) Then
                            MessageHandler.ShowMessage(String.Format(CultureInfo.InvariantCulture, errorMessage, virtualInputColumn.Name, "Update"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                            Me.XtraTabControl1.SelectedTabPage = Me.RowFlagTabPage
                            Return False
                        ElseIf (Int32.TryParse(DeleteValueForRowFlagTextbox.Text, i) = False) Then
                            Dim res As DialogResult = MessageHandler.ShowMessage(String.Format(CultureInfo.InvariantCulture, errorMessage, virtualInputColumn.Name, "Delete"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                            Me.XtraTabControl1.SelectedTabPage = Me.RowFlagTabPage
                            Return False
                        ElseIf (Int32.TryParse(RejectValueForRowFlagTextbox.Text, i) = False) Then
                            Dim res As DialogResult = MessageHandler.ShowMessage(String.Format(CultureInfo.InvariantCulture, errorMessage, virtualInputColumn.Name, "Reject"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                            Me.XtraTabControl1.SelectedTabPage = Me.RowFlagTabPage
                            Return False
                        End If
                    End If
                Catch ex As Exception
                    ' Unlike the other failures, this one leaves the current tab unchanged.
                    MessageHandler.ShowMessage("Could not validate the row flag settings. Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return False
                End Try
            End If
            ' Because of AndAlso, the variable placeholder is only examined in TableFromVariable
            ' mode, and SelectNewVariable counts as no variable.
            If (CType(DirectCast(TableAccessModeCombobox.SelectedItem, ListItem).Value, Enums.UpsertAccessModeEnum) = Enums.UpsertAccessModeEnum.TableFromVariable AndAlso TableVariableCombobox.SelectedItem.ToString = SelectNewVariable) Then
                Dim res As DialogResult = MessageHandler.ShowMessage("You must select a variable.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return False
            End If
            ' The check at the top already ensures a selection. The connection is stored twice, as
            ' the extended runtime interface and as its ID, both found in ConnectionsClass by the
            ' displayed name.
            If (Not cboDestinationConnectionManager.SelectedItem Is Nothing) Then
                ComponentMetaDataSource.RuntimeConnectionCollection("DestinationConnection").ConnectionManager = DtsConvert.GetExtendedInterface(ConnectionsClass(cboDestinationConnectionManager.SelectedItem.ToString))
                ComponentMetaDataSource.RuntimeConnectionCollection("DestinationConnection").ConnectionManagerID = ConnectionsClass(cboDestinationConnectionManager.SelectedItem.ToString).ID
            End If
            ' With no table selected, the existing DESTINATION_TABLE_NAME value stays as it is.
            If (Not cboDestinationTableName.SelectedItem Is Nothing) Then
                DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("DESTINATION_TABLE_NAME", cboDestinationTableName.SelectedItem.ToString)
            End If
            ' The selected item is passed as an object, so an empty selection passes Nothing.
            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("INSERT_ROWS_COUNT_VARIABLE", InsertRowCountVariableComboBox.SelectedItem)

            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("UPDATE_ROWS_COUNT_VARIABLE", UpdateRowCountVariableComboBox.SelectedItem)


            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("ENABLE_IDENTITY_INSERT", chkEnableIdentityInsert.Checked)
            ' The update-method enum validated above is stored directly.
            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("UPDATE_METHOD", updateMDMethod)

            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("ACTION_INSERT", InsertActionCheckbox.Checked)
            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("ACTION_UPDATE", UpdateActionCheckbox.Checked)
            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("TURN_OFF_INTERNAL_TRANSACTION", CommitTransactionCheckbox.Checked)
            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("Use Merge Statement", UseMergeStatementCheckbox.Checked)
            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("Fail Component If After Script Throws Exception", FailAfterScriptCheckbox.Checked)
            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("Fail Component If Before Script Throws Exception", FailBeforeScriptCheckbox.Checked)
            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("Before Script", BeforeScriptTextbox.Document.Text)
            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("After Script", AfterScriptTextBox.Document.Text)
            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("Table Hint", TableHintTextbox.Text)

            ' A non-empty timeout is stored as the raw text and is not checked as a number here.
            ' For example, "30" is stored as the string "30", while a blank box stores the integer
            ' 0.
            If CommandTimeoutTextbox.Text.Length > 0 Then
                DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("COMMAND_TIMEOUT", CommandTimeoutTextbox.Text)
            Else
                DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("COMMAND_TIMEOUT", 0)
            End If

            'Save Post Update Column
            If PostUpdateColumnComboBox.SelectedItem IsNot Nothing Then
                ' Clearing the selection does not reset POST_UPDATE_COLUMN, so the earlier value
                ' remains.
                DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("POST_UPDATE_COLUMN", PostUpdateColumnComboBox.SelectedItem.ToString)
            End If


            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("UPSERT_METHOD", updateMethod)
            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("AccessMode", CType(DirectCast(TableAccessModeCombobox.SelectedItem, ListItem).Value, Enums.UpsertAccessModeEnum))
            ' OpenRowsetVariable is written only in variable mode. In other modes its previous
            ' value is kept.
            If (CType(DirectCast(TableAccessModeCombobox.SelectedItem, ListItem).Value, Enums.UpsertAccessModeEnum) = Enums.UpsertAccessModeEnum.TableFromVariable) Then
                DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("OpenRowsetVariable", TableVariableCombobox.SelectedItem)
            End If
            DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("Use Custom Temp Table", UseCustomTempTableCheckbox.Checked)
            ' When the checkbox is off, the definition is blanked so an earlier custom table
            ' script is not kept with the flag off.
            If UseCustomTempTableCheckbox.Checked Then
                DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("Custom Temp Table Definition", TempTableSyntaxBox.Document.Text)
            Else
                DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("Custom Temp Table Definition", String.Empty)
            End If
            ' RowFlagCompare always redirects error rows and ignores cmbErrorHandling. The other
            ' methods take the disposition from the dropdown through SelectedErrorRowDisposition.
            If updateMethod = Enums.UpsertMethod.RowFlagCompare Then
                ComponentMetaDataSource.InputCollection(0).ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow
                DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("ROW_FLAG_COLUMN", RowFlagColumnCombobox.SelectedItem)
                DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("ROW_FLAG_COLUMN_INSERT_VALUE", InsertValueForRowFlagTextbox.Text)
                DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("ROW_FLAG_COLUMN_UPDATE_VALUE", UpdateValueForRowFlagTextbox.Text)
                DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("ROW_FLAG_COLUMN_DELETE_VALUE", DeleteValueForRowFlagTextbox.Text)
                DirectCast(DesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("ROW_FLAG_COLUMN_REJECT_VALUE", RejectValueForRowFlagTextbox.Text)
            Else
                ComponentMetaDataSource.InputCollection(0).ErrorRowDisposition = SelectedErrorRowDisposition
            End If

            Return True
        End Function

        ''' <summary>
        ''' Maps the dropdown index to a disposition: 0 is NotUsed, 1 is FailComponent, 2 is
        ''' RedirectRow and 3 is IgnoreFailure. Any other index, including -1, reads as NotUsed. The
        ''' setter is the inverse and selects index 0 for unknown values, so RD_RedirectRow goes to
        ''' index 2 and back to RD_RedirectRow.
        ''' </summary>
        Private Property SelectedErrorRowDisposition() As DTSRowDisposition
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
        ''' Exits without changes when the new selection is empty or there is no previous connection
        ''' name. Otherwise it clears the mappings, rebuilds the input schema and source columns,
        ''' loads destination columns if none are cached, and refills the dependent controls.
        ''' </summary>
        Private Sub RefreshSchemaBasedOnConnectionManager(ByVal oldSelectedConnectionManager As String)
            If cboDestinationConnectionManager.SelectedItem Is Nothing OrElse cboDestinationConnectionManager.SelectedItem.ToString.Length = 0 OrElse String.IsNullOrEmpty(oldSelectedConnectionManager) Then
                Exit Sub
            End If
            ' Mappings are removed before the virtual columns they refer to, and both lists are
            ' rebuilt afterwards from ComponentMetaDataSource.
            RemoveAllMapping()
            RemoveVirtualColumns()
            _esi = GetInputSchemaTable(ComponentMetaDataSource)
            _sourceColumns = GetListOfVirtualColumns(ComponentMetaDataSource)
            LoadVirtualColumnsIntoLookupEdit(_sourceColumns, InputColumnsLookupEdit)
            Try
                ' Destination columns are fetched only when the cache is Nothing. An already
                ' filled cache is reused as it is, even after the connection changes.
                If (_destinationColumns Is Nothing) Then
                    _destinationColumns = GetDestinationSchemaTableColumns(oldSelectedConnectionManager, cboDestinationConnectionManager.SelectedItem.ToString(), ConnectionsClass)
                End If
            Catch ex As Exception
                ' A load failure is reported but does not stop the refresh. The remaining steps
                ' run with whatever _destinationColumns then holds.
                Dim res As DialogResult = MessageHandler.ShowMessage("Could not load destination table metadata. Please check your connection.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End Try
            ' The row flag setting is reloaded whether or not the destination columns loaded.
            LoadExistingRowFlagProperty()
            ' The post-update dropdown is refilled only with destination columns of DateTime type,
            ' and only when destination columns are available.
            If Not _destinationColumns Is Nothing Then
                'Time stamp
                Dim dateCount As Int32 = LoadCombobox(_destinationColumns, PostUpdateColumnComboBox, DestinationColumn, New Type() {GetType(DateTime)})
            End If
            ' For the Standard method, the insert and update options are enabled again, and the
            ' controls that depend on them follow their checkboxes.
            If CType(DirectCast(UpsertMethodCombobox.SelectedItem, ListItem).Value, Enums.UpsertMethod) = Enums.UpsertMethod.Standard Then
                EnableDefaultMethodSpecificInformation()
            End If

        End Sub

        ''' <summary>
        ''' Enables both action checkboxes. Identity insert is enabled only while Insert is checked,
        ''' and the Update Method tab is shown only while Update is checked.
        ''' </summary>
        Private Sub EnableDefaultMethodSpecificInformation()
            UpdateActionCheckbox.Enabled = True
            InsertActionCheckbox.Enabled = True
            chkEnableIdentityInsert.Enabled = Me.InsertActionCheckbox.Checked
            UpdateMethodTabPage.PageVisible = Me.UpdateActionCheckbox.Checked
        End Sub

        ''' <summary>
        ''' Loads the table list on demand when the dropdown is clicked, instead of when the form
        ''' opens.
        ''' </summary>
        Private Sub cboDestinationTableName_Click(sender As Object, e As EventArgs) Handles cboDestinationTableName.Click
            Try
                ' In offline mode the list is not loaded, and any items already listed stay as
                ' they are.
                If IsPackageInOfflineMode(Me.ConnectionManagerComboBox()) Then
                    Dim res As DialogResult = MessageHandler.ShowMessage("Package is in offline mode. Cannot retrieve list of tables.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                End If
                ' The list loads when it is empty or when the force flag is set. The flag is
                ' cleared before loading, so a failed load is retried only if the list is still
                ' empty.
                If cboDestinationTableName.Items.Count = 0 OrElse _ForceRefresh_cboDestinationTableName Then
                    _ForceRefresh_cboDestinationTableName = False
                    LoadTablesFromConnectionManagerIntoCombobox(ConnectionManagerComboBox(), cboDestinationTableName, True)
                    ' Restores the earlier table selection by exact text. FindStringExact returns
                    ' -1 when the name is missing, which leaves nothing selected.
                    If Not String.IsNullOrEmpty(_oldSelectedDestinationTable) Then
                        cboDestinationTableName.SelectedIndex = cboDestinationTableName.FindStringExact(_oldSelectedDestinationTable)
                    End If

                End If
            Catch ex As Exception
                ' Any load error is shown as a message, and the dropdown keeps whatever items it
                ' already had.
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End Try
        End Sub

    End Class
End Namespace
