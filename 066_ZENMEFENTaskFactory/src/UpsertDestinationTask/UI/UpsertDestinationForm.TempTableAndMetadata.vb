' Drives the upsert destination editor's actions for picking a table-name variable, building the
' temp table definition, refreshing destination metadata and toggling merge options. Choosing a
' table variable and refreshing metadata both end in LoadColumns with a table name. Refresh first
' writes that name into the component's DESTINATION_TABLE_NAME property, then reinitializes
' metadata while connections are held, rebuilds the external column list and remaps the column
' mappings. The temp table definition comes from the selected destination table, the grid's column
' mappings and, for upsert method 1, an optional row flag column. Handlers return early while
' _ignoreEvents is set, and errors are shown in a message box instead of being thrown.
Imports System.Globalization
Imports Microsoft.SqlServer.Dts.Pipeline.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports ZENMEFEN.TaskFactory.Common
Imports ZENMEFEN.TaskFactory.UpsertDestinationTask

Namespace UpsertDestinationTask.UI
Partial Public Class UpsertDestinationForm
    Inherits MappedColumnsBaseForm

    Private ReadOnly _component As IDTSComponentMetaData100
    Private ReadOnly _compUtil As CManagedComponentWrapper

    ''' <summary>
    ''' Placeholder item in the row flag combobox; while it is selected, no row flag settings are
    ''' passed to the temp table builder.
    ''' </summary>
    Private Const RowFlagColumnLabel As String = "<Select Row Flag Column>"

    Private _ignoreEvents As Boolean
    ''' <summary>
    ''' Cached destination table columns; reset to Nothing before LoadColumns so they are fetched
    ''' again, and replaced during a metadata refresh.
    ''' </summary>
    Private _externalTableColumns As List(Of ExternalMetadataColumnCopy)


    Private Sub TableVariableCombobox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles TableVariableCombobox.SelectedIndexChanged
        Try
            If _ignoreEvents = True Then Return
            If TableVariableCombobox.SelectedItem Is Nothing Then Return

            ' The create-new entry prompts for a String variable named TableName in the User
            ' namespace, then reselects it by its "Namespace::Name" text, for example
            ' User::TableName.
            If TableVariableCombobox.SelectedItem.ToString = CreateNewVariable Then

                Dim container As DtsContainer = Nothing
                Dim variableModel As IDtsVariableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
                Dim newVariable As Variable = variableModel.PromptAndCreateVariable(Me, container, "TableName", "User",
                                                                                    GetType(String))

                If newVariable IsNot Nothing Then
                    'Reload variables comboboxes.
                    LoadVariablesIntoComboBox(_variables, TableVariableCombobox, GetStringTypeCodes(),
                                              String.Format("{0}::{1}", newVariable.Namespace, newVariable.Name))
                Else
                    ' A cancelled prompt moves the selection back to the first item; this raises
                    ' the handler again if the index changes.
                    TableVariableCombobox.SelectedIndex = 0
                End If
                Return
            End If

            Dim selectedVariable As String = TableVariableCombobox.SelectedItem.ToString()

            If selectedVariable = SelectNewVariable Then
                MessageHandler.ShowMessage("You must select a variable.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return
            End If


            ' _variables is looked up by the combobox text, and the variable's value is used as
            ' the destination table name.
            Dim tableName As String = _variables(selectedVariable).Value.ToString()
            If String.IsNullOrEmpty(tableName) Then
                MessageHandler.ShowMessage("The variable '" & selectedVariable & "' is empty. Please choose a variable with a valid table name.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return
            End If

            ' The offline check runs only after the variable has passed validation, so an empty
            ' variable is reported even when the package is offline.
            If IsPackageInOfflineMode(GetConnections()) = True Then
                MessageHandler.ShowMessage("The package is in offline mode. Cannot retrieve table metadata.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return
            End If

            'Clear external table columns so they really get refreshed.
            _externalTableColumns = Nothing
            LoadColumns(tableName)


        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The syntax box and rebuild button follow the checkbox even while _ignoreEvents is set, so
    ''' their enabled state stays in step during loading; the rest runs only for user changes.
    ''' </summary>
    Private Sub UseCustomTempTableCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles UseCustomTempTableCheckbox.CheckedChanged

        TempTableSyntaxBox.Enabled = UseCustomTempTableCheckbox.Checked
        RebuildTempTableDefinitionButton.Enabled = UseCustomTempTableCheckbox.Checked


        If (_ignoreEvents) Then
            Return
        End If

        Try
            If UseCustomTempTableCheckbox.Checked = True Then
                'must choose dest table first to rebuild temp
                If cboDestinationTableName.SelectedItem Is Nothing OrElse cboDestinationTableName.SelectedItem.ToString = "<Create New Table...>" OrElse cboDestinationTableName.SelectedItem.ToString = String.Empty Then
                    MessageHandler.ShowMessage("You must choose a destination table first", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return
                End If

                ' A default definition is generated only when the box is empty, so text already
                ' typed there is kept; the rebuild button overwrites it regardless.
                If TempTableSyntaxBox.Document.Text.Trim = String.Empty Then
                    BaseForm.ShowLoading("", "Building Definition...")
                    Dim tempTableDefinition As String = BuildDefaultTempTableDefinition()
                    ControlsHelper.LoadSyntaxBox(tempTableDefinition, TempTableSyntaxBox, "ZENMEFEN.TaskFactory.SQLServer7_SQL.syn", True,
                                                 True)
                    BaseForm.HideLoading()

                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(
                String.Format(CultureInfo.InvariantCulture, "Could not build temp table definition. Error was: {0}",
                              ex.Message), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Finally
            ' Hides the loading indicator on every path, including the early Return for a missing
            ' destination table and any exception.
            BaseForm.HideLoading()
        End Try

    End Sub

    ''' <summary>
    ''' settings stays Nothing unless the upsert method value is 1 and a real row flag column is
    ''' chosen, so the helper then gets no row flag information.
    ''' </summary>
    Private Function BuildDefaultTempTableDefinition() As String
        Dim tempHelper As New Common.TempTableHelper(GetSqlConnectionFromConnectionManager(GetConnections()), GetConnections())

        Dim settings As RowFlagColumnSettings = Nothing
        If CInt(DirectCast(UpsertMethodCombobox.SelectedItem, ListItem).Value) = 1 Then
            If RowFlagColumnCombobox.SelectedItem IsNot Nothing Then
                If RowFlagColumnCombobox.SelectedItem.ToString <> RowFlagColumnLabel Then
                    '' we got a column, include it
                    settings = New RowFlagColumnSettings
                    settings.RowFlagColumn = RowFlagColumnCombobox.SelectedItem.ToString
                    ' The row flag column's pipeline type sets ValueType: DT_I1 through DT_I8 give
                    ' Integer and DT_STR or DT_WSTR give String. Other types, or a failed lookup,
                    ' leave ValueType unset, and the exception is swallowed so the definition is
                    ' still built.
                    Try
                        Select Case _
                            _component.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection.GetVirtualInputColumnByName(
                                "", RowFlagColumnCombobox.SelectedItem.ToString).DataType
                            Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I1, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I2, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8
                                settings.ValueType = GetType(Integer)
                            Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR
                                settings.ValueType = GetType(String)
                        End Select
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If

        ' The grid's DataSource must be a List(Of ColumnMapping), and a destination table must be
        ' selected, or this call throws.
        Return tempHelper.GetTempTableDefinition(cboDestinationTableName.SelectedItem.ToString,
                                                 DirectCast(GridControl1.DataSource, List(Of ColumnMapping)), settings)

    End Function

    ''' <summary>
    ''' Always regenerates the definition from the current table and mappings, replacing whatever
    ''' the syntax box held.
    ''' </summary>
    Private Sub RebuildTempTableDefinitionButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RebuildTempTableDefinitionButton.Click
        Try
            BaseForm.ShowLoading("", "Building Definition...")
            Dim tempTableDefinition As String = BuildDefaultTempTableDefinition()
            ControlsHelper.LoadSyntaxBox(tempTableDefinition, TempTableSyntaxBox, "ZENMEFEN.TaskFactory.SQLServer7_SQL.syn", True,
                                         True)
            BaseForm.HideLoading()
        Catch ex As Exception
            MessageHandler.ShowMessage(
                String.Format(CultureInfo.InvariantCulture, "Could not build temp table definition. Error was: {0}",
                              ex.Message), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Finally
            BaseForm.HideLoading()
        End Try
    End Sub

    Private Sub RefreshMetadataButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RefreshMetadataButton.Click

        Try
            Dim tableName As String = String.Empty

            If IsPackageInOfflineMode(GetConnections()) Then
                MessageHandler.ShowMessage("Package is in offline mode. Cannot retrieve list of tables.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return
            End If

            ' The loading indicator appears before the connection manager and table checks, so
            ' those early Returns depend on the Finally block to hide it.
            BaseForm.ShowLoading("", "Refreshing Metadata...")

            If cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager Then
                MessageHandler.ShowMessage("Please select a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return
            End If

            ' Table access mode 1 takes the table name from the selected variable's value; any
            ' other mode uses the destination table combobox.
            If CInt(DirectCast(TableAccessModeCombobox.SelectedItem, ListItem).Value) = 1 Then
                If TableVariableCombobox.SelectedItem.ToString = SelectNewVariable Then
                    MessageHandler.ShowMessage("You must select a variable for the destination table.", "Information",
                                               MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return
                End If

                tableName = _variables(TableVariableCombobox.SelectedItem.ToString()).Value.ToString()
            Else
                If cboDestinationTableName.SelectedItem Is Nothing Then
                    MessageHandler.ShowMessage("Please choose a destination table first", "Information",
                                               MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return
                Else
                    tableName = cboDestinationTableName.SelectedItem.ToString()
                End If
            End If

            ' Set before ReinitializeMetaData runs, so reinitialization happens with the new table
            ' name already in place.
            _component.CustomPropertyCollection("DESTINATION_TABLE_NAME").Value = tableName

            ' Connections are held only around ReinitializeMetaData, and the inner Finally
            ' releases them even if reinitialization throws.
            _compUtil.AcquireConnections(Nothing)
            Try
                _compUtil.ReinitializeMetaData()
            Finally
                _compUtil.ReleaseConnections()
            End Try

            ' The fresh schema columns drive the remapping of existing column mappings, and the
            ' grid is then reloaded from the updated state.
            _externalTableColumns = GetDestinationSchemaTableColumns(tableName,
                                                                     cboDestinationConnectionManager.SelectedItem.ToString,
                                                                     _connections)
            _columnMappings = RefreshColumnMappingsFromMetadata(_component, _columnMappings, _externalTableColumns)
            LoadColumns(tableName)

        Catch ex As Exception
            MessageHandler.ShowMessage(
                String.Format(CultureInfo.InvariantCulture, "Could not refresh metadata. Error was: {0}", ex.Message),
                "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Finally
            BaseForm.HideLoading()
        End Try

    End Sub


    ''' <summary>
    ''' The table hint textbox is available only when the merge statement is not used.
    ''' </summary>
    Private Sub UseMergeStatementCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseMergeStatementCheckbox.CheckedChanged

        TableHintTextbox.Enabled = Not UseMergeStatementCheckbox.Checked

    End Sub
End Class
End Namespace
