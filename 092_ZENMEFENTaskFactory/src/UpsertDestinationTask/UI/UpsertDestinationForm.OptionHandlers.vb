' Drives the option controls of the upsert destination editor: choosing the destination
' connection, the row-count and table-name variables, the update, delete and upsert methods, the
' table access mode, and the generated temp table definition. The handlers share the form's state:
' mIsLoading suppresses reactions while the form fills itself, mServiceProvider supplies the
' design-time connection and variable services, mMetaData holds the component's input columns,
' mExternalColumnsCopy holds the destination columns, and mColumnMappings and
' mColumnUpdateMappings hold the column mappings. The update method pickers can only list columns
' once the input metadata and destination column copy have been loaded. Failures from the column
' loaders are raised as exceptions and shown to the user as messages by the handlers' catch
' blocks.
Imports PW.TaskFactory100.PW.TaskFactory100

Imports System.ComponentModel

Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraGrid.Views.Grid

Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.TaskFactory.Common.Framework
Imports ZENMEFEN.TaskFactory.Framework.SCDComponent.CommonBaseComponents
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities
Imports ZENMEFEN.TaskFactory.UpsertDestinationTask
Imports ZENMEFEN.TaskFactory.UpsertDestinationTask.Data

Namespace UpsertDestinationTask.UI
    Partial Public Class UpsertDestinationForm
        Inherits MappedColumnsBaseForm

#Region "Member Variables"


#End Region

        ''' <summary>
        ''' Three paths: the placeholder item clears the form, the create-new item opens the
        ''' designer's connection dialog and repopulates the list, and any real connection marks the
        ''' tables for refresh and reveals the destination options. The handler does nothing while
        ''' mIsLoading is set, so filling the combo from code causes no side effects.
        ''' </summary>
        Private Sub cboDestinationConnectionManager_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDestinationConnectionManager.SelectedIndexChanged
            Try
                If mIsLoading Then Return

                If cboDestinationConnectionManager.SelectedItem.ToString() = SelectConnectionManager Then
                    'The user selected the <Select ADO.net Connection Manager> item in the connection manager dropdown
                    ClearForm()
                    Exit Sub
                End If

                If cboDestinationConnectionManager.SelectedItem.ToString() = "<Create New ADO.net Connection>" Then

                    Dim cmID As String = String.Empty

                    Dim DtsConnectionService As IDtsConnectionService
                    ' When the connection service cannot be obtained, no dialog opens and control
                    ' continues to the general path below with the create-new item still selected.
                    DtsConnectionService = TryCast(mServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
                    If DtsConnectionService IsNot Nothing Then
                        ' The code treats a Nothing or empty result as the user cancelling the
                        ' dialog.
                        Dim newConnection As ArrayList = DtsConnectionService.CreateConnection("ADO.NET:SQL")
                        If newConnection IsNot Nothing AndAlso newConnection.Count > 0 Then
                            Dim cm As ConnectionManager = TryCast(newConnection(0), ConnectionManager)
                            If cm IsNot Nothing Then
                                ' Only a connection whose creation name contains one of the two
                                ' SQL client identifiers is kept, and passing cm.ID asks the
                                ' reload to select that new connection.
                                If cm.CreationName.Contains("ADO.NET:SQL") OrElse cm.CreationName.Contains("ADO.NET:System.Data.SqlClient") Then 'cm.CreationName contains ADO.NET:SQLNCLI10.0... for cloud
                                    LoadADOConnectionsList(cboDestinationConnectionManager, mConnections, cm.ID)
                                Else
                                    ' Any other provider is refused, and the list is reloaded with
                                    ' no preselected ID so that the create-new item no longer
                                    ' stays selected.
                                    MessageHandler.ShowMessage("You must select an ADO.NET that is a SQL Server Database", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

                                    'they did not select a SQL Server destination. Need to reload the normal ADO.net connections
                                    LoadADOConnectionsList(cboDestinationConnectionManager, mConnections, String.Empty)
                                End If
                            Else
                                'we should never get here because if the cm is nothing it would have errored
                                LoadADOConnectionsList(cboDestinationConnectionManager, mConnections, String.Empty)
                            End If
                        Else
                            ' Cancelling the dialog puts the combo back on its first entry.
                            cboDestinationConnectionManager.SelectedIndex = 0
                        End If
                        ' Leaving here keeps the create-new entry itself from reaching the refresh
                        ' and enable steps below.
                        Exit Sub
                    End If
                End If

                If Not mIsLoading Then
                    mTablesNeedRefreshed = True
                End If

                ' The destination options and the mappings group are only enabled when the
                ' selection resolves to a connection manager; if it resolves to Nothing, the form
                ' is left as it was.
                Dim selectedConnectionManager As ConnectionManager = GetSelectedConnectionManager()
                If selectedConnectionManager IsNot Nothing Then
                    ChangeFormToShowDestinationOptions()
                    MappingsGroup.Enabled = True
                End If

            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
            End Try

        End Sub

        ''' <summary>
        ''' Choosing the create-new entry prompts for a User-namespace Int64 variable named
        ''' InsertRowCount. On success, both row-count combos are reloaded with the integer-typed
        ''' variables. This combo selects the new "Namespace::Name", for example
        ''' "User::InsertRowCount", and the update combo keeps its current text. On cancel, the
        ''' selection returns to index 0.
        ''' </summary>
        Private Sub InsertRowCountVariableComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertRowCountVariableComboBox.SelectedIndexChanged

            Try
                If InsertRowCountVariableComboBox.SelectedItem Is Nothing Then Exit Sub
                If InsertRowCountVariableComboBox.SelectedItem.ToString = CreateNewVariable Then
                    Dim container As DtsContainer = Nothing
                    Dim variableService As IDtsVariableService = TryCast(mServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
                    Dim newVariable As Variable = variableService.PromptAndCreateVariable(Me, container, "InsertRowCount", "User", GetType(Int64))

                    If newVariable IsNot Nothing Then
                        LoadVariablesIntoComboBox(mVariables, InsertRowCountVariableComboBox, GetIntTypeCodes(), String.Format("{0}::{1}", newVariable.Namespace, newVariable.Name))
                        ' The other row-count combo is refreshed as well, so the new variable can
                        ' also be picked there. Its current selection text is passed so that its
                        ' choice is preserved.
                        LoadVariablesIntoComboBox(mVariables, UpdateRowCountVariableComboBox, GetIntTypeCodes(), UpdateRowCountVariableComboBox.SelectedItem.ToString)
                    Else
                        InsertRowCountVariableComboBox.SelectedIndex = 0
                    End If
                End If
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' This mirrors the insert handler: it creates an UpdateRowCount Int64 variable, then
        ''' reloads both row-count combos, with the insert combo keeping its current selection.
        ''' </summary>
        Private Sub UpdateRowCountVariableComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateRowCountVariableComboBox.SelectedIndexChanged
            Try
                If UpdateRowCountVariableComboBox.SelectedItem Is Nothing Then Exit Sub
                If UpdateRowCountVariableComboBox.SelectedItem.ToString = CreateNewVariable Then
                    Dim container As DtsContainer = Nothing
                    Dim variableService As IDtsVariableService = TryCast(mServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
                    Dim newVariable As Variable = variableService.PromptAndCreateVariable(Me, container, "UpdateRowCount", "User", GetType(Int64))

                    If newVariable IsNot Nothing Then
                        LoadVariablesIntoComboBox(mVariables, UpdateRowCountVariableComboBox, GetIntTypeCodes(), String.Format("{0}::{1}", newVariable.Namespace, newVariable.Name))
                        LoadVariablesIntoComboBox(mVariables, InsertRowCountVariableComboBox, GetIntTypeCodes(), InsertRowCountVariableComboBox.SelectedItem.ToString)
                    Else
                        UpdateRowCountVariableComboBox.SelectedIndex = 0
                    End If
                End If
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Cancelling the event keeps focus in the box until the text parses as a non-negative
        ''' Integer. For example, "0" and "30" pass, while "-5", "abc", an empty box and
        ''' "2147483648" (overflow) are rejected.
        ''' </summary>
        Private Sub CommandTimeoutTextbox_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CommandTimeoutTextbox.Validating

            Dim dVal As Integer = 0
            If Not Integer.TryParse(CommandTimeoutTextbox.Text, dVal) Then
                e.Cancel = True
            Else
                If dVal < 0 Then
                    e.Cancel = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Keeps only the mappings that have a real source column. For example, mappings whose
        ''' InputColumn values are "Id", "&lt;ignore&gt;" and "" yield a one-item list. If
        ''' mColumnMappings is Nothing, an empty list is returned instead of Nothing.
        ''' </summary>
        Private Function GetMappedColumns() As List(Of ColumnMapping)
            Dim returnList As List(Of ColumnMapping) = New List(Of ColumnMapping)
            If mColumnMappings IsNot Nothing Then
                For Each mapping As ColumnMapping In mColumnMappings
                    If mapping.InputColumn <> "<ignore>" AndAlso mapping.InputColumn <> "" Then
                        returnList.Add(mapping)
                    End If
                Next
            End If
            Return returnList
        End Function

        ''' <summary>
        ''' Reconfigures the update tab for the chosen method. BulkUpdate hides the column choices
        ''' and disables the update row count. ColumnCompare binds the tree list to the mapped
        ''' columns and checks those already in mColumnUpdateMappings. LastUpdateCompare and
        ''' TimestampCompare show single source and destination column pickers. When no suitable
        ''' column exists, the loaders throw, and the catch below turns that into a message.
        ''' </summary>
        Private Sub UpdateMethodComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateMethodComboBox.SelectedIndexChanged
            Try

                ' The ListItem's Value is converted to the enum. Values not handled by the Select
                ' Case leave the controls unchanged.
                Dim selectedUpdateMethod As Enums.UpsertUpdateMethod = CType(DirectCast(UpdateMethodComboBox.SelectedItem, ListItem).Value, Enums.UpsertUpdateMethod)

                Select Case selectedUpdateMethod
                    Case Enums.UpsertUpdateMethod.BulkUpdate
                        UpdateGroupControl.Visible = False
                        UpdateRowCountVariableComboBox.Enabled = False
                    Case Enums.UpsertUpdateMethod.ColumnCompare
                        UpdateGroupControl.Text = "Select columns to be used for update comparison."
                        TreeList1.Tag = "Only rows in the destination where the selected source column values do not match the destination columns values will be updated."
                        UpdateGroupControl.Visible = True
                        UpdateRowCountVariableComboBox.Enabled = True
                        TreeList1.Visible = True
                        SingleColumnPanel.Visible = False

                        ' The tree list is bound to the filtered mappings, so it only offers
                        ' columns that actually receive source data.
                        Dim mappedColumns As List(Of ColumnMapping) = GetMappedColumns()
                        TreeList1.DataSource = mappedColumns
                        ' ForceInitialize builds the nodes right away, so that
                        ' CheckSelectedColumnMappings has nodes to walk in the next step.
                        TreeList1.ForceInitialize()

                        CheckSelectedColumnMappings(mColumnUpdateMappings)
                    Case Enums.UpsertUpdateMethod.LastUpdateCompare
                        UpdateGroupControl.Text = "Select the 'Last Updated' column in the source and destination"
                        UpdateGroupControl.Visible = True
                        UpdateRowCountVariableComboBox.Enabled = True
                        TreeList1.Visible = False
                        SingleColumnPanel.Visible = True

                        Dim comparisonColumn As String = String.Empty
                        Dim destinationColumnName As String = String.Empty

                        ' Single-column methods use only the first update mapping: its InputColumn
                        ' seeds the source picker and its DestinationColumn seeds the destination
                        ' picker. With no mappings, both stay empty and nothing is preselected.
                        If mColumnUpdateMappings IsNot Nothing AndAlso mColumnUpdateMappings.Count > 0 Then
                            Dim mapping As ColumnMapping = mColumnUpdateMappings(0)
                            comparisonColumn = mapping.InputColumn
                            destinationColumnName = mapping.DestinationColumn
                        End If

                        LoadUpdateMethodSourceColumnsIntoComboBox(comparisonColumn, selectedUpdateMethod)
                        ' The destination picker for the last-updated column accepts only columns
                        ' whose buffer type matches DateTime.
                        LoadUpdateMethodDestinationColumnIntoComboBox(destinationColumnName, {GetType(DateTime)})

                    Case Enums.UpsertUpdateMethod.TimestampCompare
                        UpdateGroupControl.Text = "Select the Timestamp column in the source and destination"
                        UpdateGroupControl.Visible = True
                        UpdateRowCountVariableComboBox.Enabled = True
                        TreeList1.Visible = False
                        SingleColumnPanel.Visible = True

                        Dim comparisonColumn As String = String.Empty
                        Dim destinationColumnName As String = String.Empty

                        If mColumnUpdateMappings IsNot Nothing AndAlso mColumnUpdateMappings.Count > 0 Then
                            Dim mapping As ColumnMapping = mColumnUpdateMappings(0)
                            comparisonColumn = mapping.InputColumn
                            destinationColumnName = mapping.DestinationColumn
                        End If

                        LoadUpdateMethodSourceColumnsIntoComboBox(comparisonColumn, selectedUpdateMethod)
                        ' The timestamp destination accepts columns matching either a byte array
                        ' or an Integer.
                        LoadUpdateMethodDestinationColumnIntoComboBox(destinationColumnName, {GetType(Byte()), GetType(Integer)})
                End Select

            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End Try

        End Sub

        ''' <summary>
        ''' Fills the destination picker from mExternalColumnsCopy with the columns whose type
        ''' matches one of the given .NET types. It throws when none match, so the caller's catch
        ''' reports that the method cannot be used.
        ''' </summary>
        Private Sub LoadUpdateMethodDestinationColumnIntoComboBox(ByVal selectedItem As String, ByVal types As Type())
            Dim columnCount As Integer = LoadColumnsFromMetaDataForType(mExternalColumnsCopy, DestinationUpdateMethodColumnComboBox, selectedItem, types)

            If columnCount = 0 Then
                Throw New Exception("There are not any datetime columns in the source columns that can be used as the 'Last Updated' column. Please choose another update method or add a datetime column to the source.")
            End If

        End Sub

        ''' <summary>
        ''' Lists the source input columns of mMetaData whose data type fits the update method.
        ''' LastUpdateCompare uses the date and time types, and TimestampCompare uses DT_BYTES,
        ''' DT_I4 and DT_I8. The entry whose name equals selectedItem is selected; if none matches,
        ''' nothing is selected.
        ''' </summary>
        Private Sub LoadUpdateMethodSourceColumnsIntoComboBox(ByVal selectedItem As String, ByVal updateMethod As Enums.UpsertUpdateMethod)
            SourceUpdateMethodColumnComboBox.Items.Clear()

            'this is a comparison type sort of method.
            Dim types As New List(Of Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType)

            Dim typeName As String = String.Empty
            Dim purpose As String = String.Empty

            If updateMethod = Enums.UpsertUpdateMethod.LastUpdateCompare Then
                Dim typeArray = {DataType.DT_DATE, DataType.DT_DBDATE, DataType.DT_DBTIME, DataType.DT_DBTIME2, DataType.DT_DBTIMESTAMP, DataType.DT_DBTIMESTAMP2}
                types.AddRange(typeArray)
                typeName = "Date or DateTime"
                purpose = "Last Update"
            ElseIf updateMethod = Enums.UpsertUpdateMethod.TimestampCompare Then
                Dim typeArray = {DataType.DT_BYTES, DataType.DT_I4, DataType.DT_I8}
                types.AddRange(typeArray)
                typeName = "Integer or Byte"
                purpose = "Timestamp"
            End If


            Dim columns As List(Of IDTSVirtualInputColumn100) = GetInputColumnsOfType(mMetaData, types)

            If columns.Count = 0 Then
                ' The message is built from the method's wording. For TimestampCompare it reads
                ' "There are not any Integer or Byte columns ... as the 'Timestamp' column".
                Throw New Exception(String.Format("There are not any {0} columns in the source columns that can be used as the '{1}' column. Please choose another update method or add a {0} to the source.", typeName, purpose))
            End If

            For Each column As IDTSVirtualInputColumn100 In columns
                Dim comboIndex As Integer = SourceUpdateMethodColumnComboBox.Items.Add(column.Name)
                If column.Name = selectedItem Then
                    SourceUpdateMethodColumnComboBox.SelectedIndex = comboIndex
                End If
            Next
        End Sub


        ''' <summary>
        ''' Returns the number of combo entries after filling, which is 0 when columns is Nothing.
        ''' Each column's DataType is compared with the buffer type that
        ''' SharedMethods.DataRecordTypeToBufferType derives from each requested .NET type, and a
        ''' column is added once per type it matches. When several entries match selectedItem, the
        ''' last one stays selected.
        ''' </summary>
        Private Function LoadColumnsFromMetaDataForType(ByVal columns As List(Of ExternalMetadataColumnCopy), ByVal targetComboBox As ComboBox, ByVal selectedItem As String, ByVal types As Type()) As Integer
            targetComboBox.Items.Clear()

            If columns IsNot Nothing Then
                For Each column As ExternalMetadataColumnCopy In columns

                    For Each columnType As Type In types
                        'this is a comparison type sort of method.

                        If column.DataType = SharedMethods.DataRecordTypeToBufferType(columnType) Then
                            Dim comboIndex As Integer = targetComboBox.Items.Add(column.Name)
                            If column.Name = selectedItem Then
                                targetComboBox.SelectedIndex = comboIndex
                            End If
                        End If
                    Next
                Next
            End If

            Return targetComboBox.Items.Count
        End Function

        ''' <summary>
        ''' Checks every tree node whose first cell equals the InputColumn of some update mapping.
        ''' Nodes are only ever set to checked and never cleared here, and a Nothing list leaves all
        ''' nodes untouched.
        ''' </summary>
        Private Sub CheckSelectedColumnMappings(ByVal updateColumnMethods As List(Of ColumnMapping))
            If updateColumnMethods IsNot Nothing Then
                For Each node As TreeListNode In TreeList1.Nodes

                    Dim updateMethod As ColumnMapping = updateColumnMethods.Find(Function(m) m.InputColumn = node.GetValue(0).ToString())

                    If updateMethod IsNot Nothing Then
                        node.Checked = True
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' The update method tab is shown only while the update action is ticked.
        ''' </summary>
        Private Sub UpdateActionCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateActionCheckbox.CheckedChanged
            UpdateMethodTabPage.PageVisible = UpdateActionCheckbox.Checked
        End Sub

        ''' <summary>
        ''' Identity insert can be toggled only while the insert action is ticked.
        ''' </summary>
        Private Sub InsertActionCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertActionCheckbox.CheckedChanged
            chkEnableIdentityInsert.Enabled = InsertActionCheckbox.Checked
        End Sub

        ''' <summary>
        ''' MarkRowsAsDeleted reveals the panel for choosing the column to update and fills its
        ''' combo from the destination column copy. Every other delete method hides the panel.
        ''' </summary>
        Private Sub DeleteMethodComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteMethodComboBox.SelectedIndexChanged
            Try
                If CInt(DirectCast(DeleteMethodComboBox.SelectedItem, ListItem).Value) = Enums.UpsertDeleteMethod.MarkRowsAsDeleted Then
                    DeleteMethodUpdateRowPanel.Visible = True
                    LoadDestinationColumnsIntoComboBox(DeleteRowUpdateColumnComboBox, mExternalColumnsCopy, False, True)
                Else
                    DeleteMethodUpdateRowPanel.Visible = False
                End If
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
            End Try
        End Sub

        ''' <summary>
        ''' In Standard mode, the row-flag picker and tab are hidden and the update tab follows the
        ''' update checkbox. In any other mode, the row-flag picker and tab are shown and the update
        ''' tab is hidden.
        ''' </summary>
        Private Sub UpsertMethodCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpsertMethodCombobox.SelectedIndexChanged
            If CInt(DirectCast(UpsertMethodCombobox.SelectedItem, ListItem).Value) = Enums.UpsertMethod.Standard Then
                RowFlagColumnCombobox.Visible = False
                RowFlagColumnSourceLabel.Visible = False

                'if update checked visible on update tab
                UpdateMethodTabPage.PageVisible = UpdateActionCheckbox.Checked
                RowFlagTabPage.PageVisible = False
            Else
                RowFlagColumnCombobox.Visible = True
                RowFlagColumnSourceLabel.Visible = True
                ' Gives the row-flag combo a selection when it first becomes visible, so that
                ' later reads of SelectedItem have a value.
                If RowFlagColumnCombobox.SelectedIndex = -1 Then RowFlagColumnCombobox.SelectedIndex = 0

                UpdateMethodTabPage.PageVisible = False
                RowFlagTabPage.PageVisible = True
            End If
        End Sub

        ''' <summary>
        ''' Colours each grid row by its mapping: key columns are light green, other mapped columns
        ''' (those with an InputColumnID) are light yellow, and unmapped rows are white.
        ''' </summary>
        Private Sub GridView1_RowStyle(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
            Dim View As GridView = DirectCast(sender, GridView)
            ' Negative row handles do not refer to a data row, so they are left with their default
            ' look.
            If e.RowHandle >= 0 Then
                Dim category As ColumnMapping = DirectCast(View.GetRow(e.RowHandle), ColumnMapping)
                If category.IsKey Then
                    e.Appearance.BackColor = Color.LightGreen
                ElseIf Not String.IsNullOrEmpty(category.InputColumnID) Then
                    e.Appearance.BackColor = Color.LightYellow
                Else
                    e.Appearance.BackColor = Color.White
                End If
            End If
        End Sub

        ''' <summary>
        ''' Switches between picking a destination table directly and picking a string variable that
        ''' holds the table name, and relabels the prompt to match.
        ''' </summary>
        Private Sub TableAccessModeCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TableAccessModeCombobox.SelectedIndexChanged
            Try
                If CInt(DirectCast(TableAccessModeCombobox.SelectedItem, ListItem).Value) = Enums.UpsertAccessModeEnum.Table Then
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

        ''' <summary>
        ''' Choosing the create-new entry prompts for a User-namespace String variable named
        ''' TableName. Any other variable is read as the table name and, after a check that its
        ''' value is non-empty and that the package is online, is used to reload the column mappings
        ''' and metadata.
        ''' </summary>
        Private Sub TableVariableCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TableVariableCombobox.SelectedIndexChanged
            Try
                If mIsLoading Then Exit Sub
                If TableVariableCombobox.SelectedItem Is Nothing Then Exit Sub

                If TableVariableCombobox.SelectedItem.ToString = CreateNewVariable Then
                    Dim container As DtsContainer = Nothing
                    Dim variableService As IDtsVariableService = TryCast(mServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
                    Dim newVariable As Variable = variableService.PromptAndCreateVariable(Me, container, "TableName", "User", GetType(String))

                    If newVariable IsNot Nothing Then
                        LoadVariablesIntoComboBox(mVariables, TableVariableCombobox, GetStringTypeCodes(), String.Format("{0}::{1}", newVariable.Namespace, newVariable.Name))
                    Else
                        TableVariableCombobox.SelectedIndex = 0
                    End If
                Else
                    Dim varName As String = TableVariableCombobox.SelectedItem.ToString()

                    ' The select placeholder is not a variable, so the user is asked to pick a
                    ' real one and the metadata is left alone.
                    If varName = SelectNewVariable Then
                        MessageHandler.ShowMessage("You must select a variable.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        Exit Sub
                    Else
                        ' The variable's current value is read, so for example a value of
                        ' "dbo.Customers" would become the table whose metadata is loaded.
                        Dim tableName As String = mVariables(varName).Value.ToString
                        If String.IsNullOrEmpty(tableName) Then
                            MessageHandler.ShowMessage("The variable '" & varName & "' is empty. Please choose a variable with a valid table name.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                            Exit Sub
                        Else
                            ' Without a live connection the table's metadata cannot be read, so
                            ' the reload stops here.
                            If IsPackageInOfflineMode(GetSelectedConnectionManager) Then
                                MessageHandler.ShowMessage("The package is in offline mode. Cannot retrieve table metadata.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                                Exit Sub
                            End If
                            ' Clearing the column copy first means the load for the new table does
                            ' not start from the previous table's destination columns.
                            mExternalColumnsCopy = Nothing
                            LoadColumnMappingsAndMetadataTables(tableName)
                        End If

                    End If
                End If
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End Try
        End Sub


        ''' <summary>
        ''' The syntax box and the rebuild button follow the checkbox state every time, even while
        ''' the form is loading. A definition is generated only for a user's tick, only when a
        ''' destination table is chosen, and only when the box is still empty, so ticking never
        ''' overwrites text that is already there.
        ''' </summary>
        Private Sub UseCustomTempTableCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseCustomTempTableCheckbox.CheckedChanged
            TempTableSyntaxBox.Enabled = UseCustomTempTableCheckbox.Checked
            RebuildTempTableDefinitionButton.Enabled = UseCustomTempTableCheckbox.Checked



            If Not mIsLoading Then
                Try
                    If UseCustomTempTableCheckbox.Checked Then
                        If cboDestinationTableName.SelectedItem Is Nothing OrElse cboDestinationTableName.SelectedItem.ToString = "<Create New Table...>" OrElse cboDestinationTableName.SelectedItem.ToString = String.Empty Then
                            MessageHandler.ShowMessage("You must choose a destination table first", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                            ' Returning here still runs the Finally block, which hides the loading
                            ' indicator.
                            Return
                        End If


                        If TempTableSyntaxBox.Document.Text.Trim = String.Empty Then
                            BaseForm.ShowLoading("", "Building Definition...")
                            ControlsHelper.LoadSyntaxBox(GetTempTableSyntax, TempTableSyntaxBox, "PW.TaskFactory.SQLServer7_SQL.syn", True, True)
                            BaseForm.HideLoading()
                        End If
                    End If
                Catch ex As Exception
                    MessageHandler.ShowMessage(String.Format("Could not build temp table definition. Error was: {0}", ex.Message), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Finally
                    ' The Finally block hides the indicator even when building the definition
                    ' throws partway through.
                    BaseForm.HideLoading()
                End Try

            End If
        End Sub

        ''' <summary>
        ''' Builds the temp table definition from the selected connection, the destination table
        ''' name and the grid's mappings. In RowFlagCompare mode with a real row-flag column chosen,
        ''' it also passes that column and a value type taken from its input data type: integer
        ''' types map to Integer and string types map to String. Other types, or a failed lookup,
        ''' leave ValueType unset. In Standard mode, rowFlagInfo stays Nothing.
        ''' </summary>
        Private Function GetTempTableSyntax() As String
            Dim tempTableHelper As New TempTableHelper(GetSqlConnectionFromConnectionManager(GetSelectedConnectionManager), GetSelectedConnectionManager)

            Dim rowFlagInfo As RowFlagColumnSettings = Nothing

            If CInt(DirectCast(UpsertMethodCombobox.SelectedItem, ListItem).Value) = Enums.UpsertMethod.RowFlagCompare Then
                If RowFlagColumnCombobox.SelectedItem IsNot Nothing AndAlso RowFlagColumnCombobox.SelectedItem.ToString() <> SELECT_ROW_FLAG_COLUMN Then
                    rowFlagInfo = New RowFlagColumnSettings
                    rowFlagInfo.RowFlagColumn = RowFlagColumnCombobox.SelectedItem.ToString()

                    Try
                        ' The row-flag column is looked up by name among the virtual input columns
                        ' of the first input.
                        Dim rowFlagDTSDataType As DataType = mMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection.GetVirtualInputColumnByName("", RowFlagColumnCombobox.SelectedItem.ToString()).DataType

                        Select Case rowFlagDTSDataType
                            Case DataType.DT_I2, DataType.DT_I4, DataType.DT_I1, DataType.DT_I8
                                rowFlagInfo.ValueType = GetType(Integer)
                                'this is for vanilla upsert comps
                            Case DataType.DT_STR, DataType.DT_WSTR
                                rowFlagInfo.ValueType = GetType(String)
                                'these are for vanilla upsert comps
                        End Select
                    Catch

                    End Try
                End If
            End If

            ' The grid's DataSource carries the current column mappings that the temp table
            ' definition is based on.
            Return tempTableHelper.GetTempTableDefinition(cboDestinationTableName.SelectedItem.ToString, GridControl1.DataSource, rowFlagInfo)
        End Function

        ''' <summary>
        ''' Regenerates the definition unconditionally, replacing whatever the syntax box holds. The
        ''' checkbox handler, by contrast, only fills an empty box.
        ''' </summary>
        Private Sub RebuildTempTableDefinitionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RebuildTempTableDefinitionButton.Click
            Try
                BaseForm.ShowLoading("", "Building Definition...")
                ControlsHelper.LoadSyntaxBox(GetTempTableSyntax, TempTableSyntaxBox, "PW.TaskFactory.SQLServer7_SQL.syn", True, True)
                BaseForm.HideLoading()
            Catch ex As Exception
                MessageHandler.ShowMessage(String.Format("Could not build temp table definition. Error was: {0}", ex.Message), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Finally
                BaseForm.HideLoading()
            End Try
        End Sub

    End Class
End Namespace
