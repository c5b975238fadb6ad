' Handles the upsert destination editor's option controls: the destination connection and table,
' input-column mapping in the grid's lookup editor, row-count variables, and the panels for the
' update, delete, upsert and table-access choices. The _initializing flag is set while code
' changes a combo's selection, so the SelectedIndexChanged handlers that check it return early
' instead of reacting to their own changes. Changing the table clears the cached
' _destinationColumns, and creating a new table also clears _insertColumnMappings. The lookup
' editor's list is rebuilt from _inputColumns every time it gains focus. Several handlers catch
' exceptions and show them as information messages rather than letting them escape the form.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList.Nodes
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports ZENMEFEN.TaskFactory.Upsert.Base
Imports ZENMEFEN.TaskFactory.Upsert.Base.Enums
Imports ZENMEFEN.TaskFactory.UpsertDestinationTask.UI
Imports PWShared
Imports PWShared.ConnectionUtilities

Namespace UpsertDestinationTask.UI
Partial Public Class UpsertDestinationForm
    Inherits MappedColumnsBaseForm

    ''' <summary>
    ''' Insert mappings read by GetColumnMappingsForTreeList; set to Nothing when a new table is
    ''' created, because mappings for the old table no longer apply.
    ''' </summary>
    Private _insertColumnMappings As List(Of ColumnMapping)

    ''' <summary>
    ''' True only while code sets a combo's selection, so the handlers that check it skip the
    ''' change.
    ''' </summary>
    Private _initializing As Boolean

    ''' <summary>
    ''' Set to True by the connection handler once a real connection manager item, not a sentinel,
    ''' has been chosen.
    ''' </summary>
    Private _destinationProcessed As Boolean

    ''' <summary>
    ''' Full list of input columns; the lookup Enter handler works on a copy so filtering never
    ''' shrinks it.
    ''' </summary>
    Private _inputColumns As List(Of ListItem)
    ''' <summary>
    ''' Destination column metadata, filtered by type for the single-column and delete-row combos;
    ''' reset to Nothing whenever the table changes.
    ''' </summary>
    Private _destinationColumns As List(Of ExternalMetadataColumnCopy)


    ''' <summary>
    ''' The "&lt;Create New Table...&gt;" item opens the create-table dialog. On OK, the new name is
    ''' appended and selected, cached mappings and columns are cleared, and the name is applied. If
    ''' the dialog is cancelled, nothing is applied and the combo stays on the sentinel item.
    ''' </summary>
    Private Sub cboDestinationTableName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDestinationTableName.SelectedIndexChanged
        Try
            If _initializing Then
                Exit Sub
            End If

            If cboDestinationTableName.SelectedItem Is Nothing Then
                Exit Sub
            End If

            If cboDestinationTableName.SelectedItem.ToString = "<Create New Table...>" Then
                ' create new table. Popup interface for creating new table.
                Using ui As New CreateNewTableForm(DestinationConnectionManager(), _componentMetaData, _serviceProvider)

                If ui.ShowDialog() = DialogResult.OK Then
                    Dim tableName As String = ui.NewTableName

                    cboDestinationTableName.Items.Add(tableName)
                    ' Setting SelectedIndex raises this event again; without the flag the nested
                    ' call would take the Else branch and apply the table name an extra time.
                    _initializing = True
                    cboDestinationTableName.SelectedIndex = cboDestinationTableName.Items.Count - 1
                    _initializing = False
                    _insertColumnMappings = Nothing
                    _destinationColumns = Nothing
                    SetDestinationTableName(tableName)
                End If
                End Using
            Else
                _destinationColumns = Nothing
                SetDestinationTableName(cboDestinationTableName.SelectedItem.ToString)

                RefreshMetadataButton.Enabled = True
            End If
        Catch ex As Exception
            ' Errors are reported as information rather than rethrown, so the form stays open.
            Dim result = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
        End Try
    End Sub


    ''' <summary>
    ''' Mutates the passed list: it is sorted case-insensitively by Text, then "&lt;ignore&gt;" with
    ''' an empty Value is inserted at index 0, after sorting, so it always stays first. Example:
    ''' ["b","A"] becomes ["&lt;ignore&gt;","A","b"].
    ''' </summary>
    Protected Sub ReloadInputColumnsComboBox(ByVal currentEditor As LookUpEdit, ByVal columns As List(Of ListItem))
        currentEditor.Properties.DataSource = Nothing

        currentEditor.Properties.Columns.Clear()

        columns.Sort(Function(x, y) String.Compare(x.Text, y.Text, StringComparison.OrdinalIgnoreCase))


        columns.Insert(0, New ListItem() With {.Value = "", .Text = "<ignore>"})


        Dim lookupEdit = currentEditor.Properties


        ' Columns(0) and Columns(1) are valid because the columns were cleared above. The Value
        ' column is hidden, so users see only the Text caption while the editor's value is the
        ' column ID.
        lookupEdit.Columns.Add(New LookUpColumnInfo("Value"))
        lookupEdit.Columns(0).Visible = False
        Dim columnIndex = lookupEdit.Columns.Add(New LookUpColumnInfo("Text"))
        lookupEdit.Columns(1).Caption = "Input Columns"

        lookupEdit.DisplayMember = "Text"
        lookupEdit.ValueMember = "Value"
        lookupEdit.DataSource = columns

    End Sub

    ''' <summary>
    ''' Rebuilds the lookup's list on focus so an input column can be mapped to only one row. Every
    ''' input already chosen in any row, including this one, is removed, and then this row's own
    ''' choice is added back. Example: inputs A, B and C, with rows using A and B, and editing the B
    ''' row: the list becomes &lt;ignore&gt;, B, C.
    ''' </summary>
    Private Sub InputColumnsLookupEdit_Enter(sender As Object, e As EventArgs) Handles InputColumnsLookupEdit.Enter
        Try

            Dim lookupEdit = CType(sender, LookUpEdit)

            Dim originalListItem As ListItem = Nothing

            If Not String.IsNullOrEmpty(lookupEdit.Text) Then
                ' If it's a valid selection then either remove it from the list or remove the column being edited's previous selection from the list if it's not null,
                ' and add it to the list
                Select Case lookupEdit.Text
                    Case "<ignore>"
                    Case Else
                        ' The key is looked up from the editor's current data source before that
                        ' source is replaced below.
                        originalListItem = New ListItem(lookupEdit.Text, lookupEdit.Properties.GetKeyValueByDisplayText(lookupEdit.Text))
                End Select
            End If


            ' The grid is bound to a List(Of ColumnMapping); any other source type throws here,
            ' and the empty Catch leaves the list as it was.
            Dim columnMappings = CType(GridControl1.DataSource, List(Of ColumnMapping))



            ' ToList makes a copy, so these removals and the later Sort and Insert never alter
            ' _inputColumns.
            Dim newList = _inputColumns.ToList()

            ' Enumerate the records in the grid. If it's not the current record then
            ' I need to see what value is currently selected for it (if anything) and remove that record from the list
            For Each cm In columnMappings

                If Not String.IsNullOrEmpty(cm.InputColumnID) Then
                    ' Matching is done on Value, the column ID, not on the display text.
                    Dim alreadySelected = newList.FirstOrDefault(Function(x) x.Value = cm.InputColumnID)

                    If (alreadySelected IsNot Nothing) Then
                        newList.Remove(alreadySelected)
                    End If
                End If
            Next

            If (originalListItem IsNot Nothing) Then
                newList.Add(originalListItem)
            End If
            ReloadInputColumnsComboBox(lookupEdit, newList)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets DialogResult to Cancel and hides the form instead of closing it.
    ''' </summary>
    Private Sub btnCancelNew_Click(sender As System.Object, e As System.EventArgs) Handles btnCancelNew.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Hide()
    End Sub
    ''' <summary>
    ''' Unbinding the grid removes the mappings shown for the previous destination.
    ''' </summary>
    Private Sub ClearDestinationProperties()
        'Clear lookups for columns
        ClearDestinationLookups()
        GridControl1.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' The "select" sentinel clears the destination. The "create" sentinel asks the design-time
    ''' connection service for a new ADO.NET SQL connection and returns without loading tables. Any
    ''' other item loads the destination tables and enables mapping.
    ''' </summary>
    Private Sub cboDestinationConnectionManager_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDestinationConnectionManager.SelectedIndexChanged
        Try
            If _initializing Then
                Exit Sub
            End If

            If cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager Then
                ClearDestinationProperties()
                Exit Sub
            End If

            If cboDestinationConnectionManager.SelectedItem.ToString = "<Create New ADO.net Connection>" Then

                Dim service As IDtsConnectionService = TryCast(_serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

                If service IsNot Nothing Then
                    ' Only the first returned manager is used. An empty or Nothing result, as
                    ' after a cancelled dialog, resets the combo to index 0.
                    Dim connections As ArrayList = service.CreateConnection("ADO.NET:SQL")
                    If connections IsNot Nothing Then
                        If connections.Count > 0 Then
                            ' consider just using the first one
                            Dim connMgr As ConnectionManager = TryCast(connections(0), ConnectionManager)
                            If connMgr IsNot Nothing Then
                                ' Only the two SQL Server ADO.NET creation names are accepted; any
                                ' other provider gets a message and the list is reloaded with no
                                ' manager selected.
                                If connMgr.CreationName.Contains("ADO.NET:SQL") OrElse connMgr.CreationName.Contains("ADO.NET:System.Data.SqlClient") Then
                                    LoadADOConnectionsList(cboDestinationConnectionManager, _connections, connMgr.ID)
                                Else
                                    MessageHandler.ShowMessage("You must select an ADO.NET that is a SQL Server Database", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                                    LoadADOConnectionsList(cboDestinationConnectionManager, _connections, String.Empty)
                                End If
                            Else
                                LoadADOConnectionsList(cboDestinationConnectionManager, _connections, String.Empty)
                            End If
                        Else
                            cboDestinationConnectionManager.SelectedIndex = 0
                        End If
                    Else
                        cboDestinationConnectionManager.SelectedIndex = 0
                    End If
                    Exit Sub
                End If
            End If

            If Not _initializing Then
                _destinationProcessed = True
            End If
            ' Tables are loaded and mapping is enabled only when a destination connection manager
            ' resolves.
            If DestinationConnectionManager() IsNot Nothing Then
                GetDestinationTables()

                MappingsGroup.Enabled = True
            End If
        Catch ex As Exception
            Dim result = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
        End Try
    End Sub


    ''' <summary>
    ''' The create-variable item prompts for a new Int64 User variable, with InsertRowCount as the
    ''' suggested name. On success both row-count combos are reloaded so each lists the new
    ''' variable; the update combo keeps its current choice by text. On cancel, the combo returns to
    ''' index 0.
    ''' </summary>
    Private Sub InsertRowCountVariableComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertRowCountVariableComboBox.SelectedIndexChanged
        Try
            If InsertRowCountVariableComboBox.SelectedItem Is Nothing Then
                Exit Sub
            End If

            If InsertRowCountVariableComboBox.SelectedItem.ToString = CreateNewVariable Then
                Dim container As DtsContainer = Nothing
                Dim variableService As IDtsVariableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
                Dim variable As Variable = variableService.PromptAndCreateVariable(Me, container, "InsertRowCount", "User", GetType(Int64))

                If variable IsNot Nothing Then
                    ' Variables are selected by the key "Namespace::Name", for example
                    ' "User::InsertRowCount".
                    LoadVariablesIntoComboBox(_variables, InsertRowCountVariableComboBox, GetIntTypeCodes(), String.Format("{0}::{1}", variable.Namespace, variable.Name))
                    LoadVariablesIntoComboBox(_variables, UpdateRowCountVariableComboBox, GetIntTypeCodes(), UpdateRowCountVariableComboBox.SelectedItem.ToString)
                Else
                    InsertRowCountVariableComboBox.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            Dim result = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the insert handler: creates an UpdateRowCount variable, then reloads both combos
    ''' while keeping the insert combo's current choice.
    ''' </summary>
    Private Sub UpdateRowCountVariableComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateRowCountVariableComboBox.SelectedIndexChanged
        Try
            If UpdateRowCountVariableComboBox.SelectedItem Is Nothing Then
                Exit Sub
            End If

            If UpdateRowCountVariableComboBox.SelectedItem.ToString = CreateNewVariable Then
                Dim container As DtsContainer = Nothing
                Dim variableService As IDtsVariableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
                Dim variable As Variable = variableService.PromptAndCreateVariable(Me, container, "UpdateRowCount", "User", GetType(Int64))

                If variable IsNot Nothing Then
                    LoadVariablesIntoComboBox(_variables, UpdateRowCountVariableComboBox, GetIntTypeCodes(), String.Format("{0}::{1}", variable.Namespace, variable.Name))
                    LoadVariablesIntoComboBox(_variables, InsertRowCountVariableComboBox, GetIntTypeCodes(), InsertRowCountVariableComboBox.SelectedItem.ToString)
                Else
                    UpdateRowCountVariableComboBox.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Setting e.Cancel keeps focus in the textbox until the value is valid. "abc", "-5" and
    ''' "3000000000" (which overflows Int32) are rejected; "0" is accepted.
    ''' </summary>
    Private Sub CommandTimeoutTextbox_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CommandTimeoutTextbox.Validating
        Dim result As Int32 = 0
        If Not Int32.TryParse(CommandTimeoutTextbox.Text, result) Then
            e.Cancel = True
        Else
            ' Can't be a negative value
            If result < 0 Then
                e.Cancel = True
            End If
        End If


    End Sub

    ''' <summary>
    ''' Returns the insert mappings, in their existing order, whose InputColumn is neither
    ''' "&lt;ignore&gt;" nor empty; Visual Basic string comparison treats Nothing as "", so Nothing
    ''' is excluded too. Returns an empty list when there are no mappings.
    ''' </summary>
    Private Function GetColumnMappingsForTreeList() As List(Of ColumnMapping)
        Dim results As New List(Of ColumnMapping)()


        If _insertColumnMappings IsNot Nothing Then
            For Each cm In _insertColumnMappings
                If cm.InputColumn <> "<ignore>" Then
                    Select Case cm.InputColumn
                        Case ""

                        Case Else
                            results.Add(cm)
                    End Select
                End If
            Next
        End If

        Return results

    End Function

    ''' <summary>
    ''' AllNonKeyColumns hides the update group. SelectedColumns shows the tree list of mapped
    ''' columns and checks those already in the update mappings. LastDateTimeUpdated and RowVersion
    ''' show a single-column panel filtered by type. If no destination column matches, the exception
    ''' thrown is shown as a message.
    ''' </summary>
    Private Sub UpdateMethodComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateMethodComboBox.SelectedIndexChanged
        Try
            Dim updateMethod As UpsertUpdateMethod = CType(CType(UpdateMethodComboBox.SelectedItem, ListItem).Value, UpsertUpdateMethod)

            Select Case updateMethod
                Case UpsertUpdateMethod.AllNonKeyColumns
                    UpdateGroupControl.Visible = False
                    UpdateRowCountVariableComboBox.Enabled = False

                Case UpsertUpdateMethod.SelectedColumns
                    UpdateGroupControl.Text = "Select columns to be used for update comparison."

                    TreeList1.Tag = "Only rows in the destination where the selected source column values do not match the destination columns values will be updated."
                    UpdateGroupControl.Visible = True
                    UpdateRowCountVariableComboBox.Enabled = True
                    TreeList1.Visible = True
                    SingleColumnPanel.Visible = False


                    Dim displayedMappings As List(Of ColumnMapping) = GetColumnMappingsForTreeList()

                    TreeList1.DataSource = displayedMappings
                    ' Builds the nodes now, so SelectColumnsInTreeList can walk them right after
                    ' the data source is set.
                    TreeList1.ForceInitialize()


                    SelectColumnsInTreeList(_updateColumnMappings)
                Case UpsertUpdateMethod.LastDateTimeUpdated
                    UpdateGroupControl.Text = "Select the 'Last Updated' column in the source and destination"
                    UpdateGroupControl.Visible = True
                    UpdateRowCountVariableComboBox.Enabled = True
                    TreeList1.Visible = False
                    SingleColumnPanel.Visible = True

                    Dim inputDateValue As String = String.Empty
                    Dim destinationDateValue As String = String.Empty

                    ' The single-column methods pair one input with one destination column, so
                    ' only the first update mapping is used to prefill them.
                    If _updateColumnMappings IsNot Nothing Then
                        If _updateColumnMappings.Count > 0 Then
                            Dim currentMapping = _updateColumnMappings(0)
                            inputDateValue = currentMapping.InputColumn
                            destinationDateValue = currentMapping.DestinationColumn
                        End If
                    End If


                    LoadInputColumnsIntoComboBox(inputDateValue, updateMethod)


                    Dim validTypes = New Type() {
                                      GetType(DateTime)
                                  }
                    Me.LoadDestinationColumnsIntoSingleSelectCombo(destinationDateValue, validTypes)


                Case UpsertUpdateMethod.RowVersion
                    UpdateGroupControl.Text = "Select the Timestamp column in the source and destination"
                    UpdateGroupControl.Visible = True
                    UpdateRowCountVariableComboBox.Enabled = True
                    TreeList1.Visible = False
                    SingleColumnPanel.Visible = True

                    Dim inputValue As String = String.Empty
                    Dim destinationValue As String = String.Empty

                    If _updateColumnMappings IsNot Nothing Then
                        If _updateColumnMappings.Count > 0 Then
                            Dim currentMapping = _updateColumnMappings(0)
                            inputValue = currentMapping.InputColumn
                            destinationValue = currentMapping.DestinationColumn
                        End If
                    End If

                    LoadInputColumnsIntoComboBox(inputValue, updateMethod)


                    ' A row-version column may be Byte() or Int32; each type is converted to a
                    ' buffer type before it is compared.
                    Dim validTypes = New Type() {
                                      GetType(Byte()),
                                      GetType(Int32)
                                  }
                    Me.LoadDestinationColumnsIntoSingleSelectCombo(destinationValue, validTypes)


            End Select


        Catch ex As Exception
            Dim result = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Throws when no destination column matches any of validTypes; the calling handler's Catch
    ''' displays the message.
    ''' </summary>
    Private Sub LoadDestinationColumnsIntoSingleSelectCombo(ByVal value As String, ByVal validTypes As Type())
        If LoadColumnsOfTypesIntoComboBox(_destinationColumns, DestinationUpdateMethodColumnComboBox, value, validTypes) = 0 Then
            Throw New Exception("There are not any datetime columns in the source columns that can be used as the 'Last Updated' column. Please choose another update method or add a datetime column to the source.")
        End If
    End Sub

    ''' <summary>
    ''' Refills the combo with the names of columns whose DataType equals the buffer type of any
    ''' type in validTypes, selects the name equal to value, and returns the item count, which is 0
    ''' for Nothing columns. Example: for Int32 and Byte(), the columns Id and Ver are added (when
    ''' those types map to their buffer types), Name(string) is skipped, and the result is 2.
    ''' </summary>
    Private Function LoadColumnsOfTypesIntoComboBox(ByVal columns As List(Of ExternalMetadataColumnCopy), ByVal comboBox As System.Windows.Forms.ComboBox, ByVal value As String, ByVal validTypes As Type()) As Integer
        ' Empty out dropdown
        comboBox.Items.Clear()

        If columns IsNot Nothing Then
            For Each ec As ExternalMetadataColumnCopy In columns
                ' Filter by data type
                For Each dataType As Type In validTypes
                    If ec.DataType = SharedMethods.DataRecordTypeToBufferType(dataType) Then
                        Dim selectedIndex = comboBox.Items.Add(ec.Name)
                        If ec.Name = value Then
                            comboBox.SelectedIndex = selectedIndex
                        End If
                    End If
                Next
            Next
        End If

        Return comboBox.Items.Count
    End Function

    ''' <summary>
    ''' Only checks nodes whose destination column has a matching mapping; it never unchecks, and it
    ''' walks only the top-level nodes.
    ''' </summary>
    Private Sub SelectColumnsInTreeList(ByVal mappings As List(Of ColumnMapping))
        If mappings IsNot Nothing Then

            For Each obj As TreeListNode In TreeList1.Nodes
                Dim cm = mappings.Find(Function(x) x.DestinationColumn = (GetDestinationColumnName(CType(obj, TreeListNode))))
                If cm IsNot Nothing Then
                    obj.Checked = True
                End If

            Next

        End If
    End Sub
    ''' <summary>
    ''' The update options tab is visible only while the update action is checked; the upsert method
    ''' handler also sets this tab's visibility.
    ''' </summary>
    Private Sub UpdateActionCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateActionCheckbox.CheckedChanged
        UpdateMethodTabPage.PageVisible = UpdateActionCheckbox.Checked
    End Sub

    ''' <summary>
    ''' The identity-insert option can be changed only while the insert action is checked.
    ''' </summary>
    Private Sub InsertActionCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertActionCheckbox.CheckedChanged
        chkEnableIdentityInsert.Enabled = InsertActionCheckbox.Checked
    End Sub

    ''' <summary>
    ''' A delete method value of 2 shows the extra panel and fills its column combo from the
    ''' destination columns; any other value hides the panel.
    ''' </summary>
    Private Sub DeleteMethodComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteMethodComboBox.SelectedIndexChanged
        Try

            Dim deleteMethod = CInt(CType(DeleteMethodComboBox.SelectedItem, ListItem).Value)

            If deleteMethod = 2 Then

                DeleteMethodUpdateRowPanel.Visible = True
                LoadDestinationColumnsIntoComboBox(DeleteRowUpdateColumnComboBox, _destinationColumns, False, True)
            Else
                DeleteMethodUpdateRowPanel.Visible = False
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
        End Try
    End Sub

    ''' <summary>
    ''' Value 0 hides the row-flag controls and takes the update tab's visibility from its checkbox.
    ''' Any other value shows the row-flag combo, defaults it to its first item when nothing is
    ''' selected, and shows the row-flag tab in place of the update tab.
    ''' </summary>
    Private Sub UpsertMethodCombobox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles UpsertMethodCombobox.SelectedIndexChanged
        Dim selectedMethod = CInt(CType(UpsertMethodCombobox.SelectedItem, ListItem).Value)

        If selectedMethod = 0 Then
            RowFlagColumnCombobox.Visible = False
            RowFlagColumnSourceLabel.Visible = False
            UpdateMethodTabPage.PageVisible = UpdateActionCheckbox.Checked
            RowFlagTabPage.PageVisible = False
        Else
            RowFlagColumnCombobox.Visible = True

            RowFlagColumnSourceLabel.Visible = True

            If RowFlagColumnCombobox.SelectedIndex = -1 Then
                RowFlagColumnCombobox.SelectedIndex = 0
            End If
            UpdateMethodTabPage.PageVisible = False
            RowFlagTabPage.PageVisible = True
        End If

    End Sub

    ''' <summary>
    ''' Keys are light green, mapped rows (with a non-empty InputColumnID) light yellow, and
    ''' unmapped rows white; negative handles, which the grid uses for special rows, are left alone.
    ''' </summary>
    Private Sub GridView1_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridView1.RowStyle
        Dim View As GridView = CType(sender, GridView)

        If (e.RowHandle >= 0) Then

            Dim columnMapping As ColumnMapping = CType(View.GetRow(e.RowHandle), ColumnMapping)

            If (columnMapping.IsKey) Then
                e.Appearance.BackColor = Color.LightGreen
            Else
                If Not String.IsNullOrEmpty(columnMapping.InputColumnID) Then
                    e.Appearance.BackColor = Color.LightYellow
                Else
                    e.Appearance.BackColor = Color.White
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Direct access shows the table-name combo; any other mode shows the table-variable combo and
    ''' relabels the prompt. Exceptions here are swallowed.
    ''' </summary>
    Private Sub TableAccessModeCombobox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TableAccessModeCombobox.SelectedIndexChanged
        Try
            Dim accessType = CInt(CType(TableAccessModeCombobox.SelectedItem, ListItem).Value)
            If accessType = Enums.TableAccessMode.AccessDirect Then
                cboDestinationTableName.Visible = True
                TableVariableCombobox.Visible = False
                lblDestinationTableName.Text = "Destination Table Name:"

            Else
                TableVariableCombobox.Visible = True
                cboDestinationTableName.Visible = False
                lblDestinationTableName.Text = "Choose Table Variable:"
            End If

        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
