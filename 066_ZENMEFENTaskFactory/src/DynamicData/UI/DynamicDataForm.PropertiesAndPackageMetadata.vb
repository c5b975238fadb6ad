#Region "Imports"

Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports DevExpress.XtraEditors.Repository
Imports Microsoft.DataTransformationServices.Controls
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.IntegrationServices.Graph
Imports Microsoft.SqlServer.Management.IntegrationServices
Imports ZENMEFEN.TaskFactory.DataFlowUtility
Imports ZENMEFEN.TaskFactory.Enums

#End Region
Namespace DynamicData.UI
Partial Public Class DynamicDataForm
	Inherits ZENMEFEN.TaskFactory.BaseForm

	Private _packageDotx As Package
	Private _myPackagePath As String
	Private _allConnectionManagers As Connections
	Private _compMetadata As IDTSComponentMetaData100
	Private _compMetadataInput As IDTSInput100
	Private _externalColumnBoundToCompMetaData As List(Of ExternalColumnMapping)
	Private _allActiveConnectionsLoaded As Boolean

	''' <summary>
	''' Restores the saved settings in dependency order. The location must be set before the package
	''' loads, because the loader reads it. The data flow task needs the loaded package. Variable,
	''' connection and output mappings are read only when a package path was saved.
	''' </summary>
	Private Sub LoadEditorFromComponentProperties()
		Dim prop As IDTSCustomProperty100
		prop = SharedMethods.GetCustomPropertyInCollection(_compMetadata.CustomPropertyCollection, "PackageLocation")
		If prop IsNot Nothing AndAlso prop.Value.ToString.Length > 0 Then
			PackageLocationComboBox.EditValue = CType(prop.Value, SSISStorageLocation)
		End If


		prop = SharedMethods.GetCustomPropertyInCollection(_compMetadata.CustomPropertyCollection, "DataFlowNuggetPackage")
		If prop IsNot Nothing AndAlso prop.Value.ToString.Length > 0 Then
			PackagePathTextbox.Text = prop.Value.ToString()
			_myPackagePath = PackagePathTextbox.Text


			prop = SharedMethods.GetCustomPropertyInCollection(_compMetadata.CustomPropertyCollection, "DataFlowNuggetPackagePassword")
			If prop IsNot Nothing AndAlso prop.Value.ToString.Length > 0 Then
				Me.PasswordTextbox.Text = prop.Value.ToString()
			End If
			LoadPackagesMetadataIntoTreeView(True)


			prop = SharedMethods.GetCustomPropertyInCollection(_compMetadata.CustomPropertyCollection, "DataFlowTaskID")

			' If the package failed to load, _packageDotx is Nothing, so no data flow task, inputs
			' or grids are restored.
			If prop IsNot Nothing AndAlso prop.Value.ToString.Length > 0 AndAlso _packageDotx IsNot Nothing Then
				LoadDataFlowTasksForAPackageIntoUI(_packageDotx.Executables, prop.Value.ToString())
				UpdateCompMetadataInputs(prop.Value.ToString())
				_externalColumnBoundToCompMetaData = GetExternalColumnsFromCustomProps(prop.Value.ToString())

				LoadGrids()
			End If


			prop = SharedMethods.GetCustomPropertyInCollection(_compMetadata.CustomPropertyCollection, "VariableMappings")
			If prop IsNot Nothing AndAlso prop.Value.ToString.Length > 0 Then
				Try
					Dim variableListFromCustomProp As List(Of SimpleMapping) = SharedMethods.DeserializeListObject(Of SimpleMapping)(prop.Value.ToString())
					' The package variables are loaded before the saved mappings are bound, so the
					' grid has targets to match against. A bad stored value only shows a message
					' and the rest of loading continues.
					LoadPackageVariables(False)
					CreateVariableMappingInGridV2(variableListFromCustomProp, True)
				Catch ex As Exception
					Dim dr As DialogResult = MessageHandler.ShowMessage("Could not load variable mappings. Error was: " + ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)

				End Try

			End If


			prop = SharedMethods.GetCustomPropertyInCollection(_compMetadata.CustomPropertyCollection, "ConnectionManagerMappings")
			If prop IsNot Nothing AndAlso prop.Value.ToString.Length > 0 Then
				Try
					Dim connMngrList As List(Of SimpleMapping) = SharedMethods.DeserializeListObject(Of SimpleMapping)(prop.Value.ToString())
					LoadAllConnectionManagers(False)
					BindConnectionManagersToGridV2(connMngrList, True)
				Catch ex As Exception
					Dim dr As DialogResult = MessageHandler.ShowMessage("Could not load connection manager mappings. Error was: " + ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
				End Try
			End If


			Dim outputMapping As New List(Of SimpleMapping)
			' Rebuilds the output mapping from the component itself. SourceObject is the
			' OutputColumnName property and TargetObject is the current column name. Columns
			' without that property are left out.
			For Each column As IDTSOutputColumn100 In _compMetadata.OutputCollection(0).OutputColumnCollection
				Dim p As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(column.CustomPropertyCollection, "OutputColumnName")

				If p IsNot Nothing AndAlso p.Value.ToString.Length > 0 Then
					Dim map As New SimpleMapping()
					map.SourceObject = p.Value.ToString
					map.TargetObject = column.Name
					outputMapping.Add(map)
				End If
			Next
			LoadOutputGrid(outputMapping, True)
		End If

	End Sub

	''' <summary>
	''' Value exists or it should be ignored in the mapping
	''' </summary>
	Private Function ContainsOutputColumnName(ByVal output As IDTSOutput100, ByVal outputColumnName As String) As Boolean
		' The name match ignores case, so "Amount" and "AMOUNT" count as the same column.
		For Each col As IDTSOutputColumn100 In output.OutputColumnCollection
			If String.Compare(col.Name, outputColumnName, True) = 0 Then Return True
		Next
		Return False
	End Function

	''' <summary>
	''' Not all column names from CompMetaData match those as defined by the ExternalMetaData
	''' This checks for Redirect Error column AND for any other columns that might have been added
	''' directly within CompMetaData without being aware of how the external metadata was organized.
	''' </summary>
	''' <remarks></remarks>
	Private Sub EnsureOutputExtraColumnsCreated()
		' Brings output 0 in line with the output grid: it renames matched columns, creates
		' missing ones and removes columns that no mapping targets.
		Dim outputColumns As List(Of SimpleMapping)
		outputColumns = CType(OutputGridControl.DataSource, List(Of SimpleMapping))
		Dim output As IDTSOutput100 = _compMetadata.OutputCollection(0)

		'Native components might not have a prepopulated output so let's ensure it gets ALL
		If output.SynchronousInputID = 0 Then
			output.OutputColumnCollection.RemoveAll()
			For Each col As IDTSVirtualInputColumn100 In _compMetadataInput.GetVirtualInput().VirtualInputColumnCollection
				If Not ContainsOutputColumnName(output, col.Name) Then
					Dim outputCol As IDTSOutputColumn100 = output.OutputColumnCollection.New()
					outputCol.Name = col.Name
					outputCol.SetDataTypeProperties(col.DataType, col.Length, col.Precision, col.Scale, col.CodePage)
					Dim p As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(outputCol.CustomPropertyCollection, "OutputColumnName", "", col.Name, "", True, False)
				End If
			Next
		End If

		Dim createdColumns As Dictionary(Of SimpleMapping, IDTSVirtualInputColumn100) = New Dictionary(Of SimpleMapping, IDTSVirtualInputColumn100)
		Dim removedColumns As List(Of Integer) = New List(Of Integer)

		For Each simple As SimpleMapping In outputColumns
			Dim columnExists As Boolean = False

			For Each ec As IDTSOutputColumn100 In output.OutputColumnCollection
				Dim p As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(ec.CustomPropertyCollection, "OutputColumnName")

				' Columns are matched by the stored source name, not by their display name. This
				' lets a renamed target still be found.
				If p IsNot Nothing AndAlso p.Value.ToString() = simple.SourceObject Then
					columnExists = True

					'We actually need to update the output column name.
					If ec.Name <> simple.TargetObject Then
						ec.Name = simple.TargetObject
					End If

					'Must continue to the next SimpleMapping
					Exit For
				End If
			Next

			'What if column exists on external metadata but not input metadata, let's ensure it gets created
			If Not columnExists Then
				' The virtual input column is looked up by source name so the new output column
				' gets the same type, length, precision, scale and code page.
				Dim icol As IDTSVirtualInputColumn100 = _compMetadataInput.GetVirtualInput().VirtualInputColumnCollection.GetVirtualInputColumnByName("", simple.SourceObject)

				Dim outputCol As IDTSOutputColumn100 = output.OutputColumnCollection.New()
				outputCol.Name = simple.TargetObject
				outputCol.SetDataTypeProperties(icol.DataType, icol.Length, icol.Precision, icol.Scale, icol.CodePage)
				Dim p As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(outputCol.CustomPropertyCollection, "OutputColumnName", "", simple.SourceObject, "", True, False)

			End If
		Next

		For Each kvp As KeyValuePair(Of SimpleMapping, IDTSVirtualInputColumn100) In createdColumns
		Next


		'Determine if any columns exists on the input metadata that blindly do not exist in the mapping
		'For example, the column might have been added on a native component without us having knowledge previously of that structure
		For Each ec As IDTSOutputColumn100 In output.OutputColumnCollection
			' Removal matches target names without regard to case. For example, a mapping target
			' "total" keeps an output column named "Total".
			Dim exists As Boolean = False
			For Each simple As SimpleMapping In outputColumns
				If String.Compare(simple.TargetObject, ec.Name, True) = 0 Then
					exists = True
				End If
			Next

			If Not exists Then
				removedColumns.Add(ec.ID)
			End If
		Next

		' IDs are collected first and removed after the loop, so the collection is not changed
		' while it is being enumerated.
		For Each colId As Integer In removedColumns
			output.OutputColumnCollection.RemoveObjectByID(colId)
		Next

	End Sub

	''' <summary>
	''' Validate the form before closing
	''' </summary>
	''' <returns>Error message</returns>
	Private Function ValidateForm() As String
		' Returns an empty string when the form is valid. The first checks return at once because
		' later checks need their data sources. The mapping checks add one line per problem.
		Dim errorMessage As String = String.Empty

		If PackagePathTextbox.Text.Trim.Length = 0 Then Return "You must choose a package"

		If _packageDotx Is Nothing Then Return "You must choose a valid package"

		If ChooseDataFlowTaskLookupEdit.EditValue Is Nothing OrElse ChooseDataFlowTaskLookupEdit.EditValue.ToString = "0" Then Return "You must select the data flow task."

		If InputColumnsLookupEdit.DataSource Is Nothing Then Return "You must map the input columns before saving."

		If OutputGridControl.DataSource Is Nothing Then Return "You must map the output columns before saving."

		If (CType(PackageLocationComboBox.EditValue, SSISStorageLocation) <> SSISStorageLocation.File_System) Then
			If ConnectionManagerCombobox.Text = SelectConnectionManager Then Return "Choose a connection manager for the package location."
		End If

		'' Check to see if the external columns are mapped to an input column
		For Each extCol As ZENMEFEN.TaskFactory.ListItem In DirectCast(InputColumnsLookupEdit.DataSource, IEnumerable(Of ZENMEFEN.TaskFactory.ListItem))
			If Not String.IsNullOrEmpty(extCol.Value.ToString()) Then
				Dim found As Boolean = False
				For Each item As ExternalColumnMapping In _externalColumnBoundToCompMetaData
					' Identifiers are compared in upper case, so differences in case still count
					' as mapped.
					If extCol.Value.ToString.ToUpper = item.ExternalColumnIdentifer.ToString.ToUpper Then
						found = True
					End If
				Next
				If found = False Then
					errorMessage &= String.Format("The Data Flow Nugget column '{0}' needs to be mapped to an input column.", extCol.Text) & vbCrLf
				End If
			End If

		Next

		''Check to make sure that no duplicate input columns are being used
		Dim usedcolumnList As New List(Of String)
		For Each extCol As ExternalColumnMapping In _externalColumnBoundToCompMetaData
			If Not String.IsNullOrEmpty(extCol.ExternalColumnIdentifer.ToString()) Then
				' "0" and empty identifiers mean unmapped, so they are not counted as duplicates.
				If extCol.ExternalColumnIdentifer.ToString <> "0" Then
					If usedcolumnList.Contains(extCol.ExternalColumnIdentifer.ToString) Then
						errorMessage &= String.Format("The Data Flow Nugget column '{0}' can only be mapped to one input column.", GetInputListItem(extCol.ExternalColumnIdentifer.ToString).Text) & vbCrLf
					Else
						usedcolumnList.Add(extCol.ExternalColumnIdentifer.ToString)
					End If
				End If
			End If
		Next

		''Check to make sure that no duplicate package variables are being used
		Dim usedVariableList As New List(Of String)
		For Each simpleMapping As SimpleMapping In DirectCast(VariablesGridControl.DataSource, IEnumerable(Of SimpleMapping))
			If Not String.IsNullOrEmpty(simpleMapping.TargetObject) Then
				' "<ignore>" may appear any number of times. Other targets must be unique, and the
				' comparison is case-sensitive.
				If simpleMapping.TargetObject <> "<ignore>" Then
					If usedVariableList.Contains(simpleMapping.TargetObject) Then
						errorMessage &= String.Format("The Data Flow Nugget variable '{0}' can only be mapped to one variable.", simpleMapping.TargetObject) & vbCrLf
					Else
						usedVariableList.Add(simpleMapping.TargetObject)
					End If
				End If
			End If
		Next

		''Check to make sure that no duplicate Connection Mananger are being used
		Dim usedConnMgrList As New List(Of String)
		For Each simpleMapping As SimpleMapping In DirectCast(ConnectionManagersGridControl.DataSource, IEnumerable(Of SimpleMapping))
			If Not String.IsNullOrEmpty(simpleMapping.TargetObject) Then
				If simpleMapping.TargetObject <> "<ignore>" Then
					If usedConnMgrList.Contains(simpleMapping.TargetObject) Then
						errorMessage &= String.Format("The Data Flow Nugget connection manager '{0}' can only be mapped to one variable.", simpleMapping.TargetObject) & vbCrLf
					Else
						usedConnMgrList.Add(simpleMapping.TargetObject)
					End If
				End If
			End If
		Next

		Return errorMessage

	End Function

	''' <summary>
	''' Gets the InputListItem for a particular value
	''' </summary>
	''' <param name="theValue"></param>
	''' <returns></returns>
	Private Function GetInputListItem(ByVal theValue As String) As ZENMEFEN.TaskFactory.ListItem
		For Each extCol As ZENMEFEN.TaskFactory.ListItem In DirectCast(InputColumnsLookupEdit.DataSource, IEnumerable(Of ZENMEFEN.TaskFactory.ListItem))
			' Returns Nothing when no item has this value.
			If extCol.Value.ToString() = theValue Then
				Return extCol
			End If
		Next
		Return Nothing
	End Function


	''' <summary>
	''' Loads the specified package path. If user is hitting enter after a valid package path then use most recent data otherwise force loading of package from scratch by forcing cleansing of everything.
	''' </summary>
	''' <param name="sourcePathChange">True will make force it to reload everything. False will allow it to reuse most recent data</param>
	Private Sub LoadPackagesMetadataIntoTreeView(Optional ByVal sourcePathChange As Boolean = True)
		Dim app As Microsoft.SqlServer.Dts.Runtime.Application = New Microsoft.SqlServer.Dts.Runtime.Application()
		Dim PackagePath As String = PackagePathTextbox.Text.Trim()
		Dim success As Boolean = False

		'Remove all of the packages and buttons if the any source changed
		_allActiveConnectionsLoaded = False

		' The grids and task list are cleared before loading. If the load fails, no mappings from
		' the previous package remain on screen.
		InputsGridControl.DataSource = Nothing
		OutputGridControl.DataSource = Nothing
		ConnectionManagersGridControl.DataSource = Nothing
		VariablesGridControl.DataSource = Nothing
		ChooseDataFlowTaskLookupEdit.Properties.DataSource = Nothing
		ChooseDataFlowTaskLookupEdit.EditValue = Nothing

		Dim myPackageLocation As SSISStorageLocation = CType(PackageLocationComboBox.EditValue, SSISStorageLocation)

		Try
			' Only the password prompt causes a retry. Every other error is rethrown and reported
			' once in the outer Catch.
			Do While success = False
				Try
					If PasswordTextbox.Text.Trim.Length > 0 Then
						app.PackagePassword = PasswordTextbox.Text
					End If

					If myPackageLocation = SSISStorageLocation.File_System Then
						ZENMEFEN.TaskFactory.BaseForm.ShowLoading(String.Empty, "Loading Package...")

						_packageDotx = app.LoadPackage(PackagePath, Nothing)

					ElseIf myPackageLocation = SSISStorageLocation.SQL_Server Then

						'Get the package from SQL Server

						Dim cm As ConnectionManager = _allConnectionManagers(ConnectionManagerCombobox.Text)

						Dim packageName As String
						Dim packagePathFromSQL As String
						Dim index As Integer
						' The path has the form "prefix\name". Everything after the first
						' backslash is the package name, so "MSDB\Sales\Load" gives "Sales\Load".
						' A path without a backslash makes Substring throw, and the outer Catch
						' reports it.
						index = PackagePath.IndexOf("\")

						packagePathFromSQL = PackagePath.Substring(0, index)
						packageName = PackagePath.Substring(packagePathFromSQL.Length + 1)

						Dim sqlConn As Object = cm.AcquireConnection(Nothing)
						Try
							_packageDotx = app.LoadFromSqlServer2(packageName, sqlConn, Nothing)
						Finally
							cm.ReleaseConnection(sqlConn)
						End Try

					ElseIf myPackageLocation = SSISStorageLocation.SSIS_Catalog Then

						'Get the package from the SSIS catalog
						_packageDotx = GetSSISPackageFromPackageStore(_allConnectionManagers, PackagePath, ConnectionManagerCombobox.Text)
					End If

					Dim tasks As Executables = _packageDotx.Executables

					LoadDataFlowTasksForAPackageIntoUI(tasks, "")
					success = True
				Catch ex As Exception
					' The error code in the message marks a password-protected package.
					If ex.Message.Contains("C0014037") Then
						BaseForm.HideLoading()

						'It's password protected. 
						Dim myPasswordForm As ZENMEFEN.TaskFactory.PasswordForm = New PasswordForm()

						If myPasswordForm.ShowDialog() = DialogResult.OK Then
							PasswordTextbox.Text = myPasswordForm.PasswordTextbox.Text

							' Retry with the entered password
							LoadPackagesMetadataIntoTreeView(False)

							success = True
						Else
							Throw
						End If
					Else
						Throw
					End If
				End Try

			Loop
		Catch ex As Exception
			Dim dr As DialogResult = MessageHandler.ShowMessage("An error occurred while loading the package: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
		Finally
			' Hides the loading indicator on every path, including errors and a cancelled password
			' prompt.
			BaseForm.HideLoading()
		End Try

	End Sub

	Private Function GetSSISPackageFromPackageStore(ByVal allConnectionManagers As Connections, ByVal fullPackagePath As String, ByVal connectionManagerName As String) As Package

		Dim PackagePath As String
		Dim folderName As String
		Dim projectName As String
		Dim packageName As String

		' The path must be catalog\folder\project\package, with an optional leading backslash. For
		' example, "\SSISDB\Finance\Loads\Daily.dtsx" gives folder "Finance", project "Loads" and
		' package "Daily.dtsx".
		PackagePath = fullPackagePath.Trim

		'Remove the leading separator
		If PackagePath.StartsWith("\") Then
			PackagePath = fullPackagePath.Substring(1)
		End If

		'Get all the parts of the package name
		Dim parts() As String = PackagePath.Split("\"c)

		'Validate that the path is correct
		If parts.Length <> 4 Then Throw New Exception("The path is invalid. Path should be catalog\folder\project\package")

		folderName = parts(1)
		projectName = parts(2)
		packageName = parts(3)

		Dim dataModel As IntegrationServices = GetIntegrationServices(allConnectionManagers, connectionManagerName)

		Dim catalogProject As ProjectInfo = dataModel.Catalogs("SSISDB").Folders(folderName).Projects(projectName)

		'Open the project from memory
		Dim proj As Microsoft.SqlServer.Dts.Runtime.Project = Microsoft.SqlServer.Dts.Runtime.Project.OpenProject(New MemoryStream(catalogProject.GetProjectBytes()))

		Dim myPackage As PackageInfo = catalogProject.Packages(packageName)

		Dim foundPackage As Package = Nothing

		'Read the package
		For Each pack As Package In (From pak As PackageItem In proj.PackageItems
				Where CType(pak, PackageItem).PackageName = packageName
				Select pak.Package)
			' If several items share the name, the last one wins. If none match, the result is
			' Nothing, and the caller then fails on Executables.
			foundPackage = pack
		Next


		Return foundPackage
	End Function
	''' <summary>
	''' Gets the IntegrationServices object which contains folders, environment, SSIS project, SSIS packages within SQL Server 2012 or higher. 
	''' </summary>
	''' <param name="allConnectionManagers"></param>
	''' <param name="connectionManagerName"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetIntegrationServices(ByVal allConnectionManagers As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal connectionManagerName As String) As IntegrationServices


		'Get a connection from the passed connection manager
		Dim con As System.Data.Common.DbConnection = SharedMethods.GetConnectionFromConnectionManager(allConnectionManagers(connectionManagerName))

		Dim dataModel As IntegrationServices = Nothing

		' A SqlConnection can be used directly. Any other connection type falls back to an SMO
		' Server built from its DataSource.
		If Not con Is Nothing Then
			'Use the connection directly when it is a SQL connection
			Dim con1 As SqlConnection = TryCast(con, SqlConnection)

			If Not con1 Is Nothing Then
				dataModel = New IntegrationServices(con1)
			End If
		End If

		'=================================================================================
		'Use SMO object model to connect to SSIS index database. 
		'=================================================================================
		If dataModel Is Nothing Then
			Dim svr As Microsoft.SqlServer.Management.Smo.Server = New Microsoft.SqlServer.Management.Smo.Server(con.DataSource)

			'Build the Integration Services object from the server
			dataModel = New IntegrationServices(svr)
		End If

		Return dataModel

	End Function

End Class
End Namespace
