' Provides the design-time editor for a lookup transform that reads values from a cache connection
' manager and either replaces existing pipeline columns or adds new output columns. Opening the
' form picks the saved cache connection, restores parameter mappings and the output grid from
' custom properties on the input and output columns, then reconciles both with the cache's current
' columns and parameters. The mapping surface links input columns to cache input parameters, and
' the grid holds one row per cache column with an action and an alias. Pressing OK validates,
' resets every input column to ignored, and rewrites input usage, custom properties and output
' columns from the mappings and grid.
Imports Microsoft.SqlServer.Dts.Pipeline.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager
Imports ZENMEFEN.TaskFactory.DimensionMerge
Imports ZENMEFEN.TaskFactory.EncryptDecryptTransform

Namespace AdvancedLookupTransform.UI
Public Class AdvancedLookupForm : Inherits BaseForm

#Region "Member Variables"

    Private _connections As Microsoft.SqlServer.Dts.Runtime.Connections = Nothing
    Private _variables As Microsoft.SqlServer.Dts.Runtime.Variables = Nothing
    Private _metaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Design-time wrapper created from the metadata in the constructor; every SetUsageType call
    ''' goes through it.
    ''' </summary>
    Private _designTimeInstance As CManagedComponentWrapper = Nothing
    Private _serviceProvider As IServiceProvider
    Private _mapper As DtsMappingSurfaceControlWrapper
    ''' <summary>
    ''' Current pairs of input column to cache input parameter, kept in step with the mapping
    ''' surface by the AfterMappingCreated and AfterMappingDeleted handlers.
    ''' </summary>
    Private _mappingCollection As New DtsMappingSurfaceControlWrapper.MappingList
    Private _outputColumns As List(Of OutputColumnCacheCopy)
    ''' <summary>
    ''' True while the constructor fills the connection combo, so the SelectedIndexChanged handler
    ''' does not wipe mappings and the grid during loading.
    ''' </summary>
    Private _isLoading As Boolean = False
    ''' <summary>
    ''' Lazily filled by GetCacheConnection and reset to Nothing when another connection manager is
    ''' chosen.
    ''' </summary>
    Private _cache As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager

#End Region

#Region "Properties"

    ''' <summary>
    ''' The setter discards assigned values, so the getter's constant is always returned.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-advancedlookup"
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' The setter discards assigned values, so this property always reads True.
    ''' </summary>
    Protected Overrides Property IsProTask() As Boolean
        Get
            Return True
        End Get
        Set
        End Set
    End Property

#End Region

    Public Sub New(connections As Connections, variables As Variables, metaData As IDTSComponentMetaData100, serviceProvider As IServiceProvider)

        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
            ' if the skin name doesn't exist, an exception is thrown
        End Try

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Try

            Me.IsProTask = True
            Me.IsFreeTask = False

            _connections = connections
            _variables = variables
            _metaData = metaData
            _serviceProvider = serviceProvider

            ' Set before the combo is filled; the Finally block clears it even if loading throws.
            _isLoading = True

            LoadConnectionManagers("AdvancedLookupCache", ConnectionManagerCombobox, _connections, GetConnectionManagerID("CacheConnection", _metaData), "", False)

            ' The option groups are only enabled here when a cache connection was saved on the
            ' component; otherwise they wait for a selection in the combo.
            If Not String.IsNullOrEmpty(GetConnectionManagerID("CacheConnection", _metaData)) Then
                GroupControl1.Enabled = True
                GroupControl2.Enabled = True
            End If

            ' The column action editor is filled from the first input's virtual columns; a grid
            ' row's ColumnAction holds either one of those column names or a fixed action text
            ' such as "Add New Output".
            LoadInputColumnList(_metaData.InputCollection(0).GetVirtualInput, ColumnActionLookUpEdit)

            ' Must exist before OK is pressed, because saving changes column usage only through
            ' this instance.
            _designTimeInstance = _metaData.Instantiate

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        Finally
            _isLoading = False
        End Try

    End Sub

    Private Sub AdvancedLookupForm_Load(sender As Object, e As EventArgs) Handles Me.Load

        Try

            ' OrElse stops before InputCollection(0) is read when the component has no inputs, and
            ' an input with no upstream columns is also refused.
            If _metaData.InputCollection.Count = 0 OrElse _metaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection.Count = 0 Then
                MessageHandler.ShowMessage("You need to add an input to the transform before you can edit the properties.", "Add Input", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Me.Close()
                Exit Sub
            End If

            Try
                Me.TaskNameLabel.Text = "Advanced Lookup Transform"
                Me.TaskDescriptionLabel.Text = "Perform data lookups using the cache transform."
                Me.IconPictureBox.Image = My.Resources.AdvancedLookup
            Catch
            End Try

            Me.DtsMappingSurfaceControl1.TwoTables = True

            LoadSavedData()

            ' Read after LoadSavedData so the combo reflects the disposition stored on the first
            ' input.
            Me.NonMatchedRowsDisposition = _metaData.InputCollection(0).ErrorRowDisposition

        Catch ex As Exception
            Dim dlgRes = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub

#Region "Properties"

    ''' <summary>
    ''' Maps the combo index to a row disposition for non-matched rows: 0 fail, 1 redirect, 2
    ''' ignore; any other index, including -1 for no selection, falls back to fail.
    ''' </summary>
    Private Property NonMatchedRowsDisposition As DTSRowDisposition
        Get
            Select Case NonMatchedRowsComboBox.SelectedIndex
                Case 0
                    Return DTSRowDisposition.RD_FailComponent
                Case 1
                    Return DTSRowDisposition.RD_RedirectRow
                Case 2
                    Return DTSRowDisposition.RD_IgnoreFailure
                Case Else
                    Return DTSRowDisposition.RD_FailComponent
            End Select
        End Get
        Set(ByVal value As DTSRowDisposition)
            Select Case value
                Case DTSRowDisposition.RD_FailComponent
                    NonMatchedRowsComboBox.SelectedIndex = 0
                Case DTSRowDisposition.RD_RedirectRow
                    NonMatchedRowsComboBox.SelectedIndex = 1
                Case DTSRowDisposition.RD_IgnoreFailure
                    NonMatchedRowsComboBox.SelectedIndex = 2
                ' Any other disposition stored on the input is shown as fail and is saved back as
                ' fail on OK.
                Case Else
                    NonMatchedRowsComboBox.SelectedIndex = 0
                    NonMatchedRowsComboBox.EditValue = "Fail Component"
            End Select
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Needs a selected combo item; loading is skipped when the selected name does not resolve to a
    ''' connection manager. Order matters: mappings built by LoadOutputGrid are pruned before the
    ''' mapping surface is created from them, and RefreshCacheMetaData then reconciles the grid with
    ''' the cache.
    ''' </summary>
    Private Sub LoadSavedData()

        If Not GetConnectionManagerByName(Me.ConnectionManagerCombobox.SelectedItem.ToString(), _connections) Is Nothing Then

            'Cache Columns To Output Grid
            LoadOutputGrid()

            RemoveInvalidMappings()

            'Create Cache Input Parameters To Input Columns Mapping Grid
            LoadInputParametersToInputColumnsMappingGrid()

            RefreshCacheMetaData()

        End If

    End Sub

    ''' <summary>
    ''' Copies name, lineage ID and data type properties of a saved input column into the form used
    ''' for the left side of the mapping surface.
    ''' </summary>
    Private Function CreateDimensionMergeColumnInformation(col As IDTSInputColumn100) As ColumnInformation

        Dim columnInfo As New ColumnInformation With {.Name = col.Name, .LineageID = col.LineageID}
        columnInfo.DataType = col.DataType
        columnInfo.CodePage = col.CodePage
        columnInfo.Length = col.Length
        columnInfo.Precision = col.Precision
        columnInfo.Scale = col.Scale

        Return columnInfo

    End Function

    ''' <summary>
    ''' Rebuilds both the mapping list and the grid rows from what an earlier OK wrote into custom
    ''' properties. Used input columns carrying "InputParameterName" give mappings, and those
    ''' carrying "CacheColumnName" give rows whose action is that input column's name (replace).
    ''' Output columns carrying "CacheColumnName" give "Add New Output" rows.
    ''' </summary>
    Private Sub LoadOutputGrid()

        _mappingCollection = New DtsMappingSurfaceControlWrapper.MappingList

        'Create the mapping list
        _outputColumns = New List(Of OutputColumnCacheCopy)

        For Each column As IDTSVirtualInputColumn100 In _metaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection

            If column.UsageType <> DTSUsageType.UT_IGNORED Then

                Dim realColumn = _metaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(column.LineageID)

                Dim inputParamName As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(realColumn.CustomPropertyCollection, "InputParameterName")

                If Not inputParamName Is Nothing Then
                    Dim columnInfo1 As ColumnInformation = CreateDimensionMergeColumnInformation(realColumn)
                    ' Parameters are not pipeline columns, so the right side gets only the saved
                    ' parameter name and a lineage ID of -1.
                    Dim columnInfo2 As New ColumnInformation With {.Name = inputParamName.Value.ToString, .LineageID = -1}
                    _mappingCollection.AddMapping(columnInfo1, columnInfo2)
                End If

                Dim outputColumn As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(realColumn.CustomPropertyCollection, "CacheColumnName")

                If Not outputColumn Is Nothing Then

                    Dim cacheCol = GetCacheColumn(GetCacheConnection.OutputColumns, outputColumn.Value.ToString)

                    ' Saved references to cache columns no longer present in the cache produce no
                    ' row.
                    If Not cacheCol Is Nothing Then

                        Dim outputColCopy As New OutputColumnCacheCopy With {.ColumnAction = column.Name, .ColumnAlias = realColumn.Name, .ColumnName = cacheCol.Name}
                        outputColCopy.DataType = cacheCol.DataType.ToString

                        _outputColumns.Add(outputColCopy)

                    End If

                End If

            End If

        Next

        For Each col As IDTSOutputColumn100 In _metaData.OutputCollection(0).OutputColumnCollection

            Dim outputColumn As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(col.CustomPropertyCollection, "CacheColumnName")

            If Not outputColumn Is Nothing Then

                Dim cacheCol = GetCacheColumn(GetCacheConnection.OutputColumns, outputColumn.Value.ToString)

                If Not cacheCol Is Nothing Then

                    Dim outputColCopy As New OutputColumnCacheCopy With {.ColumnAction = "Add New Output", .ColumnAlias = col.Name, .ColumnName = cacheCol.Name}
                    outputColCopy.DataType = cacheCol.DataType.ToString

                    _outputColumns.Add(outputColCopy)

                End If

            End If

        Next

        ' With nothing saved, each cache output column becomes a new output aliased to its own
        ' name; for a cache with columns Id and Name, two "Add New Output" rows Id/Id and
        ' Name/Name appear.
        If _outputColumns.Count = 0 Then

            For Each outCol In GetCacheConnection.OutputColumns
                Dim outputColCopy As New OutputColumnCacheCopy With {.ColumnName = outCol.Name, .ColumnAlias = outCol.Name, .ColumnAction = "Add New Output"}
                outputColCopy.DataType = outCol.DataType.ToString

                _outputColumns.Add(outputColCopy)
            Next

        End If

        GridControl1.DataSource = _outputColumns

    End Sub

    ''' <summary>
    ''' Drops mappings whose parameter name matches no parameter of the current cache. Matches are
    ''' gathered first and removed afterwards, so the list is not changed while it is being
    ''' enumerated.
    ''' </summary>
    Private Sub RemoveInvalidMappings()

        Dim params = CType(GetCacheConnection.InputParameters, List(Of InputParameter))
        Dim toRemove As New List(Of DtsMappingSurfaceControlWrapper.Mapping)
        Dim maps = CType(_mappingCollection, List(Of DtsMappingSurfaceControlWrapper.Mapping))

        For Each mapping In maps
            Dim found As Boolean = False
            For Each param In params
                If mapping.SecondColumnInformation.Name = param.ParameterName Then
                    found = True
                    Exit For
                End If
            Next
            If Not found Then
                toRemove.Add(mapping)
            End If
        Next

        For Each mappingToRemove In toRemove
            Dim removed = maps.Remove(mappingToRemove)
        Next

    End Sub

    ''' <summary>
    ''' Despite the name, searches output columns and returns the first whose "CacheColumnName"
    ''' property equals colName, or Nothing when none does.
    ''' </summary>
    Private Function GetInputColumnByCacheColumn(colName As String) As IDTSOutputColumn100

        For Each col As IDTSOutputColumn100 In _metaData.OutputCollection(0).OutputColumnCollection

            Dim outputColumn As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(col.CustomPropertyCollection, "CacheColumnName")

            If Not outputColumn Is Nothing Then

                If outputColumn.Value.ToString = colName Then

                    Return col

                End If

            End If

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Wired to both the created and deleted events, so any change on the surface replaces
    ''' _mappingCollection with the surface's current list.
    ''' </summary>
    Private Sub _mapper_AfterMappingCreated(sender As Object, e As EventArgs)

        _mappingCollection = _mapper.GetMappingList

    End Sub

    ''' <summary>
    ''' Builds the right-hand list of the mapping surface; only parameter names are filled in.
    ''' </summary>
    Private Function ConvertInputParametersToColumnInformationList(params As List(Of InputParameter)) As ColumnInformationList

        Dim colList As New ColumnInformationList
        For Each param In params
            Dim colInfo As New ColumnInformation With {.Name = param.ParameterName}
            colList.Add(colInfo)
        Next
        Return colList

    End Function

    Private Sub ConnectionManagerCombobox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ConnectionManagerCombobox.SelectedIndexChanged

        If _isLoading Then
            Return
        End If

        ' The placeholder entry leaves the current mappings and grid untouched.
        If ConnectionManagerCombobox.SelectedItem.ToString() = SelectConnectionManager Then
            Return
        End If

        ' A new connection invalidates everything: the cached instance is cleared so
        ' GetCacheConnection resolves the new one, mappings are dropped, and every cache output
        ' column starts as a new output aliased to its own name.
        _cache = Nothing
        _mappingCollection = New DtsMappingSurfaceControlWrapper.MappingList
        GroupControl1.Enabled = True
        GroupControl2.Enabled = True

        'Setup Output Grid

        ' Cache columns
        Dim outColList As List(Of AdvancedLookupColumn) = GetCacheConnection.OutputColumns

        Dim outColCopyList As New List(Of OutputColumnCacheCopy)

        For Each column As AdvancedLookupColumn In outColList
            Dim outputColumnCopyObj As New OutputColumnCacheCopy With {.ColumnName = column.Name, .ColumnAlias = column.Name}
            outputColumnCopyObj.ColumnAction = "Add New Output"
            outputColumnCopyObj.DataType = column.DataType.ToString()
            outColCopyList.Add(outputColumnCopyObj)
        Next

        GridControl1.DataSource = outColCopyList

        LoadInputParametersToInputColumnsMappingGrid()

    End Sub

    ''' <summary>
    ''' Builds a fresh mapping surface from the first input's virtual columns, the cache's input
    ''' parameters and _mappingCollection, which must already hold the wanted mappings.
    ''' </summary>
    Private Sub LoadInputParametersToInputColumnsMappingGrid()

        Dim inputParameters As List(Of InputParameter) = GetCacheConnection.InputParameters

        ' Handlers are detached before the old surface is cleared, so RemoveAllMappings cannot
        ' fire a delete event that would overwrite _mappingCollection with an empty list.
        If Not _mapper Is Nothing Then
            RemoveHandler _mapper.AfterMappingCreated, AddressOf _mapper_AfterMappingCreated
            RemoveHandler _mapper.AfterMappingDeleted, AddressOf _mapper_AfterMappingCreated
            _mapper.SuspendEvents()
            _mapper.RemoveAllMappings()
            _mapper.ResumeEvents()
            _mapper.RemoveAllEvents()
        End If

        _mapper = Nothing
        _mapper = New DtsMappingSurfaceControlWrapper(DtsMappingSurfaceControl1, ToolTip1, _metaData.InputCollection(0).Name, New ColumnInformationList(_metaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection), "Cache Columns (Input Parameters)", ConvertInputParametersToColumnInformationList(inputParameters), _mappingCollection)
        AddHandler _mapper.AfterMappingCreated, AddressOf _mapper_AfterMappingCreated
        AddHandler _mapper.AfterMappingDeleted, AddressOf _mapper_AfterMappingCreated

    End Sub

    ''' <summary>
    ''' Returns an empty string when saving may go ahead, otherwise the first problem found.
    ''' </summary>
    Private Function ValidateItemsBeforeSave() As String

        If Me.ConnectionManagerCombobox.SelectedItem Is Nothing OrElse Me.ConnectionManagerCombobox.SelectedItem.ToString = SelectConnectionManager Then
            Return "Select a cache connection manager"
        End If

        ' Compares counts only; with two cache parameters and one mapping drawn, this message is
        ' returned.
        If _mapper.GetMappingList.Count <> GetCacheConnection.InputParameters.Count Then
            Return "You must map all of the Input Parameters to Input Columns."
        End If

        Dim outputColumns As List(Of OutputColumnCacheCopy) = CType(GridControl1.DataSource, List(Of OutputColumnCacheCopy))
        Dim newAliases As New List(Of String)

        For Each col As OutputColumnCacheCopy In outputColumns

            Dim cacheCol = GetCacheColumn(Me.GetCacheConnection.OutputColumns, col.ColumnName)

            If col.ColumnAction = "Add New Output" Then
                ' New output names must be unique; two "Add New Output" rows both aliased "Price"
                ' are refused here, before SaveMappings would key its dictionary on the alias.
                If newAliases.Contains(col.ColumnAlias) Then
                    Return String.Format("More than one new output column is named '{0}'. Please give each new output column a different alias.", col.ColumnAlias)
                End If
                newAliases.Add(col.ColumnAlias)
            End If

            ' For a replace row, the action names an input column, whose data type must equal the
            ' cache column's type, compared as the integer values of the type enums.
            If col.ColumnAction <> "Add New Output" AndAlso col.ColumnAction <> "Ignore Output" Then

                'Make Sure Data Types Match
                For Each column As IDTSVirtualInputColumn100 In _metaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection
                    If col.ColumnAction = column.Name Then
                        If cacheCol Is Nothing Then
                            Return String.Format("Cache column '{0}' no longer exists in the cache connection. Please choose a different cache column for '{1}' or set the column action to 'Ignore Output'", col.ColumnName, column.Name)
                        End If
                        If CInt(column.DataType) <> CInt(cacheCol.DataType) Then
                            Return String.Format("Column '{0}' with Data Type '{1}' cannot be replaced with data from cache column '{2}' with a data type of '{3}'. Please choose a different column to replace or set the column action to 'Add New Output'", column.Name, column.DataType.ToString(), cacheCol.Name, cacheCol.DataType.ToString())
                        End If
                    End If
                Next

            End If

        Next

        Return String.Empty

    End Function

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click

        Try

            Dim warningMessage As String = ValidateItemsBeforeSave()
            If Not String.IsNullOrEmpty(warningMessage) Then
                MessageHandler.ShowMessage(warningMessage, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If Not Me.ConnectionManagerCombobox.SelectedItem Is Nothing Then
                ' Stores the chosen connection on the component and points the "CacheConnection"
                ' runtime connection at its ID.
                SharedMethods.SaveConnectionManager(_connections(Me.ConnectionManagerCombobox.SelectedItem.ToString()), "CacheConnection", _metaData)
                _metaData.RuntimeConnectionCollection.Item("CacheConnection").ConnectionManagerID = _connections(Me.ConnectionManagerCombobox.SelectedItem.ToString()).ID
            End If

            'Create a copy of the list to handle concurrent modifications
            Dim lineageIDs As New List(Of Integer)
            For Each inputColumn As IDTSInputColumn100 In _metaData.InputCollection(0).InputColumnCollection
                lineageIDs.Add(inputColumn.LineageID)
            Next

            For Each lineageID In lineageIDs
                Dim inputcolumn As IDTSInputColumn100 = _designTimeInstance.SetUsageType(_metaData.InputCollection(0).ID, _metaData.InputCollection(0).GetVirtualInput, lineageID, DTSUsageType.UT_IGNORED)
            Next

            ' Runs after all input columns are ignored, so only mapped columns come back, and
            ' SaveMappings then adds the replaced ones.
            ClearUnmappedInputColumnsAndMappedOutputColumnsAndCustomPropertyCollections()

            SaveMappings()

            _metaData.InputCollection(0).ErrorRowDisposition = NonMatchedRowsDisposition

            ' Hidden before DialogResult is set; an exception anywhere above leaves the form open
            ' with the message shown.
            Me.Hide()
            Me.DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            Dim dlgRes = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Removes custom properties from any input columns still present, then makes each mapped input
    ''' column read-only and records the name of the parameter it feeds in its "InputParameterName"
    ''' property, which LoadOutputGrid reads back.
    ''' </summary>
    Private Sub ClearUnmappedInputColumnsAndMappedOutputColumnsAndCustomPropertyCollections()

        For Each col As IDTSInputColumn100 In _metaData.InputCollection(0).InputColumnCollection
            col.CustomPropertyCollection.RemoveAll()
        Next

        For Each mapping In CType(_mappingCollection, List(Of DtsMappingSurfaceControlWrapper.Mapping))

            Dim inputcolumn As IDTSInputColumn100 = _designTimeInstance.SetUsageType(_metaData.InputCollection(0).ID, _metaData.InputCollection(0).GetVirtualInput, mapping.FirstColumnInformation.LineageID, DTSUsageType.UT_READONLY)
            Dim props As IDTSCustomPropertyCollection100 = _metaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(mapping.FirstColumnInformation.LineageID).CustomPropertyCollection
            SharedMethods.CreateCustomPropertyInCollection(props, "InputParameterName", "", "", "", True, False).Value = mapping.SecondColumnInformation.Name

        Next

    End Sub

    ''' <summary>
    ''' Writes the grid rows into the component. For "Add New Output" rows, an existing output
    ''' column with the same "CacheColumnName" is renamed to the alias; rows with no match are
    ''' queued to become new output columns. For replace rows, the named input column is made
    ''' read-only, renamed to the alias and tagged with the cache column, and any output column
    ''' already tied to it is queued for removal.
    ''' </summary>
    Private Sub SaveMappings()

        Dim cacheColumns As List(Of AdvancedLookupColumn) = GetCacheConnection.Columns
        Dim outputColumns As IDTSOutputCollection100 = _metaData.OutputCollection

        Dim output As IDTSOutput100 = outputColumns(0)
        Dim outputListName As New Dictionary(Of String, AdvancedLookupColumn)
        Dim outputColumnIDs As New List(Of Integer)

        For Each col As OutputColumnCacheCopy In CType(GridControl1.DataSource, List(Of OutputColumnCacheCopy))

            Select Case col.ColumnAction
                Case "<ignore>"
                Case Else

                    Dim found As Boolean = False
                    For Each outputcol As IDTSOutputColumn100 In output.OutputColumnCollection
                        Select Case col.ColumnAction
                            Case "Add New Output"
                                Dim outputColumnProperty = SharedMethods.GetCustomPropertyInCollection(outputcol.CustomPropertyCollection, "CacheColumnName")
                                ' An existing new output is recognised by its cache column name,
                                ' not its alias, so renaming an alias in the grid renames the
                                ' output column instead of creating a second one.
                                If Not outputColumnProperty Is Nothing AndAlso outputColumnProperty.Value.ToString() = col.ColumnName Then
                                    found = True
                                    If Not outputcol.Name = col.ColumnAlias Then
                                        outputcol.Name = col.ColumnAlias
                                    End If
                                    Exit For
                                End If
                        End Select
                    Next

                    If col.ColumnAction <> "Add New Output" AndAlso col.ColumnAction <> "<ignore>" Then
                        found = True

                        Dim inputcolumnscollection As New List(Of IDTSVirtualInputColumn100)

                        ' Matching input columns are gathered first because SetUsageType changes
                        ' the input's column collection.
                        For Each inputcolumn As IDTSVirtualInputColumn100 In _metaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection
                            If inputcolumn.Name = col.ColumnAction Then
                                inputcolumnscollection.Add(inputcolumn)
                            End If
                        Next

                        For Each inputcolumn As IDTSVirtualInputColumn100 In inputcolumnscollection
                            Dim lineageID As Integer = inputcolumn.LineageID
                            Dim inputcol As IDTSInputColumn100 = _designTimeInstance.SetUsageType(_metaData.InputCollection(0).ID, _metaData.InputCollection(0).GetVirtualInput, lineageID, DTSUsageType.UT_READONLY)
                            Dim realcolumn As IDTSInputColumn100 = _metaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(lineageID)
                            realcolumn.Name = col.ColumnAlias
                            Dim props As IDTSCustomPropertyCollection100 = realcolumn.CustomPropertyCollection
                            SharedMethods.CreateCustomPropertyInCollection(props, "CacheColumnName", "", col.ColumnName, "", True, False)
                        Next
                        ' Searches by the alias first and, if nothing matches, by the cache column
                        ' name; the found output column's ID is removed at the end of the method.
                        Dim outputCol As IDTSOutputColumn100 = GetInputColumnByCacheColumn(col.ColumnAlias)

                        If Not outputCol Is Nothing Then
                            outputColumnIDs.Add(outputCol.ID)
                        Else
                            outputCol = GetInputColumnByCacheColumn(col.ColumnName)
                            If Not outputCol Is Nothing Then
                                outputColumnIDs.Add(outputCol.ID)
                            End If
                        End If

                    End If

                    If found = False Then
                        Dim cache = GetCacheColumn(cacheColumns, col.ColumnName)
                        ' Keyed by alias, so two new rows with the same alias make Add throw.
                        ' ValidateItemsBeforeSave rejects such rows before anything is written.
                        outputListName.Add(col.ColumnAlias, cache)
                    End If

            End Select

        Next

        ' New output columns take their name from the dictionary key (the alias) and their type,
        ' length, precision, scale and code page from the cache column.
        For Each column In outputListName
            Dim cacheColumn = GetCacheColumn(cacheColumns, column.Value.Name)
            Dim newOutputCol = output.OutputColumnCollection.New
            newOutputCol.Name = column.Key
            newOutputCol.SetDataTypeProperties(cacheColumn.DataType, cacheColumn.Length, cacheColumn.Precision, cacheColumn.Scale, cacheColumn.CodePage)
            Dim cacheColumnProperty = SharedMethods.CreateCustomPropertyInCollection(newOutputCol.CustomPropertyCollection, "CacheColumnName", "", cacheColumn.Name, "", True, False)
        Next

        'remove Pass throughs 
        For Each outputcolID In outputColumnIDs
            output.OutputColumnCollection.RemoveObjectByID(outputcolID)
        Next

    End Sub

    ''' <summary>
    ''' Exact, case-sensitive name match; returns the first cache column with that name or Nothing.
    ''' </summary>
    Private Function GetCacheColumn(cacheColumns As List(Of AdvancedLookupColumn), fullColumnName As String) As AdvancedLookupColumn
        For Each cacheColumn As AdvancedLookupColumn In cacheColumns

            If cacheColumn.Name = fullColumnName Then
                Return cacheColumn
            End If

        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves the connection manager named by the selected combo item and keeps its inner object
    ''' in _cache; returns Nothing when the name is not found.
    ''' </summary>
    Private Function GetCacheConnection() As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager

        If _cache Is Nothing Then
            Dim cacheConnectionManager As ConnectionManager = GetConnectionManagerByName(Me.ConnectionManagerCombobox.SelectedItem.ToString(), _connections)

            If Not cacheConnectionManager Is Nothing Then
                _cache = CType(cacheConnectionManager.InnerObject, ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
            End If
        End If

        Return _cache

    End Function

    Private Sub RefreshCacheButton_Click(sender As Object, e As EventArgs) Handles RefreshCacheButton.Click

        RefreshCacheMetaData()

    End Sub

    ''' <summary>
    ''' Brings the grid and mappings in line with the cache after its definition changed. Grid rows
    ''' whose cache column is gone are collected; only the "Add New Output" ones are removed,
    ''' together with their output columns, while other rows stay so validation can report them.
    ''' Cache columns missing from the grid are added as "Ignore Output". For example, a grid for
    ''' cache columns A and B refreshed against a cache of B and C loses A and its output column,
    ''' keeps B with an updated type and gains C as ignored.
    ''' </summary>
    Private Sub RefreshCacheMetaData()

        Try

            If ConnectionManagerCombobox.SelectedItem.ToString() = SelectConnectionManager Then
                Return
            End If

            Dim cacheColumns As List(Of AdvancedLookupColumn) = GetCacheConnection.OutputColumns
            Dim outputArray As List(Of OutputColumnCacheCopy) = CType(GridControl1.DataSource, List(Of OutputColumnCacheCopy))

            Dim outputArrayCopy As New List(Of OutputColumnCacheCopy)

            'Remove all columns from the output array which cannot be found in the cache connection
            For Each columnArray In outputArray

                Dim found As Boolean = False

                For Each columnCache In cacheColumns
                    If columnCache.Name = columnArray.ColumnName Then
                        found = True
                        Exit For
                    End If
                Next

                If Not found Then
                    outputArrayCopy.Add(columnArray)
                End If

            Next

            ' Output column IDs are collected here and removed only after the grid list has been
            ' edited.
            Dim listToRemove As New List(Of Integer)

            For Each removedColumn In outputArrayCopy

                If removedColumn.ColumnAction = "Add New Output" Then
                    Dim newCol = GetInputColumnByCacheColumn(removedColumn.ColumnName)
                    If Not newCol Is Nothing Then
                        listToRemove.Add(newCol.ID)
                    End If
                    outputArray.Remove(removedColumn)
                End If

            Next

            'Add all columns which exist in the cache but not the output array
            For Each colCache In cacheColumns

                Dim found As Boolean = False

                For Each colArray In outputArray
                    If colCache.Name = colArray.ColumnName Then
                        found = True

                        'update data type regardless
                        colArray.DataType = colCache.DataType.ToString()

                        Exit For

                    End If
                Next

                If Not found Then

                    Dim cacheCopy As New OutputColumnCacheCopy With {.ColumnName = colCache.Name, .ColumnAlias = colCache.Name, .ColumnAction = "Ignore Output"}
                    cacheCopy.DataType = colCache.DataType.ToString()
                    outputArray.Add(cacheCopy)

                End If

            Next

            For Each id In listToRemove
                _metaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(id)
            Next

            'Reload the Grid data
            GridControl1.DataSource = outputArray
            GridView1.RefreshData()

            ' Mappings whose parameter was removed from the cache are dropped, after enumeration
            ' ends, before the mapping surface is rebuilt from the pruned list.
            Dim listOfInputParameters As List(Of InputParameter) = GetCacheConnection.InputParameters
            Dim listOfMappingsToRemove As New List(Of DtsMappingSurfaceControlWrapper.Mapping)

            'Remove mapping of input parameters to columns if the parameter was removed from the cache configuration during edit
            For Each mapping In CType(_mappingCollection, List(Of DtsMappingSurfaceControlWrapper.Mapping))

                Dim found As Boolean = False

                For Each inputParameter In listOfInputParameters

                    If mapping.SecondColumnInformation.Name = inputParameter.ParameterName Then
                        found = True
                        Exit For
                    End If

                Next

                If Not found Then
                    listOfMappingsToRemove.Add(mapping)
                End If

            Next

            For Each mappingToRemove In listOfMappingsToRemove
                Dim deleted = CType(_mappingCollection, List(Of DtsMappingSurfaceControlWrapper.Mapping)).Remove(mappingToRemove)
            Next

            LoadInputParametersToInputColumnsMappingGrid()

        Catch ex As Exception
            ' Failures here, including a cache connection that cannot be resolved, are shown as a
            ' message instead of closing the form.
            MessageHandler.ShowMessage("Could not refresh cache column metadata: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

End Class
End Namespace
