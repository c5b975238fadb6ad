' Implements an Integration Services data-flow transform that looks up each incoming row in an
' advanced lookup cache connection manager and routes the row to a matched or a non-matched
' output. At design time, ProvideComponentProperties builds one input, two synchronous outputs and
' an error output. Validate and ReinitializeMetaData check or prune the "InputParameterName" and
' "CacheColumnName" custom properties on columns against the cache's parameter and column lists.
' At run time, AcquireConnections must set mAdvancedConnection before PreExecute, which builds the
' parameter mappings and a cache-column-to-buffer-index dictionary. ProcessInput reads that shared
' state for every row: it turns mapped values into strings, calls the cache search, and either
' copies returned values into the buffer or handles the miss according to the input's error row
' disposition.
Imports System.Collections.Generic
Imports System.Text
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager
Imports ZENMEFEN.TaskFactory.DimensionMerge
Imports ZENMEFEN.TaskFactory.ProjectSettings


Namespace AdvancedLookupTransform
    ''' <summary>
    ''' AdvancedLookupTransform
    ''' </summary>
    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    <DtsPipelineComponent(DisplayName:="TF Advanced Lookup Transform", Description:="", UITypeName:="ZENMEFEN.TaskFactory.AdvancedLookupTransform.UI.AdvancedLookupTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", IconResource:="ZENMEFEN.TaskFactory.AdvancedLookup.ico", ComponentType:=ComponentType.Transform)>
    Public Class AdvancedLookupTransform
        Inherits BasePipelineComponent

#Region "Private members"

        ''' <summary>
        ''' Filled from runtime connection index 0 in AcquireConnections; its InnerObject supplies
        ''' mAdvancedConnection.
        ''' </summary>
        Private mConnectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = Nothing
        ''' <summary>
        ''' Used by Validate, PreExecute, ProcessInput and ReinitializeMetaData. It stays Nothing
        ''' until AcquireConnections succeeds, and while it is Nothing, Validate skips every mapping
        ''' check.
        ''' </summary>
        Private mAdvancedConnection As AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager
        ''' <summary>
        ''' Pairs of (pipeline input column, cache input parameter), built in PreExecute. Their
        ''' order is the order of the InputParameterSearch array that ProcessInput builds for each
        ''' row.
        ''' </summary>
        Private mParameterMappingsList As DtsMappingSurfaceControlWrapper.MappingList
        ''' <summary>
        ''' One entry per cache column that the component writes. ColumnAction holds either the
        ''' input column's name for pass-through columns or the literal "Add New Output" for new
        ''' output columns, and PreExecute compares against those strings.
        ''' </summary>
        Private mOutputColumnMappings As List(Of OutputColumnCacheCopy)
        ''' <summary>
        ''' Copied from the input's ErrorRowDisposition in PreExecute. ProcessInput uses it to
        ''' decide what happens to a row that has no cache match.
        ''' </summary>
        Private mErrorRowDisposition As DTSRowDisposition = DTSRowDisposition.RD_RedirectRow
        ''' <summary>
        ''' IDs of outputs 0 and 1, read in PreExecute and passed to DirectRow for each row.
        ''' </summary>
        Private mMatchedOutputID As Integer = 0
        Private mNonNonOutputID As Integer = 0
        ''' <summary>
        ''' Set in PreExecute when the component name ends in "--DEBUG", then handed to the cache
        ''' connection manager.
        ''' </summary>
        Private mDebugMode As Boolean = False

        ''' <summary>
        ''' Keyed by cache column name and holding the buffer index of the column that receives that
        ''' cache value. Dictionary.Add throws in PreExecute if two pipeline columns map to the same
        ''' cache column.
        ''' </summary>
        Private mOutputBufferIndexes As Dictionary(Of String, Integer)
        ''' <summary>
        ''' Cache column names in the order they were added to mOutputBufferIndexes. On an ignored
        ''' miss, ProcessInput walks this list to null every column it would otherwise fill.
        ''' </summary>
        Private mOutputColumnNames As List(Of String)

#End Region

#Region "Connection manager"

        ' Get the connection manager.
        Public Overrides Sub AcquireConnections(ByVal transaction As Object)
            ' The lookup by the name "CacheConnection" throws if no runtime connection has that
            ' name. The Catch fires the error and rethrows it as an HRESULT exception, so the
            ' component stops instead of continuing with a Nothing connection.
            Dim runtimeConnection As IDTSRuntimeConnection100 = Nothing
            Try
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection("CacheConnection")
            Catch ex As Exception
                ' The input name was not found in the collection
                ErrorSupport.FireErrorWithArgs(-1071611878, False, "CacheConnection")
                Throw New PipelineComponentHResultException(-1071611878)
            End Try
            ' A runtime connection with no connection manager assigned is reported by its
            ' ConnectionManagerID.
            If runtimeConnection.ConnectionManager Is Nothing Then
                ErrorSupport.FireErrorWithArgs(-1071611877, False, runtimeConnection.ConnectionManagerID)
                Throw New PipelineComponentHResultException(-1071611877)
            End If
            ' Index 0 matches the single runtime connection created in ProvideComponentProperties.
            ' If this returns Nothing, mAdvancedConnection keeps whatever value it already had.
            mConnectionManager = GetConnectionManager(0)
            If mConnectionManager IsNot Nothing Then
                Try
                    ' DirectCast throws if the inner object is another type. The Catch then
                    ' reports the wrong connection manager type and rethrows.
                    mAdvancedConnection = DirectCast(mConnectionManager.InnerObject, AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
                Catch ex As InvalidCastException
                    ComponentMetaData.FireError(7, "", "The selected connection manager is not an Advanced Lookup Cache connection manager.", "", 0, Nothing)
                    Throw
                End Try
            End If
        End Sub

        ' Set the correct output column data type when the lineage buffer
        ' has been converted to an output column. Each output column is
        ' handled as if it was an input column.
        Public Overrides Sub SetOutputColumnDataTypeProperties(ByVal outputID As Integer, ByVal outputColumnID As Integer, ByVal dataType As DataType, ByVal length As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal codePage As Integer)
            ' The requested type, length, precision, scale and code page are applied to the output
            ' column as given, without checks, so the designer can retype any output column.
            ComponentMetaData.OutputCollection.GetObjectByID(outputID).OutputColumnCollection.GetObjectByID(outputColumnID).SetDataTypeProperties(dataType, length, precision, scale, codePage)
        End Sub

#End Region


#Region "Validate"

        Public Overrides Function Validate() As DTSValidationStatus
            ' The license check runs before any metadata is inspected.
            Licensing.CheckLicense("IsAdvancedLookupTransformEnabled")

            ' Exactly one input is expected; any other count requests new metadata rather than
            ' reporting the component as broken.
            If ComponentMetaData.InputCollection.Count <> 1 Then
                ComponentMetaData.FireError(7, "", "Incorrect number of inputs", "", 0, Nothing)
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            If Not ComponentMetaData.AreInputColumnsValid Then
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            ' Checks only the first runtime connection, the one ProvideComponentProperties
            ' creates.
            If ComponentMetaData.RuntimeConnectionCollection(0).ConnectionManager Is Nothing Then
                ComponentMetaData.FireError(7, "", "Please select a connection manager", "", 0, Nothing)
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            ' When the cache manager has not been acquired, every mapping check below is skipped
            ' and the component reports itself valid.
            If (mAdvancedConnection Is Nothing) Then
                Return DTSValidationStatus.VS_ISVALID
            End If

            ' Check that all pipeline columns are mapped to a valid column in the cache connection manager
            For Each inputColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection

                ' Columns without an "InputParameterName" property are not lookup keys and are
                ' skipped. Names are compared with ignoreCase True, so "CustomerId" matches a
                ' cache parameter "CUSTOMERID".
                Dim PropID As IDTSCustomPropertyCollection100 = inputColumn.CustomPropertyCollection
                Dim InputParamName As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(PropID, "InputParameterName")

                If (InputParamName IsNot Nothing) Then

                    Dim IsValidInputParameter As Boolean = False

                    For Each cacheInputParameter As InputParameter In mAdvancedConnection.InputParameters
                        If String.Compare(InputParamName.Value.ToString(), cacheInputParameter.ParameterName, True) = 0 Then
                            IsValidInputParameter = True
                            Exit For
                        End If
                    Next

                    If Not IsValidInputParameter Then
                        ComponentMetaData.FireError(7, "", String.Format("Input column '{0}' is mapped to the parameter '{1}' from the cache connection manager. '{1}' parameter cannot be found in cache connection manager input parameters.", inputColumn.Name, InputParamName.Value), "", 0, Nothing)
                        Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                    End If
                End If
            Next


            ' Check that all input parameters are mapped to the task
            For Each cacheInputParameter As InputParameter In mAdvancedConnection.InputParameters
                ' This is the reverse check: every cache input parameter must be mapped by at
                ' least one input column. The first unmapped parameter ends validation.
                Dim IsInputParameterMapped = False
                For Each Field As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection

                    Dim PropID As IDTSCustomPropertyCollection100 = Field.CustomPropertyCollection
                    Dim InputParamName As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(PropID, "InputParameterName")

                    If InputParamName IsNot Nothing AndAlso String.Compare(InputParamName.Value.ToString(), cacheInputParameter.ParameterName, True) = 0 Then
                        IsInputParameterMapped = True
                        Exit For
                    End If

                Next

                If Not IsInputParameterMapped Then
                    ComponentMetaData.FireError(7, "", String.Format("Input parameter '{0}' is not mapped to an input column.", cacheInputParameter.ParameterName), "", 0, Nothing)
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If
            Next

            ' Check that all pipeline columns are mapped to an input column
            For Each field As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                ' Pass-through input columns must name a cache output column. FindCacheColumn
                ' compares with the = operator rather than the ignoreCase String.Compare used for
                ' parameters. A miss here returns VS_ISBROKEN rather than VS_NEEDSNEWMETADATA.
                Dim PropID As IDTSCustomPropertyCollection100 = field.CustomPropertyCollection
                Dim CacheColName As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(PropID, "CacheColumnName")
                If CacheColName IsNot Nothing Then
                    If FindCacheColumn(mAdvancedConnection.OutputColumns, CacheColName.Value.ToString()) Is Nothing Then
                        ComponentMetaData.FireError(7, "", String.Format("Input column '{0}' is mapped to the '{1}' column from the cache connection manager. '{1}' column cannot be found in cache connection manager columns.", field.Name, CacheColName.Value), "", 0, Nothing)
                        Return DTSValidationStatus.VS_ISBROKEN
                    End If
                End If
            Next

            ' Check that all output columns are mapped to an output column
            For Each field As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                ' Only output 0, the matched output, is checked, because it is the only output
                ' whose columns receive cache values in PreExecute and ProcessInput.
                Dim PropID As IDTSCustomPropertyCollection100 = field.CustomPropertyCollection
                Dim CacheColName As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(PropID, "CacheColumnName")
                If CacheColName IsNot Nothing Then
                    If FindCacheColumn(mAdvancedConnection.OutputColumns, CacheColName.Value.ToString()) Is Nothing Then
                        ComponentMetaData.FireError(7, "", String.Format("Output column '{0}' is mapped to the '{1}' column from the cache connection manager. '{1}' column cannot be found in cache connection manager columns.", field.Name, CacheColName.Value), "", 0, Nothing)
                        Return DTSValidationStatus.VS_ISBROKEN
                    End If
                End If
            Next

            ' Valid only after all four loops pass. Each loop returns on the first problem, so
            ' only one error is fired per validation.
            Return DTSValidationStatus.VS_ISVALID

        End Function

        ''' <summary>
        ''' Nothing is released, so mAdvancedConnection stays set between calls.
        ''' </summary>
        Public Overrides Sub ReleaseConnections()

        End Sub

#End Region ' "Validate"

#Region "Provide Component Properties"

        ''' <summary>
        ''' ProvideComponentProperties
        ''' Set properties on the component and define outputs, inputs and external connections.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()
            ' Everything is cleared first, so calling this again does not accumulate inputs,
            ' outputs or custom properties.
            MyBase.RemoveAllInputsOutputsAndCustomProperties()

            ComponentMetaData.Name = "TF Advanced Lookup Transform"
            ComponentMetaData.Description = ""
            ComponentMetaData.ContactInfo = "Advanced Lookup Transform; Sample Vendor, Inc; Task Factory (c) 2009 - 2016 Sample Vendor, Inc; http://www.samplevendor.example;support@samplevendor.example"

            'add runtime connections
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            ' The single runtime connection gets the name "CacheConnection", which
            ' AcquireConnections looks up.
            Dim runtimeConnection As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.[New]()
            runtimeConnection.Name = "CacheConnection"
            runtimeConnection.Description = "Connection for the lookup"

            SetComponentVersion()

            ' Source input
            Dim input As IDTSInput100 = ComponentMetaData.InputCollection.[New]()
            input.Name = "Input"
            input.ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow
            ' With HasSideEffects set, the data flow engine does not remove the component when
            ' none of its outputs are attached.
            input.HasSideEffects = True

            ' Matched sync output. 
            Dim output1 As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
            output1.Name = "Matched Output"
            ' Both outputs are synchronous with the input and share exclusion group 1, so each row
            ' is sent by DirectRow to exactly one of them. Creation order fixes index 0 as matched
            ' and index 1 as non-matched, which PreExecute relies on.
            output1.SynchronousInputID = input.ID
            output1.ExclusionGroup = 1
            output1.ErrorOrTruncationOperation = "An error occurred"
            output1.ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow

            Dim output2 As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
            output2.Name = "Non-Matched Output"
            output2.SynchronousInputID = input.ID
            output2.ExclusionGroup = 1

            ' The error output is added third, so it sits at index 2, which the next line relies
            ' on.
            MyBase.AddErrorOutput("Error Output", input.ID, 1)

            ' Create the error output columns
            Dim oc As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(2).OutputColumnCollection.[New]()
            oc.Name = "ErrorDescription"
            oc.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)

            ' UsesDispositions exposes the input's ErrorRowDisposition for editing; its value
            ' selects the miss handling in ProcessInput.
            ComponentMetaData.UsesDispositions = True
            ComponentMetaData.ValidateExternalMetadata = True
        End Sub 'ProvideComponentProperties

#End Region

#Region "Pre-execute"
        ''' <summary>
        ''' Copies the name, lineage ID and type details of an input column into a
        ''' ColumnInformation. BufferIndex is left unset here and filled later in PreExecute.
        ''' </summary>
        Private Function ConvertInputColumnToColumnInformation(inputColumn As IDTSInputColumn100) As ColumnInformation
            Dim colInfo = New ColumnInformation
            colInfo.Name = inputColumn.Name
            colInfo.LineageID = inputColumn.LineageID
            colInfo.DataType = inputColumn.DataType
            colInfo.CodePage = inputColumn.CodePage
            colInfo.Length = inputColumn.Length
            colInfo.Precision = inputColumn.Precision
            colInfo.Scale = inputColumn.Scale
            Return colInfo
        End Function

        ''' <summary>
        ''' Load The Mappings Of the Input Columns to the Output Columns
        ''' </summary>
        Private Sub LoadColumnMappingsFromInputAndOutputCollections()

            ' Both lists are rebuilt from scratch on each call, so the mappings always reflect the
            ' current column custom properties.
            mParameterMappingsList = New DtsMappingSurfaceControlWrapper.MappingList()

            'Create the list of Output Columns.
            mOutputColumnMappings = New List(Of OutputColumnCacheCopy)

            For Each inputColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection

                Dim PropID As IDTSCustomPropertyCollection100 = inputColumn.CustomPropertyCollection
                Dim InputParamName As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(PropID, "InputParameterName")

                'this input column is mapped to an input parameter
                If (InputParamName IsNot Nothing) Then
                    Dim inputColInfo = ConvertInputColumnToColumnInformation(inputColumn)
                    ' The parameter side has no pipeline column. It takes the input column's data
                    ' type and gets lineage ID -1, and only its Name is read at run time.
                    Dim inputParamColInfo = New ColumnInformation()
                    inputParamColInfo.Name = InputParamName.Value.ToString()
                    inputParamColInfo.DataType = inputColInfo.DataType
                    inputParamColInfo.LineageID = -1

                    mParameterMappingsList.AddMapping(inputColInfo, inputParamColInfo)
                End If

                ' The same input column can be both a lookup key and a pass-through target, so
                ' both properties are checked independently.
                PropID = inputColumn.CustomPropertyCollection
                Dim CacheColName As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(PropID, "CacheColumnName")

                'this input column is mapped to a cache column
                If (CacheColName IsNot Nothing) Then
                    ' Cache columns that no longer exist in the connection manager are skipped
                    ' without error here; Validate is what reports them.
                    Dim cacheCol = FindCacheColumn(mAdvancedConnection.OutputColumns, CacheColName.Value.ToString())
                    If cacheCol IsNot Nothing Then
                        Dim cacheMapping = New OutputColumnCacheCopy()
                        ' Storing the input column's name in ColumnAction marks this as a
                        ' pass-through mapping. PreExecute treats any value other than "Add New
                        ' Output" and "<ignore>" that way.
                        cacheMapping.ColumnAction = inputColumn.Name
                        cacheMapping.ColumnAlias = inputColumn.Name
                        cacheMapping.ColumnName = cacheCol.Name
                        ' The cache data type is kept as its string form.
                        cacheMapping.DataType = cacheCol.DataType.ToString()

                        mOutputColumnMappings.Add(cacheMapping)
                    End If
                End If

            Next

            ' Columns of the matched output that carry a cache mapping are marked "Add New
            ' Output", so PreExecute finds them among the output columns.
            For Each outputColumn As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection

                Dim PropID As IDTSCustomPropertyCollection100 = outputColumn.CustomPropertyCollection
                Dim CacheColName As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(PropID, "CacheColumnName")

                'this ouput column is mapped to a cache column
                If (CacheColName IsNot Nothing) Then
                    Dim cacheCol = FindCacheColumn(mAdvancedConnection.OutputColumns, CacheColName.Value.ToString())
                    If cacheCol IsNot Nothing Then
                        Dim cacheMapping = New OutputColumnCacheCopy()
                        cacheMapping.ColumnAction = "Add New Output"
                        cacheMapping.ColumnAlias = outputColumn.Name
                        cacheMapping.ColumnName = cacheCol.Name
                        cacheMapping.DataType = cacheCol.DataType.ToString()

                        mOutputColumnMappings.Add(cacheMapping)
                    End If
                End If

            Next

        End Sub

        ''' <summary>
        ''' Find Cache Column
        ''' </summary>
        ''' <param name="cacheColumns">Cache Columns</param>
        ''' <param name="columnName">Column Name</param>
        ''' <returns>Advanced Lookup Column</returns>
        Private Function FindCacheColumn(cacheColumns As List(Of AdvancedLookupColumn), columnName As String) As AdvancedLookupColumn

            ' Linear scan that returns the first cache column whose Name equals columnName under
            ' the = operator, or Nothing when there is no match or the list is empty.
            For Each col As AdvancedLookupColumn In cacheColumns
                If col.Name = columnName Then
                    Return col
                End If
            Next

            Return Nothing
        End Function

        'Load the cache into memory
        Public Overrides Sub PreExecute()
            ' Debug mode is turned on only by naming the component with a "--DEBUG" suffix.
            If ComponentMetaData.Name.EndsWith("--DEBUG") Then
                mDebugMode = True
            End If

            ' Output indexes 0 and 1 are the matched and non-matched outputs created in
            ' ProvideComponentProperties.
            mMatchedOutputID = ComponentMetaData.OutputCollection(0).ID
            mNonNonOutputID = ComponentMetaData.OutputCollection(1).ID

            ' Only the input's disposition is read; the dispositions set on the outputs are not
            ' used at run time.
            mErrorRowDisposition = ComponentMetaData.InputCollection(0).ErrorRowDisposition

            ' Determine Match/Non-Match Mappings
            LoadColumnMappingsFromInputAndOutputCollections()

            ' Associate Input Lineage Id's With Buffer Index
            For Each parameterColumnMapping In mParameterMappingsList
                ' Lineage IDs are resolved to buffer positions once here, so ProcessInput can
                ' index the buffer directly for each row. This must run after the mappings are
                ' loaded and before InitializeSearch receives them.
                parameterColumnMapping.FirstColumnInformation.BufferIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, parameterColumnMapping.FirstColumnInformation.LineageID)
            Next parameterColumnMapping

            ' Debug mode and, in debug only, the component metadata are handed to the connection
            ' manager before its search is initialized.
            mAdvancedConnection.DebugMode = mDebugMode

            If mDebugMode Then
                mAdvancedConnection.ComponentMetadata = ComponentMetaData
            End If

            ' Receives the mapping list with every BufferIndex already filled.
            mAdvancedConnection.InitializeSearch(mParameterMappingsList)

            mOutputBufferIndexes = New Dictionary(Of String, Integer)
            mOutputColumnNames = New List(Of String)

            ' For each cache mapping, this finds the pipeline column that receives the value and
            ' records its buffer index under the cache column name, together with the name in
            ' mOutputColumnNames.
            For Each outputColumnMapping As OutputColumnCacheCopy In mOutputColumnMappings

                ' New output columns are synchronous with the input, so their lineage IDs are
                ' looked up in the input buffer.
                If outputColumnMapping.ColumnAction = "Add New Output" Then
                    'Add New Output
                    For Each output As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                        Dim PropID As IDTSCustomPropertyCollection100 = output.CustomPropertyCollection
                        Dim CacheColName As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(PropID, "CacheColumnName")

                        'this ouput column is mapped to a cache column
                        If (CacheColName IsNot Nothing AndAlso CacheColName.Value.ToString() = outputColumnMapping.ColumnName) Then
                            ' The first output column mapped to this cache column wins, and Exit
                            ' For stops the scan.
                            mOutputBufferIndexes.Add(CacheColName.Value.ToString(), BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, output.LineageID))
                            mOutputColumnNames.Add(CacheColName.Value.ToString())
                            Exit For
                        End If
                    Next output
                Else
                    If outputColumnMapping.ColumnAction <> "Add New Output" AndAlso outputColumnMapping.ColumnAction <> "<ignore>" Then

                        ' Pass-through: the cache value overwrites the input column that is mapped
                        ' to the same cache column.
                        For Each input As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection

                            Dim PropID As IDTSCustomPropertyCollection100 = input.CustomPropertyCollection
                            Dim CacheColName As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(PropID, "CacheColumnName")

                            'this input column is mapped to a cache column
                            If (CacheColName IsNot Nothing AndAlso CacheColName.Value.ToString() = outputColumnMapping.ColumnName) Then
                                mOutputBufferIndexes.Add(CacheColName.Value.ToString(), BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, input.LineageID))
                                mOutputColumnNames.Add(CacheColName.Value.ToString())
                                Exit For
                            End If

                        Next input

                    End If
                End If
            Next outputColumnMapping

        End Sub 'PreExecute

#End Region

#Region "Processing"

        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
            ' The array is sized to the parameter count and reused for every row, with each
            ' element replaced per row. With zero mappings, Count - 1 is -1, which gives an empty
            ' array.
            Dim InputParameters = New InputParameterSearch(mParameterMappingsList.Count - 1) {}

            While (buffer.NextRow())

                ' Parameter values are built in mapping order, so InputParameters(i) lines up with
                ' mParameterMappingsList(i).
                For i As Integer = 0 To mParameterMappingsList.Count - 1
                    Dim parameterInput = New InputParameterSearch

                    parameterInput.ParameterName = mParameterMappingsList(i).SecondColumnInformation.Name

                    ' A DBNull or Nothing buffer value leaves String.Empty as the value sent to
                    ' the search.
                    Dim convertedRowValue As String = String.Empty

                    If Not Information.IsDBNull(buffer(mParameterMappingsList(i).FirstColumnInformation.BufferIndex)) Then
                        If Not Information.IsNothing(buffer(mParameterMappingsList(i).FirstColumnInformation.BufferIndex)) Then
                            ' DT_DBDATE, DT_DBTIMESTAMP and DT_DATE go through Convert.ToDateTime
                            ' and the format "yyyy-MM-dd'T'HH:mm:ss.fff". That gives a four-digit
                            ' year, two-digit month and day, a literal T, and a 24-hour time with
                            ' three-digit milliseconds.
                            If mParameterMappingsList(i).FirstColumnInformation.DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE Then
                                convertedRowValue = (Convert.ToDateTime(buffer(mParameterMappingsList(i).FirstColumnInformation.BufferIndex))).ToString("yyyy-MM-dd'T'HH:mm:ss.fff")
                            ElseIf mParameterMappingsList(i).FirstColumnInformation.DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP Then
                                convertedRowValue = (Convert.ToDateTime(buffer(mParameterMappingsList(i).FirstColumnInformation.BufferIndex))).ToString("yyyy-MM-dd'T'HH:mm:ss.fff")
                            ElseIf mParameterMappingsList(i).FirstColumnInformation.DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE Then
                                convertedRowValue = (Convert.ToDateTime(buffer(mParameterMappingsList(i).FirstColumnInformation.BufferIndex))).ToString("yyyy-MM-dd'T'HH:mm:ss.fff")
                            ElseIf mParameterMappingsList(i).FirstColumnInformation.DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP2 OrElse (mParameterMappingsList(i).FirstColumnInformation.DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME OrElse mParameterMappingsList(i).FirstColumnInformation.DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME2) Then
                                convertedRowValue = buffer(mParameterMappingsList(i).FirstColumnInformation.BufferIndex).ToString()
                            Else
                                convertedRowValue = buffer(mParameterMappingsList(i).FirstColumnInformation.BufferIndex).ToString()
                            End If
                        End If
                    End If

                    parameterInput.Value = convertedRowValue

                    InputParameters(i) = parameterInput
                Next

                ' Nothing means no match. Otherwise, the search returns a list of cache column
                ' name and value pairs.
                Dim results As List(Of KeyValuePair(Of String, Object)) = mAdvancedConnection.ExecuteConnectedSearch(InputParameters)

                If results Is Nothing Then
                    'when results is nothing the values not matched

                    If (mErrorRowDisposition = DTSRowDisposition.RD_FailComponent) Then
                        ' Fail component: every parameter is listed as name=value followed by "|",
                        ' for example "CustomerId=42|Region=West|". The row values come from the
                        ' buffer rather than from the converted strings. The component then throws
                        ' and stops.
                        Dim sb = New StringBuilder()
                        For i As Integer = 0 To mParameterMappingsList.Count - 1
                            sb.AppendFormat("{0}={1}|", mParameterMappingsList(i).SecondColumnInformation.Name, buffer(mParameterMappingsList(i).FirstColumnInformation.BufferIndex))
                        Next
                        ComponentMetaData.FireError(0, "Advanced Lookup Transform", "Component Is Set To Fail Component And No Rows Were Found. Parameters: " + sb.ToString(), "", 0, Nothing)
                        Throw New PipelineComponentHResultException(-1073655803)
                    End If

                    ' Redirect: an unmatched row goes to the non-matched output with its columns
                    ' unchanged.
                    If (mErrorRowDisposition = DTSRowDisposition.RD_RedirectRow) Then
                        buffer.DirectRow(mNonNonOutputID)
                    End If

                    ' Ignore failure: every column that a match would fill is set to null,
                    ' including pass-through input columns, and the row still goes to the matched
                    ' output.
                    If (mErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure) Then

                        If mOutputColumnNames IsNot Nothing Then
                            For Each colName As String In mOutputColumnNames
                                buffer.SetNull(mOutputBufferIndexes(colName))
                            Next
                        End If

                        buffer.DirectRow(mMatchedOutputID)
                    End If

                Else
                    ' when results is not nothing the row was matched
                    For Each setColumnValue As KeyValuePair(Of String, Object) In results
                        ' Result keys with no recorded buffer index are ignored. A DBNull result
                        ' is written with SetNull.
                        If setColumnValue.Value Is DBNull.Value Then
                            If mOutputBufferIndexes.ContainsKey(setColumnValue.Key) Then
                                buffer.SetNull(mOutputBufferIndexes(setColumnValue.Key))
                            End If
                        Else
                            If mOutputBufferIndexes.ContainsKey(setColumnValue.Key) Then

                                ' Non-null values are assigned as objects into the receiving
                                ' buffer column.
                                buffer(mOutputBufferIndexes(setColumnValue.Key)) = setColumnValue.Value
                            End If
                        End If
                    Next setColumnValue

                    ' Every matched row goes to the matched output, whatever the disposition is.
                    buffer.DirectRow(mMatchedOutputID)
                End If

            End While

        End Sub 'ProcessInput 

#End Region

#Region "Control flow methods"
        ''' <summary>
        ''' Depends on mAdvancedConnection having been set, because each pass reads its
        ''' OutputColumns. These first two passes remove "CacheColumnName" properties that point at
        ''' cache columns the connection manager no longer has.
        ''' </summary>
        Public Overrides Sub ReinitializeMetaData()
            ' Remove invalid column references
            'delete any column mappings that could not be found again
            For Each inputColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                Dim PropID As IDTSCustomPropertyCollection100 = inputColumn.CustomPropertyCollection
                Dim CacheColName As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(PropID, "CacheColumnName")

                If CacheColName IsNot Nothing AndAlso FindCacheColumn(mAdvancedConnection.OutputColumns, CacheColName.Value.ToString()) Is Nothing Then
                    inputColumn.CustomPropertyCollection.RemoveObjectByID(CacheColName.ID)
                End If
            Next inputColumn


            ' Output columns only lose the stale property here; the loop below then deletes them.
            For Each outputColumn As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                Dim PropID As IDTSCustomPropertyCollection100 = outputColumn.CustomPropertyCollection
                Dim CacheColName As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(PropID, "CacheColumnName")

                If CacheColName IsNot Nothing AndAlso FindCacheColumn(mAdvancedConnection.OutputColumns, CacheColName.Value.ToString()) Is Nothing Then
                    outputColumn.CustomPropertyCollection.RemoveObjectByID(CacheColName.ID)
                End If
            Next outputColumn


            'delete all columns from the transform still mapped to the adv connection manager but not existing in it
            Dim colsToRemove As New List(Of Integer)
            ' IDs are collected first and removed afterwards, so the collection is not modified
            ' while it is being enumerated. Any matched-output column without a "CacheColumnName"
            ' property is deleted, whether it just lost the property or never had one.
            For Each outputColumn As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection

                Dim PropID As IDTSCustomPropertyCollection100 = outputColumn.CustomPropertyCollection
                Dim CacheColName As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(PropID, "CacheColumnName")

                If CacheColName Is Nothing Then
                    colsToRemove.Add(outputColumn.ID)
                End If

            Next outputColumn

            For Each colId As Integer In colsToRemove
                ' Input columns are never deleted, only stripped of stale properties; output
                ' columns without a cache mapping are removed entirely.
                ComponentMetaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(colId)
            Next colId

        End Sub

        ''' <summary>
        ''' Defers to the base class and resets none of this class's fields.
        ''' </summary>
        Public Overrides Sub Cleanup()
            MyBase.Cleanup()
        End Sub

        ''' <summary>
        ''' Attaching an input path requires no metadata changes here.
        ''' </summary>
        Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
        End Sub ' "OnInputPathAttached"

#End Region

    End Class 'AdvancedLookupTransform

End Namespace
