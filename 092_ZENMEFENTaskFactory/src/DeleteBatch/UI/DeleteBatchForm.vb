Imports ZENMEFEN.TaskFactory.UI
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports ZENMEFEN.TaskFactory.Properties
Imports DevExpress.LookAndFeel
Imports DevExpress.Skins
Imports System.Collections.Generic

Namespace DeleteBatch.UI
Public Class DeleteBatchForm
	Inherits MappedColumnsBaseForm

	Private mConnections As Connections = Nothing
	Private mMetaData As IDTSComponentMetaData100 = Nothing
	Private mDesignTimeComponent As CManagedComponentWrapper = Nothing
	Private mInputMetaDataTable As DataTable = Nothing
	Private mColumnMappings As List(Of ColumnMapping) = Nothing
	Private mServiceProvider As System.IServiceProvider
	'Form state variables and external storage
	Private mTablesNeedRefreshed As Boolean = False
	Private mPreviousSelectedDestinationManager As String = Nothing
	Private mPreviousSelectedDestinationTableName As String = Nothing
	''' <summary>
	''' Copy of the destination table's columns. Nothing means it is read again on the next
	''' LoadColumnMappings.
	''' </summary>
	Private mExternalColumnsCopy As List(Of ExternalMetadataColumnCopy)
	Private mIsLoading As Boolean = False
	Private mListOfAvailableColumns As List(Of ListItem)

	''' <summary>
	''' The setter is empty, so this help key cannot be changed from outside.
	''' </summary>
	Protected Overrides Property HelpLinkURL As String
		Get
			Return "taskfactory-help-deletebatch"
		End Get
		Set(ByVal value As String)
		End Set
	End Property

	''' <summary>
	''' The skin is set before InitializeComponent so the controls are created under it. A failure
	''' here is ignored and the form opens with the default look.
	''' </summary>
	Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider)
		Try
			DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
			DevExpress.Skins.SkinManager.EnableFormSkins()
			DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
		Catch ex As Exception

		End Try
		'
		' This call is required by the Windows Form Designer.
		'
		InitializeComponent()
		Try
			' While this flag is set, both SelectedIndexChanged handlers return early, so filling
			' the combos during construction does not trigger loading or clear the mappings.
			mIsLoading = True
			mConnections = connections
			mMetaData = metaData
			mServiceProvider = serviceProvider

			LoadADOConnectionsList(cboDestinationConnectionManager, mConnections, GetConnectionManagerID("DestinationConnection", mMetaData))

			LoadFormPropertiesAndSetPreviousVariables()
			'
			' Create the design time component
			'
			mDesignTimeComponent = mMetaData.Instantiate
		Catch ex As Exception
			MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
		Finally
			mIsLoading = False
		End Try
	End Sub

	Private Sub LoadFormPropertiesAndSetPreviousVariables()
		'destination table name
		Dim _destinationTableProperty As IDTSCustomProperty100

		_destinationTableProperty = mMetaData.CustomPropertyCollection.Item("DESTINATION_TABLE_NAME")

		If _destinationTableProperty IsNot Nothing AndAlso (Not String.IsNullOrEmpty(_destinationTableProperty.Value.ToString)) Then

			mPreviousSelectedDestinationTableName = _destinationTableProperty.Value.ToString

			' Only the saved table name is listed, so the combo can show it without a server call.
			' The flag below makes the first click load the full table list.
			cboDestinationTableName.Items.Add(mPreviousSelectedDestinationTableName)
			cboDestinationTableName.SelectedIndex = 0

			mTablesNeedRefreshed = True
			RefreshMetadataButton.Enabled = True
		End If

		' The saved mappings are loaded before LoadColumnMappings runs. CreateColumnMappings only
		' builds a list when mColumnMappings is Nothing, so these mappings are kept.
		mColumnMappings = CreateColumnMappingsFromMetadata(mMetaData)

		'get destination columns
		mExternalColumnsCopy = GetExternalMetadataCopyFromExternalColumns(mMetaData.InputCollection.Item(0).ExternalMetadataColumnCollection)


		'
		' Load form properties from metadata
		'

		'command timeout
		Dim commandTimeOutProperty As IDTSCustomProperty100

		commandTimeOutProperty = mMetaData.CustomPropertyCollection.Item("COMMAND_TIMEOUT")

		If commandTimeOutProperty IsNot Nothing AndAlso (commandTimeOutProperty.Value IsNot Nothing) Then
			CommandTimeoutTextbox.Text = commandTimeOutProperty.Value.ToString
		Else
			' A missing timeout property is shown as 0, which the label defines as infinite.
			CommandTimeoutTextbox.Text = "0"
		End If
		'set the commit transaction checkbox
		Dim commitTransactionProperty As IDTSCustomProperty100

		commitTransactionProperty = mMetaData.CustomPropertyCollection.Item("TURN_OFF_INTERNAL_TRANSACTION")

		If commitTransactionProperty IsNot Nothing AndAlso (commitTransactionProperty.Value IsNot Nothing) Then
			CommitTransactionCheckbox.Checked = Convert.ToBoolean(commitTransactionProperty.Value)
		End If

		LoadColumnMappings()
	End Sub

	Private Sub DeleteBatchForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'
		' Check to see if the component has any inputs connected to it, if not, don't let the developer use the task
		'
		Try
			Dim inputCollection As IDTSVirtualInputColumnCollection100 = mMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection

			If inputCollection Is Nothing OrElse inputCollection.Count = 0 Then
				MessageHandler.ShowMessage("You must add an input with at least one column before using the delete batch transform.", "Add Input", MessageBoxButtons.OK, MessageBoxIcon.Error, Nothing)
				Me.Close()
			End If

			TaskNameLabel.Text = "Batch Delete Transform"
			TaskDescriptionLabel.Text = "Configure the properties below to run a batch delete"
			IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("DeleteBatch_small"), System.Drawing.Image)
		Catch ex As Exception
			MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
			Me.Close()
		End Try
	End Sub

	Private Overloads Function GetSelectedConnectionManager() As ConnectionManager
		Return GetSelectedConnectionManager(cboDestinationConnectionManager.SelectedItem.ToString(), mConnections)
	End Function

	Private Sub ChangeFormToShowDestinationOptions()
		ResetOptionalControlToNotVisible()
		lblDestinationTableName.Visible = True
		cboDestinationTableName.Visible = True
	End Sub

	Private Sub ResetOptionalControlToNotVisible()
		lblDestinationTableName.Visible = False
		cboDestinationTableName.Visible = False
	End Sub

	Private Sub CreateColumnMappings()
		' build the column mappings from the metadata tables
		Try
			If mColumnMappings Is Nothing Then
				mColumnMappings = GetColumnMappingsFromMetaDataTables(mMetaData, mInputMetaDataTable, mExternalColumnsCopy)
			End If
		Catch ex As Exception
			MessageHandler.ShowMessage("Failed to load listview with columns: " + ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
		End Try
	End Sub

	Private Sub SetPreviouslySelectedProperties()
		If cboDestinationTableName.SelectedItem IsNot Nothing Then
			mPreviousSelectedDestinationTableName = cboDestinationTableName.SelectedItem.ToString
		End If
		If cboDestinationConnectionManager.SelectedItem IsNot Nothing Then
			mPreviousSelectedDestinationManager = cboDestinationConnectionManager.SelectedItem.ToString
		End If
	End Sub

	Private Sub ClearPreviousColumnMappingsIfFormValuesChanged()
		'clear previous string variables if the form values have changed

		'if the connection manager changed, we have to start all over
		If (mPreviousSelectedDestinationManager IsNot Nothing) AndAlso (cboDestinationConnectionManager.SelectedItem IsNot Nothing) Then
			' Changing the connection discards the mappings, so the next LoadColumnMappings
			' rebuilds them from the new metadata.
			If cboDestinationConnectionManager.SelectedItem.ToString <> mPreviousSelectedDestinationManager Then
				mColumnMappings = Nothing
			End If
		End If

		'if the select table name changed, we also have to start all over
		If (mPreviousSelectedDestinationTableName IsNot Nothing) AndAlso (cboDestinationTableName.SelectedItem IsNot Nothing) Then
			' Changing the table discards the mappings for the same reason.
			If cboDestinationTableName.SelectedItem.ToString <> mPreviousSelectedDestinationTableName Then
				mColumnMappings = Nothing
			End If
		End If
	End Sub

	Private Function SaveColumnMappings(ByVal metaData As IDTSComponentMetaData100, ByVal currentMappings As List(Of ColumnMapping), ByVal destinationMetaDataTAble As List(Of ExternalMetadataColumnCopy)) As List(Of ColumnMapping)
		' Every input column loses its external link before remapping, so a column that is not
		' remapped in this save keeps no stale destination.
		For Each col As IDTSInputColumn100 In mMetaData.InputCollection(0).InputColumnCollection
			col.ExternalMetadataColumnID = 0
		Next

		RemovePropertiesFromInputColumns(metaData)

		Dim result As New List(Of ColumnMapping)
		Dim usedInputs As New ArrayList
		Dim keyColumnExists As Boolean = False

		'
		' If there are mappings that can be saved, then loop through them and set up the component
		'
		If currentMappings IsNot Nothing Then
			Dim metaDataInput As IDTSInput100 = mMetaData.InputCollection(0)
			Dim virtualInput As IDTSVirtualInput100 = metaDataInput.GetVirtualInput()

			For Each column As ColumnMapping In currentMappings
				' Destination columns are matched by name; a mapping whose destination is not in
				' the copied table columns is skipped and left out of the result.
				Dim externalMetadataColumn = (From a In destinationMetaDataTAble Where a.Name = column.DestinationColumn Select a).FirstOrDefault

				If externalMetadataColumn IsNot Nothing Then

					column.IsDestinationIdentity = externalMetadataColumn.IsIdentity

					'
					' Add the column to the collection of mappings
					'
					result.Add(column)

					'find the external metadata column so we can update it
					Dim externalMetadataColumnIs As IDTSExternalMetadataColumn100

					' The indexer throws when no external column has this name, so the catch
					' creates one with the type, length, precision, scale and code page of the
					' copied column.
					Try
						externalMetadataColumnIs = metaDataInput.ExternalMetadataColumnCollection(column.DestinationColumn)
					Catch ex As Exception
						externalMetadataColumnIs = metaDataInput.ExternalMetadataColumnCollection.New
						externalMetadataColumnIs.Name = column.DestinationColumn
						externalMetadataColumnIs.DataType = externalMetadataColumn.DataType
						externalMetadataColumnIs.Length = externalMetadataColumn.Length
						externalMetadataColumnIs.Precision = externalMetadataColumn.Precision
						externalMetadataColumnIs.Scale = externalMetadataColumn.Scale
						externalMetadataColumnIs.CodePage = externalMetadataColumn.CodePage
					End Try

					'we have an external metadata table column and an input column to map it to
					If (Not String.IsNullOrEmpty(column.InputColumnID)) Then
						' An input lineage ID may appear only once; a second mapping of the same
						' input column aborts the save with an exception.
						If Not usedInputs.Contains(column.InputColumnID) Then
							'
							' Get virtual input column using lineage and set usage type
							'
							Dim virtualInputColumn As IDTSVirtualInputColumn100 = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(Convert.ToInt32(column.InputColumnID))
							' InputColumnID holds the lineage ID as text, so a non-numeric value
							' makes Convert.ToInt32 throw. SetUsageType returns the input column
							' that is then linked and tagged.
							Dim metadatInputColumn As IDTSInputColumn100 = CType(mDesignTimeComponent, IDTSDesigntimeComponent100).SetUsageType(metaDataInput.ID, virtualInput, virtualInputColumn.LineageID, DTSUsageType.UT_READONLY)
							metadatInputColumn.ExternalMetadataColumnID = externalMetadataColumnIs.ID
							AddOrUpdateMappingProperty(column.DestinationColumn, metadatInputColumn)

							AddOrUpdateColumnProperty(column.IsKey, metadatInputColumn, "IsKeyColumn", "Is Column A Key Column")
							AddOrUpdateColumnProperty(column.IsDestinationIdentity, metadatInputColumn, "IsIdentityColumn", "Is Column An Identity Column")

							usedInputs.Add(column.InputColumnID)
							If column.IsKey Then
								keyColumnExists = True
							End If
						Else
							Throw New Exception("The input column '" + column.InputColumn + "' is mapped to more than one destination column.")
						End If
					Else
						'we dont have an input column - see if we need to make sure that we dont mark a key column as ignore
						If column.IsKey Then
							' A key row must have an input column, since the delete needs a value
							' for every key.
							Throw New Exception("The selected key column '" + column.DestinationColumn + "' cannot have its destination set to <ignore>")
						End If

						If (Not String.IsNullOrEmpty(column.InputColumnID)) Then
							Try
								Dim inputColumn As IDTSInputColumn100 = metaDataInput.InputColumnCollection.GetInputColumnByLineageID(Convert.ToInt32(column.InputColumnID))
								' If map no longer exists then clean up property
								If inputColumn IsNot Nothing Then
									RemoveMappingPropertyIfExists(inputColumn)  ' remove old mapping name property if exists
								End If
							Catch
							End Try
						End If
					End If
				End If
			Next
			'
			' Remove any columns that are no longer in use
			'
			RemoveMappedInputColumnsNotInUse(virtualInput, metaDataInput)
			If Not keyColumnExists Then
				Throw New Exception("The mappings do not have a key selected for the destination table. A key must be selected.")
			End If
			If usedInputs.Count > 0 Then
				Return result
			Else
				Throw New Exception("You must map at least one column before saving.")
			End If
		Else
			Throw New Exception("The mappings need to be set before saving.")
		End If
	End Function

	Private Sub RemoveMappedInputColumnsNotInUse(ByVal virtualInput As IDTSVirtualInput100, ByVal input As IDTSInput100)
		Try
			Dim inputColIDsForDeletion As New List(Of Integer)

			' The IDs are collected first and switched in a second loop because setting a column
			' to UT_IGNORED removes it from InputColumnCollection, which must not change during
			' the For Each.
			For Each col As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In input.InputColumnCollection
				Dim destinationColumnProperty = SharedMethods.GetCustomPropertyInCollection(col.CustomPropertyCollection, "DestinationColumn")
				If destinationColumnProperty Is Nothing Then
					' Is not being used anymore for mapping
					inputColIDsForDeletion.Add(col.LineageID)
				End If
			Next

			For Each id As Integer In inputColIDsForDeletion
				Try
					Dim virtualCol = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(id)
					CType(mDesignTimeComponent, IDTSDesigntimeComponent100).SetUsageType(input.ID, virtualInput, virtualCol.LineageID, DTSUsageType.UT_IGNORED)
				Catch
					' A column that cannot be set to ignored is skipped; the rest are still removed.
				End Try
			Next id

		Catch ex As Exception
		End Try
	End Sub


	''' <summary>
	''' Properties are saved before mappings. DialogResult is set only when both succeed; an
	''' exception keeps the dialog open and shows the message.
	''' </summary>
	Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
		Try
			'set the properties
			If SaveFormProperties() = False Then
				Return
			End If

			'set the column mappings
			SaveColumnMappings(mMetaData, mColumnMappings, mExternalColumnsCopy)

			Me.DialogResult = Windows.Forms.DialogResult.OK
			Me.Hide()
		Catch ex As Exception
			MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
		End Try
	End Sub

	Private Function SaveFormProperties() As Boolean

		'Test that the destination connection manager has been set
		If cboDestinationConnectionManager.SelectedItem Is Nothing OrElse cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager Then
			MessageHandler.ShowMessage("You must select a connection manager before saving", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
			Return False
		End If

		'destination connection manager
		If cboDestinationConnectionManager.SelectedItem IsNot Nothing Then
			mMetaData.RuntimeConnectionCollection.Item("DestinationConnection").ConnectionManager = DtsConvert.GetExtendedInterface(mConnections(cboDestinationConnectionManager.SelectedItem.ToString))
			mMetaData.RuntimeConnectionCollection.Item("DestinationConnection").ConnectionManagerID = mConnections(cboDestinationConnectionManager.SelectedItem.ToString).ID
		End If

		'destination table name
		If cboDestinationTableName.SelectedItem IsNot Nothing Then
			CType(mDesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("DESTINATION_TABLE_NAME", cboDestinationTableName.SelectedItem.ToString)
		End If

		'command timeout
		If CommandTimeoutTextbox.Text.Length > 0 Then
			CType(mDesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("COMMAND_TIMEOUT", CommandTimeoutTextbox.Text)
		Else
			CType(mDesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("COMMAND_TIMEOUT", 0)
		End If
		' When the box is checked, the internal transaction is turned off, whatever the control
		' name says.
		CType(mDesignTimeComponent, IDTSDesigntimeComponent100).SetComponentProperty("TURN_OFF_INTERNAL_TRANSACTION", CommitTransactionCheckbox.Checked)

		Return True
	End Function

	Private Sub LoadColumnMappings()
		'	load the column mappings based on the selected destination table name and server

		If (cboDestinationConnectionManager.SelectedItem IsNot Nothing) AndAlso (cboDestinationConnectionManager.SelectedItem.ToString.Length > 0) AndAlso (cboDestinationTableName.SelectedItem IsNot Nothing) Then
			'if we changed the connection managers, then clear our string variables
			ClearPreviousColumnMappingsIfFormValuesChanged()
			' This runs after the comparison above because it overwrites the previous table name
			' that the comparison reads.
			SetPreviouslySelectedProperties()

			'load up the input columns
			mListOfAvailableColumns = GetListOfVirtualColumns(mMetaData)
			LoadVirtualColumnsIntoLookupEdit(mListOfAvailableColumns, InputColumnsLookupEdit)


			If cboDestinationTableName.SelectedItem IsNot Nothing AndAlso (cboDestinationTableName.SelectedItem.ToString.Length > 0) Then
				Dim destinationTableName As String = SharedMethods.FixTableName(cboDestinationTableName.SelectedItem.ToString)
				'get the destination metadata columns if they have not been loaded yet
				If mExternalColumnsCopy Is Nothing Then
					mExternalColumnsCopy = GetDestinationSchemaTableColumns(destinationTableName, cboDestinationConnectionManager.SelectedItem.ToString, mConnections)
				End If
				'get the input schema table from the data flow metadata
				mInputMetaDataTable = GetInputSchemaTable(mMetaData)

				'create the column mapping list while keeping the mapping list passed in
				CreateColumnMappings()
				' The grid binds the same list object, so edits in the grid change the
				' ColumnMapping objects that btnSave_Click passes to SaveColumnMappings.
				GridControl1.DataSource = mColumnMappings

			Else
				MessageHandler.ShowMessage("You must select a table from the 'Destination Table' list", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
			End If
		End If
	End Sub

	Private Sub cboDestinationTableName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDestinationTableName.SelectedIndexChanged

		Try
			If mIsLoading Then
				Exit Sub
			End If

			'reset the columns for the new table
			mExternalColumnsCopy = Nothing

			LoadColumnMappings()

			'enable refresh button
			RefreshMetadataButton.Enabled = True
		Catch ex As Exception
			MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
		End Try
	End Sub

	Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancelNew.Click
		Me.DialogResult = Windows.Forms.DialogResult.Cancel
		Me.Hide()
	End Sub

	Private Sub ClearForm()
		ResetOptionalControlToNotVisible()
	End Sub

	Private Sub cboDestinationConnectionManager_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDestinationConnectionManager.SelectedIndexChanged
		Try
			If mIsLoading Then Exit Sub

			If cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager Then
				ClearForm()
				Exit Sub
			End If

			Const C_CREATENEWADONET As String = "<Create New ADO.net Connection>"

			'
			' Check if the user wants to add a new connection manager
			'
			If (cboDestinationConnectionManager.SelectedItem.ToString = C_CREATENEWADONET) Then
				Dim connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)

				If connectionService IsNot Nothing Then
					Dim cmList As ArrayList = connectionService.CreateConnection("ADO.NET:SQL")

					If cmList IsNot Nothing AndAlso cmList.Count > 0 Then
						Dim _connectionManager As ConnectionManager = TryCast(cmList(0), ConnectionManager)
						If _connectionManager IsNot Nothing Then
							' A connection created in the dialog is accepted only if its creation
							' name is ADO.NET:SQL; otherwise the list is reloaded with no
							' selection.
							If (_connectionManager.CreationName.Contains("ADO.NET:SQL")) Then
								LoadADOConnectionsList(cboDestinationConnectionManager, mConnections, _connectionManager.ID)
							Else
								MessageHandler.ShowMessage("You must select an ADO.NET that is a SQL Server Database", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
								LoadADOConnectionsList(cboDestinationConnectionManager, mConnections, String.Empty)
							End If
						Else
							LoadADOConnectionsList(cboDestinationConnectionManager, mConnections, String.Empty)
						End If
					Else
						cboDestinationConnectionManager.SelectedIndex = 0
					End If

					Exit Sub
				End If
			End If

			If GetSelectedConnectionManager() IsNot Nothing Then
				mTablesNeedRefreshed = True
				ChangeFormToShowDestinationOptions()
				MappingsGroup.Enabled = True
			End If
		Catch ex As Exception
			MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
		End Try
	End Sub

	Private Sub CommandTimeoutTextbox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles CommandTimeoutTextbox.Validating
		' check that the string is only numbers
		Dim number As Integer = 0
		' TryParse fails on empty text and on values above Int32.MaxValue, for example
		' "3000000000". Cancelling the event keeps focus in the box.
		Dim isNumeric As Boolean = Integer.TryParse(CommandTimeoutTextbox.Text, number)

		If Not isNumeric Then
			e.Cancel = True
			Return
		End If

		If number < 0 Then
			e.Cancel = True
		End If

	End Sub

	Private Sub GridView1_RowStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs) Handles GridView1.RowStyle
		Dim View As GridView = CType(sender, GridView)

		' Negative row handles belong to rows that are not data rows and have no ColumnMapping
		' behind them.
		If e.RowHandle >= 0 Then

			Dim completePackage As ColumnMapping = CType(View.GetRow(e.RowHandle), ColumnMapping)
			If completePackage.IsKey Then
				' Key rows are shown in green so the keys used for the delete stand out.
				e.Appearance.BackColor = Color.LightGreen
			Else
				e.Appearance.BackColor = Color.White
			End If
		End If
	End Sub

	Private Sub cboDestinationTableName_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cboDestinationTableName.Click
		Try
			If cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager Then Exit Sub

			If IsPackageInOfflineMode(GetSelectedConnectionManager()) Then
				MessageHandler.ShowMessage("Package is in offline mode. Cannot retrieve list of tables.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
				Exit Sub
			End If

			' The table list is loaded on demand: on the first click, after the saved name was the
			' only entry, or after the connection changed.
			If cboDestinationTableName.Items.Count = 0 OrElse mTablesNeedRefreshed Then
				mTablesNeedRefreshed = False

				'
				' Destination tables
				'
				LoadTablesFromConnectionManagerIntoCombobox(GetSelectedConnectionManager(), cboDestinationTableName, False)

				'
				' Try to select the previously selected item
				'
				If (Not String.IsNullOrEmpty(mPreviousSelectedDestinationTableName)) Then
					' FindStringExact returns -1 when the old table is gone, which leaves nothing
					' selected.
					cboDestinationTableName.SelectedIndex = cboDestinationTableName.FindStringExact(mPreviousSelectedDestinationTableName)
				End If

			End If
		Catch ex As Exception
			MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
		End Try
	End Sub

	Private Sub RefreshMetadataButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles RefreshMetadataButton.Click
		'refresh the source table
		'this button click event is actually pretty simple to manage
		'but, because IDTSComponentMetadata doesn't offer all that MUCH built in support
		'we have to do a bunch of junk here
		Try
			Dim destinationTableName As String = String.Empty

			If IsPackageInOfflineMode(GetSelectedConnectionManager()) Then
				MessageHandler.ShowMessage("Package is in offline mode. Cannot retrieve list of tables.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
				Exit Sub
			End If

			' Loading is shown before the checks that exit early; the Finally block hides it on
			' every path.
			ShowLoading("", "Refreshing Metadata...")

			If cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager Then
				MessageHandler.ShowMessage("Please select a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
				Exit Sub
			End If

			If cboDestinationTableName.SelectedItem Is Nothing Then
				MessageHandler.ShowMessage("Please choose a destination table first", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
				Exit Sub
			Else
				destinationTableName = cboDestinationTableName.SelectedItem.ToString
			End If

			'set the destination connection manager and update the properties
			SaveConnectionManager(GetSelectedConnectionManager(), "DestinationConnection", mMetaData)
			' The table name is written before ReinitializeMetaData so the component reads the new
			' table.
			mMetaData.CustomPropertyCollection.Item("DESTINATION_TABLE_NAME").Value = destinationTableName

			'refresh the metadata
			CType(mDesignTimeComponent, IDTSDesigntimeComponent100).AcquireConnections(Nothing)
			Try
				CType(mDesignTimeComponent, IDTSDesigntimeComponent100).ReinitializeMetaData()
			Finally
				CType(mDesignTimeComponent, IDTSDesigntimeComponent100).ReleaseConnections()
			End Try


			'reset the input column dropdown cells
			InputColumnsLookupEdit.DataSource = Nothing

			'refresh the column mapping with text values
			mExternalColumnsCopy = GetDestinationSchemaTableColumns(destinationTableName, cboDestinationConnectionManager.SelectedItem.ToString, mConnections)
			' Existing mappings are passed in so that user choices carry over onto the refreshed
			' columns.
			mColumnMappings = RefreshColumnMappingsFromMetadata(mMetaData, mColumnMappings, mExternalColumnsCopy)
			LoadColumnMappings()

		Catch ex As Exception
			MessageHandler.ShowMessage(String.Format("Could not refresh metadata. Error was: {0}", ex.Message), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
		Finally
			HideLoading()
		End Try
	End Sub


	Private Sub InputColumnsLookupEdit_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles InputColumnsLookupEdit.Enter
		Try
			'this is called when we click on one of the input column autocomplete values.
			'We need to populate it with all input columns when it gets clicked on in the autocomplete
			'that are not already selected. Hence, we need to grab all of the input columns and remove the 
			'ones that are already mapped.

			'Get the editor whose dropdown values need to be recalculated
			Dim _currentEditor As DevExpress.XtraEditors.LookUpEdit = CType(sender, DevExpress.XtraEditors.LookUpEdit)
			Dim _currentlySelectedInputColumnListItem As ListItem = Nothing

			'get the current value of the dropdown cell
			If Not String.IsNullOrEmpty(_currentEditor.Text) AndAlso _currentEditor.Text <> "<ignore>" Then
				' The key is read back from the display text because the editor's list is rebuilt
				' below, and only the text is known at this point.
				_currentlySelectedInputColumnListItem = New ListItem(_currentEditor.Text, _currentEditor.Properties.GetKeyValueByDisplayText((_currentEditor.Text)))
			End If

			'Get the mapping list
			Dim _mapList As List(Of ColumnMapping) = CType(GridControl1.DataSource, List(Of ColumnMapping))
			' ToList copies the list, so removing already-mapped columns leaves the full list
			' intact for the next cell.
			Dim _calculatedAvailableinputColumnsListItems As List(Of ListItem) = mListOfAvailableColumns.ToList

			For Each _map In _mapList
				If Not String.IsNullOrEmpty(_map.InputColumnID) Then
					' List values are compared as strings because InputColumnID is stored as text.
					Dim _inputColumnListItem As ListItem = _calculatedAvailableinputColumnsListItems.FirstOrDefault(Function(item) item.Value.ToString = _map.InputColumnID)

					If _inputColumnListItem IsNot Nothing Then
						_calculatedAvailableinputColumnsListItems.Remove(_inputColumnListItem)
					End If
				End If
			Next

			' The cell's own column is added back so its current value stays valid and visible in
			' its dropdown. For example, with 5 inputs and 3 mapped including this cell, 3 are
			' removed and 1 is re-added, so 3 show below <ignore>.
			If _currentlySelectedInputColumnListItem IsNot Nothing Then
				_calculatedAvailableinputColumnsListItems.Add(_currentlySelectedInputColumnListItem)
			End If

			ReloadInputColumnsComboBox(_currentEditor, _calculatedAvailableinputColumnsListItems)
		Catch

		End Try
	End Sub


	Protected Sub ReloadInputColumnsComboBox(ByVal currentEditor As LookUpEdit, ByVal columns As List(Of ListItem))
		' The data source and columns are cleared first because this runs on every Enter;
		' otherwise the lookup columns would be added again each time.
		currentEditor.Properties.DataSource = Nothing
		currentEditor.Properties.Columns.Clear()

		Dim _columnsForAutodComplete As New List(Of ListItem)
		_columnsForAutodComplete.AddRange(columns.ToArray)
		'Sort the columns
		_columnsForAutodComplete.Sort(Function(x, y) String.Compare(x.Text, y.Text))

		'We need a text empty one at the top
		_columnsForAutodComplete.Insert(0, New ListItem With {.Value = String.Empty, .Text = "<ignore>"})

		Dim repo As RepositoryItemLookUpEdit = currentEditor.Properties
		repo.Columns.Add(New LookUpColumnInfo("Value"))
		repo.Columns(0).Visible = False
		repo.Columns.Add(New LookUpColumnInfo("Text"))
		repo.Columns(1).Caption = "Input Columns"
		repo.DisplayMember = "Text"
		repo.ValueMember = "Value"


		repo.DataSource = _columnsForAutodComplete
	End Sub

End Class
End Namespace
