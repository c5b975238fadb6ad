' Dialog for editing an SSIS lookup transform that reads values from a cache connection manager.
' The user maps upstream columns to the cache's input parameters on a mapping surface and picks
' what happens to each cache output column in a grid: add it as a new output, replace an existing
' upstream column, or ignore it. Choices are loaded from, and saved back to, the component
' metadata as custom properties named InputParameterName and CacheColumnName on input and output
' columns. The constructor and Load handler read the saved state, RefreshMetadata reconciles it
' with the current cache, and OKButton_Click validates and writes it back. The cache manager is
' resolved once and held in mALConnectionManager until the selected connection changes.
Imports ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime

Namespace AdvancedLookupTransform.UI
Public Class AdvancedLookupForm

#Region "Constructors"

    ''' <summary>
    ''' Takes the package connections, variables, component metadata and service provider from the
    ''' SSIS designer. It fills the connection list and the column-action editor, then creates the
    ''' design-time wrapper that the save methods later use for SetUsageType.
    ''' </summary>
    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)

        ' Skin setup errors are swallowed, so a styling failure never stops the editor from
        ' opening.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Try
            IsProTask = True
            IsFreeTask = False
            'Set component and connection info
            mConnections = connections
            mVariables = variables
            mMetaData = metaData
            mServiceProvider = serviceProvider
            ' Set before the combo box is filled, so
            ' ConnectionManagerCombobox_SelectedIndexChanged returns early and doesn't reset the
            ' grid while the saved selection is restored. The Finally block clears it again.
            mIsLoading = True

            LoadConnectionManagers("AdvancedLookupCache", Me.ConnectionManagerCombobox, mConnections, Me.GetConnectionManagerID("CacheConnection", mMetaData), "", False)

            ' The two group boxes are enabled only when the component already has a saved
            ' CacheConnection ID. Otherwise they wait until the user picks a connection.
            If Not String.IsNullOrEmpty(GetConnectionManagerID("CacheConnection", mMetaData)) Then
                Me.GroupControl1.Enabled = True
                Me.GroupControl2.Enabled = True
            End If

            ' The column-action lookup is filled from the upstream (virtual) input of the first
            ' input, so any upstream column can be chosen as a replace target.
            LoadInputColumnList(mMetaData.InputCollection(0).GetVirtualInput(), Me.ColumnActionLookUpEdit)
            ' Instantiate returns the design-time interface. Usage types must be changed through
            ' it so that input columns are created or removed in the metadata.
            mDesignTimeComponent = mMetaData.Instantiate()


        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        Finally
            mIsLoading = False
        End Try

    End Sub

#End Region

#Region "Form Handlers"

    Private Sub AdvancedLookupForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs after the constructor. It needs an attached input that has at least one upstream
        ' column, because every later step reads InputCollection(0).
        Try
            ' Make sure you have an input.
            If mMetaData.InputCollection.Count = 0 OrElse mMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection.Count = 0 Then
                MessageHandler.ShowMessage("You need to add an input to the transform before you can edit the properties.", "Add Input", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Me.Close()
                Exit Sub
            End If

            Try
                TaskNameLabel.Text = "Advanced Lookup Transform"
                TaskDescriptionLabel.Text = "Perform data lookups using the cache transform."
                IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("AdvancedLookup"), System.Drawing.Image)
            Catch ex As Exception

            End Try

            ' Uses the two-table layout: upstream columns on one side and cache input parameters
            ' on the other.
            Me.DtsMappingSurfaceControl1.TwoTables = True

            LoadSavedProperties()
            ' Set after LoadSavedProperties so the combo box shows the disposition stored on the
            ' input.
            ErrorHandlingOption = mMetaData.InputCollection(0).ErrorRowDisposition

        Catch exp As Exception
            MessageHandler.ShowMessage(exp.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

#End Region

#Region "Variables"
    Private mConnections As Connections = Nothing
    Private mVariables As Variables = Nothing
    Private mMetaData As IDTSComponentMetaData100 = Nothing
    Private mDesignTimeComponent As CManagedComponentWrapper = Nothing
    Private mServiceProvider As IServiceProvider

    ''' <summary>
    ''' Rebuilt each time LoadDtsMappingSurface runs. Its mapping events keep mInputParametersList
    ''' in sync with what the user draws.
    ''' </summary>
    Private mDtsSurfaceControlWrapper As ZENMEFEN.TaskFactory.DimensionMerge.DtsMappingSurfaceControlWrapper
    ''' <summary>
    ''' Pairs of upstream column and cache parameter. The second side carries only the parameter
    ''' name, and its LineageID is -1 when loaded from metadata. SaveInputParameterMappings writes
    ''' from this list.
    ''' </summary>
    Private mInputParametersList As New DimensionMerge.DtsMappingSurfaceControlWrapper.MappingList

    ''' <summary>
    ''' Grid rows built from saved metadata. Each row holds the cache column name, the alias for the
    ''' result column, the action ("Add New Output", "Ignore Output" or the name of an upstream
    ''' column to replace), and the cache data type as text.
    ''' </summary>
    Private mOutputColumnMappings As List(Of OutputColumnCacheCopy)
    ''' <summary>
    ''' True only while the constructor runs. It stops the connection combo box handler from
    ''' reacting to programmatic selection.
    ''' </summary>
    Private mIsLoading As Boolean = False

    ''' <summary>
    ''' Lazily resolved cache connection manager; see GetAdvancedLookupCacheConnectionManager.
    ''' Setting it to Nothing forces a fresh lookup from the combo box.
    ''' </summary>
    Private mALConnectionManager As AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager

#End Region

#Region "Properties"
    ''' <summary>
    ''' Fixed help topic key. Assigning a value has no effect.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-advancedlookup"
        End Get
        Set(ByVal value As String)

        End Set
    End Property
    ''' <summary>
    ''' Always reports True. The setter ignores its value, so the assignment in the constructor
    ''' changes nothing.
    ''' </summary>
    Protected Overrides Property IsProTask() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
#End Region

#Region "Load Mapping Data"

    ''' <summary>
    ''' Converts between the non-matched-rows combo box index and the SSIS row disposition: 0 is
    ''' fail, 1 is redirect, 2 is ignore. For example, a stored RD_RedirectRow selects index 1, and
    ''' index 1 reads back as RD_RedirectRow. Any other index reads back as fail.
    ''' </summary>
    Private Property ErrorHandlingOption() As DTSRowDisposition
        Get
            Select Case NonMatchedRowsComboBox.SelectedIndex
                Case Is = 0
                    Return DTSRowDisposition.RD_FailComponent
                Case Is = 1
                    Return DTSRowDisposition.RD_RedirectRow
                Case Is = 2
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
                ' Any disposition other than the three listed, such as RD_NotUsed, shows as "Fail
                ' Component" and is saved back as RD_FailComponent.
                Case Else
                    NonMatchedRowsComboBox.SelectedIndex = 0
                    NonMatchedRowsComboBox.EditValue = "Fail Component"
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The order matters. Mappings are rebuilt from metadata first, then parameter mappings are
    ''' pruned against the current cache, and only then is the mapping surface built from the pruned
    ''' list. RefreshMetadata finally reconciles the grid rows with the cache's current columns. The
    ''' whole step is skipped when the selected name matches no connection, for example the
    ''' placeholder entry.
    ''' </summary>
    Private Sub LoadSavedProperties()

        'at this point, the connection managers are already loaded.
        If Not GetConnectionManagerByName(ConnectionManagerCombobox.SelectedItem.ToString(), mConnections) Is Nothing Then

            'load cache column mappings to output columns and input parameters.
            LoadColumnMappingsFromInputAndOutputCollections()

            'refresh the parameters loaded from the cache (user can change cache at any time)
            RefreshInputParametersFromCache()

            LoadDtsMappingSurface()

            RefreshMetadata()
        End If

    End Sub

    ''' <summary>
    ''' Copies the name, lineage ID and full type description of an input column. The mapping
    ''' surface can then identify the upstream side of a saved parameter mapping by lineage ID.
    ''' </summary>
    Private Function ConvertInputColumnToColumnInformation(ByVal inputColumn As IDTSInputColumn100) As DimensionMerge.ColumnInformation
        Return New Taskfactory.DimensionMerge.ColumnInformation With {.Name = inputColumn.Name, .LineageID = inputColumn.LineageID, .DataType = inputColumn.DataType, .CodePage = inputColumn.CodePage, .Length = inputColumn.Length, .Precision = inputColumn.Precision, .Scale = inputColumn.Scale}
    End Function

    ''' <summary>
    ''' Rebuilds both the parameter mappings and the grid rows from what earlier saves left in the
    ''' metadata. Only upstream columns with a usage type other than ignored can be looked up as
    ''' input columns, because only those exist in InputColumnCollection.
    ''' </summary>
    Private Sub LoadColumnMappingsFromInputAndOutputCollections()

        'refresh both mappings.
        mInputParametersList = New DimensionMerge.DtsMappingSurfaceControlWrapper.MappingList
        mOutputColumnMappings = New List(Of OutputColumnCacheCopy)()

        For Each inputColumn As IDTSVirtualInputColumn100 In mMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection
            ' Parameter and replace settings are stored on input columns, so ignored upstream
            ' columns cannot carry any.
            If inputColumn.UsageType <> DTSUsageType.UT_IGNORED Then
                Dim idtsInputColumn As IDTSInputColumn100 = mMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(inputColumn.LineageID)

                Dim customProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(idtsInputColumn.CustomPropertyCollection, "InputParameterName")

                'copy input parameter into Ids mapping list
                If Not customProperty Is Nothing Then
                    Dim inputColumnInformation As DimensionMerge.ColumnInformation = ConvertInputColumnToColumnInformation(idtsInputColumn)
                    ' The cache parameter isn't a pipeline column, so only its name is restored
                    ' and LineageID is set to -1.
                    Dim outputColumnInformation As New DimensionMerge.ColumnInformation With {.Name = customProperty.Value.ToString(), .LineageID = -1}
                    mInputParametersList.AddMapping(inputColumnInformation, outputColumnInformation)
                End If

                customProperty = SharedMethods.GetCustomPropertyInCollection(idtsInputColumn.CustomPropertyCollection, "CacheColumnName")

                'copy output mapping into mOutputColumnMappings
                If Not customProperty Is Nothing Then

                    ' A replace row is restored only if the cache still has the named output
                    ' column. Otherwise the setting is dropped from the grid.
                    Dim cacheColumn As AdvancedLookupColumn = Me.FindCacheColumn(Me.GetAdvancedLookupCacheConnectionManager.OutputColumns, customProperty.Value.ToString())
                    If Not cacheColumn Is Nothing Then
                        ' The action is the upstream column's name, and the alias is the input
                        ' column's current name. SaveColumnMappings renames that input column to
                        ' the alias, so a saved alias "Cost" on upstream column "Price" reloads as
                        ' action "Price" and alias "Cost".
                        Dim newOutputColumn As New OutputColumnCacheCopy With {
                            .ColumnAction = inputColumn.Name, _
                            .ColumnAlias = idtsInputColumn.Name, _
                            .ColumnName = cacheColumn.Name, _
                            .DataType = cacheColumn.DataType.ToString() _
                        }
                        mOutputColumnMappings.Add(newOutputColumn)
                    End If

                End If

            End If
        Next

        ' Output columns tagged with a cache column are columns that the transform added earlier.
        ' They reload as "Add New Output" rows whose alias is the output column's name.
        For Each idtsOutputColumn As IDTSOutputColumn100 In mMetaData.OutputCollection(0).OutputColumnCollection
            Dim customProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(idtsOutputColumn.CustomPropertyCollection, "CacheColumnName")
            If Not customProperty Is Nothing Then

                Dim cacheColumn As AdvancedLookupColumn = Me.FindCacheColumn(Me.GetAdvancedLookupCacheConnectionManager.OutputColumns, customProperty.Value.ToString())
                If Not cacheColumn Is Nothing Then
                    Dim newIdTSOutputColumn As New OutputColumnCacheCopy With { _
                        .ColumnAction = "Add New Output", _
                        .ColumnAlias = idtsOutputColumn.Name, _
                        .ColumnName = cacheColumn.Name, _
                        .DataType = cacheColumn.DataType.ToString() _
                    }
                    mOutputColumnMappings.Add(newIdTSOutputColumn)
                End If

            End If

        Next

        'if transform was not previously mapped at all: (no output columns or input parameters saved - only transform created for the first time)
        'all columns in cache copied into output columns as "add new output"
        If mOutputColumnMappings.Count = 0 Then
            For Each cacheColumn As AdvancedLookupColumn In Me.GetAdvancedLookupCacheConnectionManager.OutputColumns
                Dim copyColumn As New OutputColumnCacheCopy
                copyColumn.ColumnName = cacheColumn.Name
                copyColumn.ColumnAlias = cacheColumn.Name
                copyColumn.ColumnAction = "Add New Output"
                copyColumn.DataType = cacheColumn.DataType.ToString()
                mOutputColumnMappings.Add(copyColumn)
            Next
        End If


        Me.GridControl1.DataSource = mOutputColumnMappings
    End Sub

    ''' <summary>
    ''' Drops parameter mappings whose cache parameter name no longer exists in the cache, for
    ''' example after the cache was redefined. Matches are collected first and removed afterwards,
    ''' so the list isn't changed while it is being enumerated.
    ''' </summary>
    Private Sub RefreshInputParametersFromCache()

        Dim inputParameters As List(Of InputParameter) = Me.GetAdvancedLookupCacheConnectionManager.InputParameters

        Dim mappingsToRemove As New List(Of DimensionMerge.DtsMappingSurfaceControlWrapper.Mapping)
        For Each mapping As DimensionMerge.DtsMappingSurfaceControlWrapper.Mapping In Me.mInputParametersList
            Dim found As Boolean = False
            For Each inputParameter As InputParameter In inputParameters
                If mapping.SecondColumnInformation.Name = inputParameter.ParameterName Then
                    found = True
                    Exit For
                End If
            Next

            If Not found Then
                mappingsToRemove.Add(mapping)
            End If
        Next

        For Each mappingToRemove As Taskfactory.DimensionMerge.DtsMappingSurfaceControlWrapper.Mapping In mappingsToRemove
            Me.mInputParametersList.Remove(mappingToRemove)
        Next

    End Sub

    ''' <summary>
    ''' Returns the first output column whose CacheColumnName property equals the given text
    ''' exactly, or Nothing.
    ''' </summary>
    Private Function FindOutputColumnBasedOnCacheColumn(ByVal columnName As String) As IDTSOutputColumn100
        For Each idtsOutputColumn As IDTSOutputColumn100 In mMetaData.OutputCollection(0).OutputColumnCollection
            Dim customProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(idtsOutputColumn.CustomPropertyCollection, "CacheColumnName")
            If Not customProperty Is Nothing Then
                If customProperty.Value.ToString() = columnName Then
                    Return idtsOutputColumn
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Attached to the mapping surface's create and delete events. Each change replaces the field
    ''' with the surface's current list, so the save uses what the user drew.
    ''' </summary>
    Private Sub ColumnMapping_Changed(ByVal sender As Object, ByVal e As EventArgs)
        Me.mInputParametersList = Me.mDtsSurfaceControlWrapper.GetMappingList()
    End Sub


    ''' <summary>
    ''' Only names are filled in, because cache parameters have no lineage ID or pipeline type.
    ''' </summary>
    Private Function ConvertManagedTypeToColumnInformationList(ByVal columns As List(Of InputParameter)) As DimensionMerge.ColumnInformationList
        Dim columnList As New DimensionMerge.ColumnInformationList
        For Each column As InputParameter In columns
            Dim newColumn As New DimensionMerge.ColumnInformation
            newColumn.Name = column.ParameterName
            columnList.Add(newColumn)
        Next
        Return columnList
    End Function

#End Region

#Region "Form Control Events"
    ''' <summary>
    ''' Choosing a different cache discards the current parameter mappings and resets the grid so
    ''' that every output column of the new cache becomes "Add New Output". Metadata is not touched
    ''' until OK. Choosing the placeholder entry changes nothing.
    ''' </summary>
    Private Sub ConnectionManagerCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectionManagerCombobox.SelectedIndexChanged

        If mIsLoading Then Return

        'if user changes the connection manager, empty out values, if any, from cache, load in new values of out from cache connection manager

        If Not ConnectionManagerCombobox.SelectedItem.ToString() = SelectConnectionManager Then

            'clear out selected columns from cache
            Me.mALConnectionManager = Nothing
            Me.mInputParametersList = New DimensionMerge.DtsMappingSurfaceControlWrapper.MappingList

            Me.GroupControl1.Enabled = True
            Me.GroupControl2.Enabled = True

            Dim cacheColumns As List(Of AdvancedLookupColumn) = Me.GetAdvancedLookupCacheConnectionManager.OutputColumns
            Dim outputColumns As New List(Of OutputColumnCacheCopy)
            For Each cacheColumn As AdvancedLookupColumn In cacheColumns
                Dim outputColumn As New OutputColumnCacheCopy
                outputColumn.ColumnName = cacheColumn.Name
                outputColumn.ColumnAlias = cacheColumn.Name
                outputColumn.ColumnAction = "Add New Output"
                outputColumn.DataType = cacheColumn.DataType.ToString()
                outputColumns.Add(outputColumn)
            Next
            Me.GridControl1.DataSource = outputColumns

            LoadDtsMappingSurface()

        End If

    End Sub

    ''' <summary>
    ''' Builds a new mapping surface wrapper around the same control from the current
    ''' mInputParametersList. Upstream columns of input 0 go on the left and the cache's input
    ''' parameters on the right.
    ''' </summary>
    Private Sub LoadDtsMappingSurface()

        'creating new mapping surface wrapper object will delete existing events and mappings
        'need to resave events
        Dim cacheInputParameters As List(Of InputParameter) = Me.GetAdvancedLookupCacheConnectionManager.InputParameters
        ' The old wrapper's handlers are detached before its mappings are cleared. Otherwise
        ' ColumnMapping_Changed could copy the emptied list into mInputParametersList just before
        ' the new wrapper reads it.
        If Not Me.mDtsSurfaceControlWrapper Is Nothing Then
            RemoveHandler mDtsSurfaceControlWrapper.AfterMappingCreated, AddressOf ColumnMapping_Changed
            RemoveHandler mDtsSurfaceControlWrapper.AfterMappingDeleted, AddressOf ColumnMapping_Changed
            Me.mDtsSurfaceControlWrapper.SuspendEvents()
            Me.mDtsSurfaceControlWrapper.RemoveAllMappings()
            Me.mDtsSurfaceControlWrapper.ResumeEvents()
            Me.mDtsSurfaceControlWrapper.RemoveAllEvents()
        End If
        Me.mDtsSurfaceControlWrapper = Nothing

        'load control between grid control columns and cache columns
        Me.mDtsSurfaceControlWrapper = New DimensionMerge.DtsMappingSurfaceControlWrapper(Me.DtsMappingSurfaceControl1, Me.ToolTip1, mMetaData.InputCollection(0).Name, _
                                                    New DimensionMerge.ColumnInformationList(mMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection), _
                                                    "Cache Columns (Input Parameters)", _
                                                    Me.ConvertManagedTypeToColumnInformationList(cacheInputParameters), _
                                                    Me.mInputParametersList)
        ' Handlers are attached only after the wrapper has been built with the existing mappings.
        AddHandler mDtsSurfaceControlWrapper.AfterMappingCreated, AddressOf ColumnMapping_Changed
        AddHandler mDtsSurfaceControlWrapper.AfterMappingDeleted, AddressOf ColumnMapping_Changed


    End Sub

    ''' <summary>
    ''' Returns the first problem found as a user message, or String.Empty when the form can be
    ''' saved. OKButton_Click saves nothing unless this returns empty.
    ''' </summary>
    Private Function ValidateForm() As String

        If ConnectionManagerCombobox.SelectedItem Is Nothing OrElse ConnectionManagerCombobox.SelectedItem.ToString() = SelectConnectionManager Then
            Return "Select a cache connection manager"
        End If

        ' Every cache parameter must be mapped. For example, a cache with two parameters and one
        ' drawn mapping gives 1 <> 2 and fails.
        If Me.mDtsSurfaceControlWrapper.GetMappingList().Count <> Me.GetAdvancedLookupCacheConnectionManager.InputParameters.Count Then
            Return "You must map all of the Input Parameters to Input Columns."
        End If

        'if action column not saved or deleted, data types should match column action data type
        Dim outputColumns As List(Of OutputColumnCacheCopy) = Me.GridControl1.DataSource
        Dim newAliases As New List(Of String)
        For Each outputColumn As OutputColumnCacheCopy In outputColumns
            Dim cacheColumn As AdvancedLookupColumn = FindCacheColumn(Me.GetAdvancedLookupCacheConnectionManager.OutputColumns, outputColumn.ColumnName)
            If outputColumn.ColumnAction = "Add New Output" Then
                ' New output columns need distinct names. Two "Add New Output" rows both aliased
                ' "Price" fail on the second row, and the comparison is case-sensitive.
                If newAliases.Contains(outputColumn.ColumnAlias) Then
                    Return String.Format("More than one new output column is named '{0}'. Please give each new output column a different alias.", outputColumn.ColumnAlias)
                End If
                newAliases.Add(outputColumn.ColumnAlias)
            End If
            ' Rows whose action names an upstream column replace that column's values. The cache
            ' column must still exist, and its data type must equal the upstream column's type;
            ' for example, DT_I4 against DT_WSTR is rejected.
            If outputColumn.ColumnAction <> "Add New Output" AndAlso outputColumn.ColumnAction <> "Ignore Output" Then
                If cacheColumn Is Nothing Then
                    Return String.Format("Cache column '{0}' no longer exists in the cache. Please set its column action to 'Ignore Output' or choose a different cache column.", outputColumn.ColumnName)
                End If
                For Each idtsInputColumn As IDTSVirtualInputColumn100 In mMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection
                    If outputColumn.ColumnAction = idtsInputColumn.Name AndAlso cacheColumn Is Nothing Then
                        Return String.Format("Cache column '{0}' no longer exists in the cache connection. Please choose a different cache column for '{1}' or set the column action to 'Ignore Output'", outputColumn.ColumnName, idtsInputColumn.Name)
                    End If
                    If outputColumn.ColumnAction = idtsInputColumn.Name AndAlso idtsInputColumn.DataType <> cacheColumn.DataType Then
                        Return String.Format("Column '{0}' with Data Type '{1}' cannot be replaced with data from cache column '{2}' with a data type of '{3}'. Please choose a different column to replace or set the column action to 'Add New Output'", idtsInputColumn.Name, idtsInputColumn.DataType.ToString(), cacheColumn.Name, cacheColumn.DataType.ToString())
                    End If
                Next
            End If
        Next

        Return String.Empty

    End Function

    ''' <summary>
    ''' Validates the form, saves the connection, resets the input columns, writes the parameter and
    ''' column settings and the error disposition, then closes with OK. Any exception is shown and
    ''' the dialog stays open.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKButton.Click


        Try

            Dim errors As String = Me.ValidateForm()

            If Not String.IsNullOrEmpty(errors) Then
                MessageHandler.ShowMessage(errors, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return
            End If

            If Not Me.ConnectionManagerCombobox.SelectedItem Is Nothing Then
                ' Stores the chosen manager both through the shared helper and directly on the
                ' CacheConnection runtime connection's ConnectionManagerID.
                SharedMethods.SaveConnectionManager(mConnections(Me.ConnectionManagerCombobox.SelectedItem.ToString()), "CacheConnection", mMetaData)
                mMetaData.RuntimeConnectionCollection("CacheConnection").ConnectionManagerID = mConnections(Me.ConnectionManagerCombobox.SelectedItem.ToString()).ID
            End If

            ' Lineage IDs are copied first because setting a column to ignored removes it from
            ' InputColumnCollection, which would break the enumeration.
            Dim allSetUsageTypes As List(Of Integer) = New List(Of Integer)
            For Each inputColumn As IDTSInputColumn100 In mMetaData.InputCollection(0).InputColumnCollection
                allSetUsageTypes.Add(inputColumn.LineageID)
            Next
            ' Every input column is dropped, so only the columns that the following save steps
            ' mark again stay selected.
            For Each lineageId As Integer In allSetUsageTypes
                mDesignTimeComponent.SetUsageType(mMetaData.InputCollection(0).ID, mMetaData.InputCollection(0).GetVirtualInput(), lineageId, DTSUsageType.UT_IGNORED)
            Next

            ' Must run before SaveColumnMappings. It clears all custom properties on input
            ' columns, so running it later would erase the CacheColumnName tags that
            ' SaveColumnMappings adds.
            SaveInputParameterMappings()
            SaveColumnMappings()
            mMetaData.InputCollection(0).ErrorRowDisposition = ErrorHandlingOption
            Me.Hide()
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Selects each mapped upstream column as read-only and tags it with the parameter name.
    ''' LoadColumnMappingsFromInputAndOutputCollections reads this tag back as a parameter mapping.
    ''' </summary>
    Private Sub SaveInputParameterMappings()

        'iterate through column mappings between input columns and cache columns (input parameters)
        'remove all custom properties in collection
        For Each columnInformation As IDTSInputColumn100 In mMetaData.InputCollection(0).InputColumnCollection
            columnInformation.CustomPropertyCollection.RemoveAll()
        Next

        For Each columnList As DimensionMerge.DtsMappingSurfaceControlWrapper.Mapping In mInputParametersList
            ' Setting the usage type creates the input column, so the lookup on the next line can
            ' find it by lineage ID.
            mDesignTimeComponent.SetUsageType(mMetaData.InputCollection(0).ID, mMetaData.InputCollection(0).GetVirtualInput(), columnList.FirstColumnInformation.LineageID, DTSUsageType.UT_READONLY)
            Dim customProperty As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(mMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(columnList.FirstColumnInformation.LineageID).CustomPropertyCollection, "InputParameterName", "", "", "", True, False)
            customProperty.Value = columnList.SecondColumnInformation.Name
        Next

    End Sub

    ''' <summary>
    ''' Writes the grid rows to metadata. Existing added output columns are renamed, replace targets
    ''' are selected read-write and renamed, and output columns are created or removed. Additions
    ''' and deletions are collected during the loop and applied afterwards, so
    ''' OutputColumnCollection isn't changed while it is being enumerated.
    ''' </summary>
    Private Sub SaveColumnMappings()

        Dim cacheColumns As List(Of AdvancedLookupColumn) = Me.GetAdvancedLookupCacheConnectionManager.Columns
        Dim outputColumns As List(Of OutputColumnCacheCopy) = CType(Me.GridControl1.DataSource, List(Of OutputColumnCacheCopy))
        Dim idtsTransformOutput As IDTSOutput100 = mMetaData.OutputCollection(0)
        Dim columnsToAdd As New Dictionary(Of String, AdvancedLookupColumn) 'key is alias of output column name is name of cache column
        Dim columnsToDelete As New List(Of Integer)

        For Each outputColumn As OutputColumnCacheCopy In outputColumns
            If outputColumn.ColumnAction <> "<ignore>" Then
                Dim found As Boolean = False
                'if output column already existed in metadata:
                '   if Column action is "add new output, then it was previously named name of cache column, saved in metadata and since added new output, checked against cache column name, not alias
                '       if name is same in both cache connection manager column and output column, then ignore, else rename metadata column
                For Each idtsTransformOutputColumn As IDTSOutputColumn100 In idtsTransformOutput.OutputColumnCollection
                    ' An "Add New Output" row matches an existing output column through its
                    ' CacheColumnName tag, not its name. That way a column keeps its identity when
                    ' the user only changes the alias.
                    If outputColumn.ColumnAction = "Add New Output" Then
                        Dim customProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(idtsTransformOutputColumn.CustomPropertyCollection, "CacheColumnName")
                        If Not customProperty Is Nothing AndAlso customProperty.Value.ToString() = outputColumn.ColumnName Then
                            found = True
                            If (idtsTransformOutputColumn.Name = outputColumn.ColumnAlias) Then
                                'no change to column name
                            Else
                                idtsTransformOutputColumn.Name = outputColumn.ColumnAlias
                            End If
                            Exit For
                        End If
                    End If
                Next
                'if column was not previously saved to metadata, something has changed due to the user interface changes, so mark the column for deletion.
                If outputColumn.ColumnAction <> "Add New Output" AndAlso outputColumn.ColumnAction <> "<ignore>" Then
                    found = True
                    Dim selectedColumnAction As New List(Of IDTSVirtualInputColumn100)
                    For Each selectedColumnObject As IDTSVirtualInputColumn100 In mMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection
                        If selectedColumnObject.Name = outputColumn.ColumnAction Then
                            selectedColumnAction.Add(selectedColumnObject)
                        End If
                    Next
                    For Each selectedColumnObject As IDTSVirtualInputColumn100 In selectedColumnAction
                        Dim lineageId As Integer = selectedColumnObject.LineageID
                        mDesignTimeComponent.SetUsageType(mMetaData.InputCollection(0).ID, mMetaData.InputCollection(0).GetVirtualInput(), lineageId, DTSUsageType.UT_READWRITE)
                        Dim idtsInputColumn As IDTSInputColumn100 = mMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(lineageId)
                        idtsInputColumn.Name = outputColumn.ColumnAlias

                        SharedMethods.CreateCustomPropertyInCollection(idtsInputColumn.CustomPropertyCollection, "CacheColumnName", "", outputColumn.ColumnName, "", True, False)

                    Next

                    ' Once a cache column replaces an upstream column, any output column that was
                    ' added earlier for the same cache column is queued for removal. It is
                    ' searched by alias first, then by cache column name.
                    Dim outputColumnObject As IDTSOutputColumn100 = FindOutputColumnBasedOnCacheColumn(outputColumn.ColumnAlias)
                    If Not outputColumnObject Is Nothing Then
                        columnsToDelete.Add(outputColumnObject.ID)
                    Else
                        outputColumnObject = FindOutputColumnBasedOnCacheColumn(outputColumn.ColumnName)
                        If Not outputColumnObject Is Nothing Then
                            columnsToDelete.Add(outputColumnObject.ID)
                        End If
                    End If
                End If

                ' Only "Add New Output" rows with no output column tagged with their cache column
                ' get here. The dictionary is keyed by alias; ValidateForm rejects two such rows with
                ' the same alias before anything is written.
                If Not found Then
                    ' The dictionary is keyed by alias, and the value is the cache column that
                    ' supplies the type.
                    Dim selectedCacheColumn As AdvancedLookupColumn = FindCacheColumn(cacheColumns, outputColumn.ColumnName)
                    columnsToAdd.Add(outputColumn.ColumnAlias, selectedCacheColumn)
                End If

            End If
        Next

        'to create column: get column name from grid column dropdown, map to cache column, use cache column to set data type.
        For Each columnToAdd As KeyValuePair(Of String, AdvancedLookupColumn) In columnsToAdd
            Dim selectedCacheColumn As AdvancedLookupColumn = FindCacheColumn(cacheColumns, columnToAdd.Value.Name)

            ' The new output column copies the cache column's type, length, precision, scale and
            ' code page. Its tag lets later loads and saves find it again.
            Dim newIdTSOutputColumn As IDTSOutputColumn100 = idtsTransformOutput.OutputColumnCollection.New
            newIdTSOutputColumn.Name = columnToAdd.Key
            newIdTSOutputColumn.SetDataTypeProperties(selectedCacheColumn.DataType, selectedCacheColumn.Length, selectedCacheColumn.Precision, selectedCacheColumn.Scale, selectedCacheColumn.CodePage)
            SharedMethods.CreateCustomPropertyInCollection(newIdTSOutputColumn.CustomPropertyCollection, "CacheColumnName", "", selectedCacheColumn.Name, "", True, False)
        Next

        ' Removal by ID happens after all additions. IDs collected in the loop refer to columns
        ' that existed before any change.
        For Each outputColumnID As Integer In columnsToDelete
            idtsTransformOutput.OutputColumnCollection.RemoveObjectByID(outputColumnID)
        Next

    End Sub

    ''' <summary>
    ''' Linear search by exact, case-sensitive name. Returns the first match or Nothing.
    ''' </summary>
    Private Function FindCacheColumn(ByVal cacheColumns As List(Of AdvancedLookupColumn), ByVal columnName As String) As AdvancedLookupColumn
        For Each cacheColumn As AdvancedLookupColumn In cacheColumns
            If cacheColumn.Name = columnName Then
                Return cacheColumn
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves the manager from the combo box selection on first use and keeps it for later calls.
    ''' Returns Nothing when no connection has the selected name. The cast assumes the connection's
    ''' inner object is an advanced lookup cache manager.
    ''' </summary>
    Private Function GetAdvancedLookupCacheConnectionManager() As AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager
        If mALConnectionManager Is Nothing Then
            Dim cm As ConnectionManager = GetConnectionManagerByName(ConnectionManagerCombobox.SelectedItem.ToString(), mConnections)
            If Not cm Is Nothing Then
                mALConnectionManager = CType(cm.InnerObject, AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
            End If
        End If

        Return mALConnectionManager
    End Function

    Private Sub RefreshCacheButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RefreshCacheButton.Click
        Me.RefreshMetadata()
    End Sub

    ''' <summary>
    ''' Reconciles the grid and parameter mappings with the cache's current definition. It is used
    ''' on load and by the refresh button.
    ''' </summary>
    Private Sub RefreshMetadata()

        Try
            If ConnectionManagerCombobox.SelectedItem.ToString() = SelectConnectionManager Then
                Return
            End If


            Dim cacheColumns As List(Of AdvancedLookupColumn) = Me.GetAdvancedLookupCacheConnectionManager.OutputColumns

            Dim mappingsToRemove As New List(Of OutputColumnCacheCopy)
            Dim gridDataSource As List(Of OutputColumnCacheCopy) = CType(Me.GridControl1.DataSource, List(Of OutputColumnCacheCopy))
            For Each mergeInputColumn As OutputColumnCacheCopy In gridDataSource
                Dim found As Boolean = False
                For Each cacheColumn As AdvancedLookupColumn In cacheColumns
                    If cacheColumn.Name = mergeInputColumn.ColumnName Then
                        found = True
                        Exit For
                    End If
                Next

                If Not found Then
                    mappingsToRemove.Add(mergeInputColumn)

                End If
            Next

            ' Only "Add New Output" rows for vanished cache columns are removed, together with
            ' their output column. Rows that replace an upstream column stay in the grid, so
            ' ValidateForm reports them.
            Dim columnsToRemove As New List(Of Integer)
            For Each mappingToRemove As OutputColumnCacheCopy In mappingsToRemove
                If mappingToRemove.ColumnAction = "Add New Output" Then
                    Dim column As IDTSOutputColumn100 = FindOutputColumnBasedOnCacheColumn(mappingToRemove.ColumnName)
                    If Not column Is Nothing Then
                        columnsToRemove.Add(column.ID)
                    End If
                    gridDataSource.Remove(mappingToRemove)
                End If
            Next

            'this refreshes the output columns that were added on grid (not yet in metadata - add new output action)
            'add to grid if not in grid.
            For Each cacheColumn As AdvancedLookupColumn In cacheColumns
                Dim found As Boolean = False
                For Each outputColumn As OutputColumnCacheCopy In gridDataSource
                    If cacheColumn.Name = outputColumn.ColumnName Then
                        found = True
                        outputColumn.DataType = cacheColumn.DataType.ToString()
                        Exit For
                    End If
                Next

                If Not found Then
                    Dim newColumn As New OutputColumnCacheCopy
                    newColumn.ColumnName = cacheColumn.Name
                    newColumn.ColumnAlias = cacheColumn.Name
                    newColumn.ColumnAction = "Ignore Output"
                    newColumn.DataType = cacheColumn.DataType.ToString()
                    gridDataSource.Add(newColumn)
                End If
            Next

            ' These output columns are removed from the component immediately, not when OK is
            ' clicked.
            For Each columnToRemove As Integer In columnsToRemove
                mMetaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(columnToRemove)
            Next

            Me.GridControl1.DataSource = gridDataSource
            Me.GridView1.RefreshData()

            Dim inputParameters As List(Of InputParameter) = Me.GetAdvancedLookupCacheConnectionManager.InputParameters

            ' Same pruning as RefreshInputParametersFromCache. Afterwards the surface is rebuilt
            ' so that it shows only parameters the cache still defines.
            Dim parameterMappingsToRemove As New List(Of DimensionMerge.DtsMappingSurfaceControlWrapper.Mapping)
            For Each mapping As DimensionMerge.DtsMappingSurfaceControlWrapper.Mapping In Me.mInputParametersList
                Dim found As Boolean = False
                For Each inputParameter As InputParameter In inputParameters
                    If mapping.SecondColumnInformation.Name = inputParameter.ParameterName Then
                        found = True
                        Exit For
                    End If
                Next

                If Not found Then
                    parameterMappingsToRemove.Add(mapping)
                End If
            Next

            For Each mappingToRemove As Taskfactory.DimensionMerge.DtsMappingSurfaceControlWrapper.Mapping In parameterMappingsToRemove
                Me.mInputParametersList.Remove(mappingToRemove)
            Next

            LoadDtsMappingSurface()

        Catch ex As Exception
            MessageHandler.ShowMessage("Could not refresh cache column metadata: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
#End Region

End Class
End Namespace
