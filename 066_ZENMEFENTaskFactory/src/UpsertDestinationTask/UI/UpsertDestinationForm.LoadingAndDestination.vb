' Loads an upsert destination component's saved custom properties into the editor's controls,
' keeps track of whether the chosen destination table has changed, and writes the column mappings
' back when the user saves. Form_Load first checks that the input has columns, then fills the row
' flag list, then calls LoadProperties, which captures the original mappings and an external
' metadata snapshot before it refreshes the grid for _destinationTableName. UpdateColumnMap sets
' _originalColumnMappings to Nothing when the destination differs from the stored name, and
' RefreshDestinationMetadata rebuilds the mappings only when that field is Nothing, so the
' clearing has to happen before the refresh. btnSave_Click validates, saves the mappings with the
' same snapshot, and then hides the form with DialogResult OK.
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Drawing
Imports GarbeNix.Common
Imports Alsing.Windows.Forms

Namespace UpsertDestinationTask.UI
    Partial Public Class UpsertDestinationForm
        Inherits MappedColumnsBaseForm

#Region " Controls "

#End Region

#Region " Declarations "

        ''' <summary>
        ''' ReadOnly, so it is set once when the form is built, and every load, refresh and save
        ''' step here reads or writes this same component.
        ''' </summary>
        Private ReadOnly _metadata As IDTSComponentMetaData100
        ''' <summary>
        ''' Destination schema that RefreshDestinationMetadata hands to
        ''' GetColumnMappingsFromMetaDataTables when the mappings are rebuilt.
        ''' </summary>
        Private _originalDestinationDataTable As DataTable
        ''' <summary>
        ''' Mappings that are bound to the grid and saved. Nothing means the destination changed and
        ''' RefreshDestinationMetadata must rebuild them.
        ''' </summary>
        Private _originalColumnMappings As List(Of ColumnMapping)
        Private _originalUpdateColumnMappings As List(Of ColumnMapping)
        ''' <summary>
        ''' Holds POST_UPDATE_COLUMN as loaded, and stays Nothing when that property has no value.
        ''' </summary>
        Private _originalUpdateColumn As String
        ''' <summary>
        ''' Name compared against the current selection in UpdateColumnMap. In table mode it is the
        ''' saved or selected table name; in variable mode it is the variable's current value.
        ''' </summary>
        Private _destinationTableName As String
        ''' <summary>
        ''' True only while Form_Load runs. The Finally block resets it even when loading fails or
        ''' the form closes early.
        ''' </summary>
        Private _setIdentityOffFromActionInsertUncheck As Boolean
        ''' <summary>
        ''' Set when LoadProperties puts a saved table name into the destination combo.
        ''' </summary>
        Private _cboSelectedValueChanged As Boolean
        ''' <summary>
        ''' Snapshot of the input's external metadata columns, taken before the grid refresh. It
        ''' supplies the identity flags checked in RefreshDestinationMetadata and is passed to
        ''' SaveColumnMappings.
        ''' </summary>
        Private _originalExternalMetadataCopy As List(Of ExternalMetadataColumnCopy)

#End Region

#Region " Properties "

        ''' <summary>
        ''' The setter discards its value, so the getter always returns the same fixed help key.
        ''' </summary>
        Protected Overrides Property HelpLinkURL As String
            Get
                Return "taskfactory-help-upsert"
            End Get
            Set(ByVal value As String)
            End Set
        End Property

#End Region

#Region " Helper Methods "

        ''' <summary>
        ''' Clearing first keeps repeated calls from duplicating items, and the placeholder always
        ''' sits at index 0. Each virtual input column is added unless its type is DT_DATE,
        ''' DT_DBDATE, DT_DBTIME or DT_DBTIMESTAMP. For inputs Id (DT_I4), Flag (DT_STR) and Created
        ''' (DT_DBTIMESTAMP), the list becomes placeholder, Id, Flag.
        ''' </summary>
        Private Sub AddToRowFlagComboBox(ByVal rowFlagComboBox As ComboBox)
            rowFlagComboBox.Items.Clear()
            rowFlagComboBox.Items.Add(SelectRowFlagColumnText)
            For Each column As IDTSVirtualInputColumn100 In _metadata.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection
                If column.DataType <> DataType.DT_DATE AndAlso column.DataType <> DataType.DT_DBDATE _
                    AndAlso column.DataType <> DataType.DT_DBTIME AndAlso column.DataType <> DataType.DT_DBTIMESTAMP Then
                    rowFlagComboBox.Items.Add(column.Name)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Loads the existing dts custom property values into the UI fields when configuring child UI forms.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub LoadProperties()

            Dim customProperty As IDTSCustomProperty100

            ' Add in table selector for existing table
            customProperty = _metadata.CustomPropertyCollection("DESTINATION_TABLE_NAME")
            ' The saved name is added as an item and selected at index 0, so the combo shows it
            ' without loading the table list. The refresh button is enabled only when a name was
            ' saved.
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                _destinationTableName = customProperty.Value.ToString
                cboDestinationTableName.Items.Add(_destinationTableName)
                cboDestinationTableName.SelectedIndex = 0
                _cboSelectedValueChanged = True
                RefreshMetadataButton.Enabled = True
            End If

            ' Get the column mappings.
            _originalColumnMappings = CreateColumnMappingsFromMetadata(_metadata)
            ' Loading the mappings here makes _originalColumnMappings non-Nothing, so a later
            ' RefreshDestinationMetadata reuses them unless UpdateColumnMap clears them first.
            _originalUpdateColumnMappings = CreateUpdateMappingsFromMetadata(_metadata)

            customProperty = _metadata.CustomPropertyCollection("ENABLE_IDENTITY_INSERT")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                chkEnableIdentityInsert.Checked = Convert.ToBoolean(customProperty.Value)
            End If


            customProperty = _metadata.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                ' FindStringExact returns -1 when the saved variable is not among the items, which
                ' leaves nothing selected instead of raising.
                InsertRowCountVariableComboBox.SelectedIndex = InsertRowCountVariableComboBox.FindStringExact(customProperty.Value.ToString)
            End If

            customProperty = _metadata.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                UpdateRowCountVariableComboBox.SelectedIndex = UpdateRowCountVariableComboBox.FindStringExact(customProperty.Value.ToString)
            End If

            customProperty = _metadata.CustomPropertyCollection("ACTION_UPDATE")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then

                UpdateActionCheckbox.Checked = Convert.ToBoolean(customProperty.Value)
            End If

            customProperty = _metadata.CustomPropertyCollection("ACTION_INSERT")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                InsertActionCheckbox.Checked = Convert.ToBoolean(customProperty.Value)
                ' The identity insert option can be used only while the insert action is checked.
                ' When ACTION_INSERT has no value, its Enabled state is left unchanged.
                chkEnableIdentityInsert.Enabled = InsertActionCheckbox.Checked
            End If


            customProperty = _metadata.CustomPropertyCollection("TURN_OFF_INTERNAL_TRANSACTION")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                CommitTransactionCheckbox.Checked = Convert.ToBoolean(customProperty.Value)
            End If

            customProperty = _metadata.CustomPropertyCollection("POST_UPDATE_COLUMN")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                _originalUpdateColumn = customProperty.Value.ToString()
            End If

            ' Convert.ToBoolean turns a Nothing value into False, so an unset flag leaves its box
            ' unchecked without a separate null check.
            UseMergeStatementCheckbox.Checked = Convert.ToBoolean(_metadata.CustomPropertyCollection("Use Merge Statement").Value)

            FailAfterScriptCheckbox.Checked = Convert.ToBoolean(_metadata.CustomPropertyCollection("Fail Component If After Script Throws Exception").Value)
            FailBeforeScriptCheckbox.Checked = Convert.ToBoolean(_metadata.CustomPropertyCollection("Fail Component If Before Script Throws Exception").Value)

            ' A script property that holds no value leaves its box at the default.
            If _metadata.CustomPropertyCollection("Before Script").Value IsNot Nothing Then
                ' The script text is loaded into the syntax box with the same SQL syntax
                ' definition used for the after script and the temp table definition.
                ControlsHelper.LoadSyntaxBox(_metadata.CustomPropertyCollection("Before Script").Value.ToString(), BeforeScriptTextbox, "ZENMEFEN.TaskFactory.SQLServer7_SQL.syn", True, True)
            End If
            If _metadata.CustomPropertyCollection("After Script").Value IsNot Nothing Then
                ControlsHelper.LoadSyntaxBox(_metadata.CustomPropertyCollection("After Script").Value.ToString(), AfterScriptTextBox, "ZENMEFEN.TaskFactory.SQLServer7_SQL.syn", True, True)
            End If

            customProperty = _metadata.CustomPropertyCollection("COMMAND_TIMEOUT")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                ' A missing timeout shows as "0".
                CommandTimeoutTextbox.Text = customProperty.Value.ToString
            Else
                CommandTimeoutTextbox.Text = "0"
            End If

            customProperty = _metadata.CustomPropertyCollection("AccessMode")
            If customProperty IsNot Nothing AndAlso customProperty.Value IsNot Nothing Then
                ' AccessMode is matched against each item's ListItem value, not its display text.
                ' With no match the index is -1 and nothing is selected.
                TableAccessModeCombobox.SelectedIndex = SelectIndexFromListItemValue(TableAccessModeCombobox, customProperty.Value)

            End If

            ' Value 1 selects variable mode and 0 selects table mode, the same coding
            ' UpdateColumnMap uses. Only in variable mode is the saved variable name restored.
            If CInt(CType(TableAccessModeCombobox.SelectedItem, ListItem).Value) = 1 Then

                customProperty = _metadata.CustomPropertyCollection("OpenRowsetVariable")
                If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                    TableVariableCombobox.SelectedIndex = TableVariableCombobox.FindStringExact(customProperty.Value.ToString)
                    ' In variable mode the table name is the variable's current value, so it
                    ' replaces the saved DESTINATION_TABLE_NAME. The grid refresh below and the
                    ' change checks in UpdateColumnMap then compare against this value, not the
                    ' variable's name. A variable that no longer exists keeps the saved name.
                    If TableVariableCombobox.SelectedIndex >= 0 Then
                        _destinationTableName = _variables.Item(customProperty.Value).Value.ToString()
                    End If
                End If
            End If

            ' The snapshot is taken before the grid refresh so it reflects the metadata as saved,
            ' not as it is after the refresh.
            _originalExternalMetadataCopy = GetExternalMetadataCopyFromExternalColumns(_metadata.InputCollection(0).ExternalMetadataColumnCollection)
            RefreshColumnMapDataGrid(_destinationTableName)


            ' The method combos are set after the grid refresh, and they also match by ListItem
            ' value.
            customProperty = _metadata.CustomPropertyCollection("UPDATE_METHOD")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                UpdateMethodComboBox.SelectedIndex = SelectIndexFromListItemValue(UpdateMethodComboBox, customProperty.Value)
            End If

            customProperty = _metadata.CustomPropertyCollection("UPSERT_METHOD")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                UpsertMethodCombobox.SelectedIndex = SelectIndexFromListItemValue(UpsertMethodCombobox, customProperty.Value)
            End If

            customProperty = _metadata.CustomPropertyCollection("ROW_FLAG_COLUMN")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                ' This relies on AddToRowFlagComboBox having run first. A saved column that is
                ' date-typed or no longer in the input is not found and gives index -1.
                RowFlagColumnCombobox.SelectedIndex = RowFlagColumnCombobox.FindStringExact(customProperty.Value.ToString)
            End If

            ' The four row flag values are copied as text only when they hold a value, so unset
            ' ones keep whatever the textboxes already show.
            customProperty = _metadata.CustomPropertyCollection("ROW_FLAG_COLUMN_INSERT_VALUE")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                InsertValueForRowFlagTextbox.Text = customProperty.Value.ToString
            End If

            customProperty = _metadata.CustomPropertyCollection("ROW_FLAG_COLUMN_UPDATE_VALUE")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                UpdateValueForRowFlagTextbox.Text = customProperty.Value.ToString
            End If

            customProperty = _metadata.CustomPropertyCollection("ROW_FLAG_COLUMN_DELETE_VALUE")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                DeleteValueForRowFlagTextbox.Text = customProperty.Value.ToString
            End If

            customProperty = _metadata.CustomPropertyCollection("ROW_FLAG_COLUMN_REJECT_VALUE")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                RejectValueForRowFlagTextbox.Text = customProperty.Value.ToString
            End If

            customProperty = _metadata.CustomPropertyCollection("Use Custom Temp Table")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                UseCustomTempTableCheckbox.Checked = Convert.ToBoolean(customProperty.Value)
            End If

            customProperty = _metadata.CustomPropertyCollection("Custom Temp Table Definition")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                ' The temp table definition gets the same SQL highlighting as the before and after
                ' scripts.
                ControlsHelper.LoadSyntaxBox(customProperty.Value.ToString(), TempTableSyntaxBox, "ZENMEFEN.TaskFactory.SQLServer7_SQL.syn", True, True)
            End If

            customProperty = _metadata.CustomPropertyCollection("Table Hint")
            If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
                TableHintTextbox.Text = customProperty.Value.ToString
            End If

        End Sub

        ''' <summary>
        ''' Linear search that returns the first item whose ListItem value equals the given value,
        ''' or -1 when none does, which as a SelectedIndex leaves the combo unselected. Every item
        ''' must be a ListItem for the cast to succeed.
        ''' </summary>
        Private Shared Function SelectIndexFromListItemValue(ByVal sourceComboBox As ComboBox, ByVal value As Object) As Integer
            For i As Integer = 0 To sourceComboBox.Items.Count - 1
                If CType(sourceComboBox.Items(i), ListItem).Value = value Then
                    Return i
                End If
            Next
            Return -1
        End Function


#End Region

#Region " Events "

        Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

            Try
                _setIdentityOffFromActionInsertUncheck = True
                Dim virtualInputCollection As IDTSVirtualInputColumnCollection100 = _metadata.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection
                ' With no input columns the form closes before anything is loaded. Exit Sub still
                ' runs the Finally block, which resets the flag and hides the loading indicator.
                If virtualInputCollection Is Nothing OrElse virtualInputCollection.Count = 0 Then
                    MessageHandler.ShowMessage("You must add an input with at least one column before using the upsert destination task.", "Add Input", MessageBoxButtons.OK, MessageBoxIcon.Error, Nothing)
                    Me.Close()
                    Exit Sub
                End If

                ' The row flag list must be filled before LoadProperties, because LoadProperties
                ' selects the saved row flag column by its exact text.
                BaseForm.ShowLoading("", "")
                AddToRowFlagComboBox(RowFlagColumnCombobox)
                LoadProperties()
                TreeList1.Dock = DockStyle.Fill
                TaskNameLabel.Text = Resources.UpsertDestinationName
                TaskDescriptionLabel.Text = Resources.UpsertDestinationTaskDescription

                IconPictureBox.Image = CType(Resources.ResourceManager.GetObject("Upsert_small1"), Image)

            Catch ex As Exception

                ' Any failure during loading is shown to the user and the form is closed, so it
                ' never opens half configured.
                Dim DialogResult As DialogResult = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
                Me.Close()

            Finally
                _setIdentityOffFromActionInsertUncheck = False
                BaseForm.HideLoading()
            End Try
        End Sub
#End Region


        ''' <summary>
        ''' Looks up the connection manager by the combo's display text within _connections.
        ''' </summary>
        Private Function GetConnectionManagerForSelectedDestination() As ConnectionManager
            Return GetSelectedConnectionManager(cboDestinationConnectionManager.SelectedItem.ToString, _connections)
        End Function

        ''' <summary>
        ''' Shows the table label and enables the table name, access mode and variable combos. The
        ''' helper call disables the table combo, which is then re-enabled on the next line.
        ''' </summary>
        Private Sub SetNewDestination()
            ClearDestinationTableCombo()
            lblDestinationTableName.Visible = True
            cboDestinationTableName.Enabled = True
            TableAccessModeCombobox.Enabled = True
            TableVariableCombobox.Enabled = True
        End Sub

        ''' <summary>
        ''' Only disables the table combo; its items and selection are left as they are.
        ''' </summary>
        Private Sub ClearDestinationTableCombo()
            cboDestinationTableName.Enabled = False
        End Sub
        Private Sub RefreshDestinationMetadata()

            Try

                ' Mappings are rebuilt only when UpdateColumnMap has cleared them or none were
                ' loaded; otherwise the existing list is bound to the grid unchanged.
                If _originalColumnMappings Is Nothing Then

                    'Use the Metadata to get the column mappings
                    _originalColumnMappings = Me.GetColumnMappingsFromMetaDataTables(_metadata, _originalDestinationDataTable, _originalExternalMetadataCopy)
                    ' If any external column is an identity column, identity insert is turned on.
                    ' The check never turns it off.
                    If _originalExternalMetadataCopy.Where(Function(x) x.IdentityColumn).Select(Function(x) x).Any Then

                        chkEnableIdentityInsert.Checked = True

                    End If

                End If

                'Update the grid with the existing column mappings
                GridControl1.DataSource = _originalColumnMappings

            Catch ex As Exception

                ' A failure leaves the grid and the current mappings as they were and only reports
                ' the message.
                Dim DialogResult As DialogResult = MessageHandler.ShowMessage("Failed to load listview with columns: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

            End Try

        End Sub

        '   Sets the Destination Table Variable to the Selected destination table
        Private Sub SetDestinationTableVariable()
            ' With nothing selected, the previously stored name is kept.
            If cboDestinationTableName.SelectedItem IsNot Nothing Then
                _destinationTableName = cboDestinationTableName.SelectedItem.ToString
            End If
        End Sub

        '   Clears the column mappings when the selected destination table no longer matches the stored table name
        Private Sub UpdateColumnMap()
            ' When no destination name is stored, nothing is compared and the mappings are kept.
            If _destinationTableName IsNot Nothing Then
                ' Table mode example: with "dbo.A" stored, selecting "dbo.B" clears the mappings,
                ' while reselecting "dbo.A" keeps them.
                If CInt(CType(TableAccessModeCombobox.SelectedItem, ListItem).Value) = 0 Then
                    'Check whether the destination changed.  0 = table name, otherwise variable name.
                    If cboDestinationTableName.SelectedItem IsNot Nothing _
                        AndAlso cboDestinationTableName.SelectedItem.ToString <> _destinationTableName Then
                        _originalColumnMappings = Nothing
                    End If
                Else

                    ' Variable mode clears the mappings when the new-variable entry is chosen or
                    ' when the selected variable's current value differs from the stored name. A
                    ' variable holding the stored table name keeps them.
                    If (TableVariableCombobox.SelectedItem IsNot Nothing AndAlso TableVariableCombobox.SelectedItem.ToString = SelectNewVariable) OrElse _
                        (TableVariableCombobox.SelectedItem IsNot Nothing AndAlso _variables.Item((TableVariableCombobox.SelectedItem.ToString)).Value.ToString <> _destinationTableName) Then

                        _originalColumnMappings = Nothing

                    End If

                End If
            End If
        End Sub

        Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
            Try
                ' When validation fails the form stays open and nothing is written to the
                ' metadata.
                If ValidateForSave() = False Then
                    Exit Sub
                End If

                Try
                    ' The same external metadata snapshot taken at load is passed back in, along
                    ' with whether updates are enabled.
                    SaveColumnMappings(_metadata, _originalColumnMappings, _originalExternalMetadataCopy, UpdateActionCheckbox.Checked)
                Catch exceptError As Exception
                    ' An exception with an empty message is not shown, but the form still stays
                    ' open without setting a result.
                    If exceptError.Message.Length > 0 Then
                        Dim DialogResult As DialogResult = MessageHandler.ShowMessage(exceptError.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    End If
                    Exit Sub
                End Try

                ' The result is set before hiding, so a modal caller sees OK. The form is hidden,
                ' not closed.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Hide()

            Catch ex As Exception
                Dim DialogResult As DialogResult = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
            End Try
        End Sub

    End Class
End Namespace
