' Copies every row arriving on its single input into a cache table owned by the advanced lookup
' cache connection manager, then passes the row unchanged to its one synchronous output. At design
' time, each input column carries a "CacheColumnName" property that maps it to a cache column, and
' Validate and ReinitializeMetaData check these mappings against the connection's column list. At
' run time, AcquireConnections resolves the connection and its data layer, and PreExecute builds
' _columnData, creates the cache table and builds the matching DataTable. ProcessInput then
' converts and writes each row, saves after each buffer, and builds an index from the filter
' criteria once the rowset ends. _cacheConnection, _dataLayer, _columnData and _visualDataTable
' must all be set before ProcessInput runs, because it reads them without checking.
Imports System.Data.Common
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports wrapper = Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace AdvancedLookupCacheTransform

    <Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponent(DisplayName:="TF Advanced Lookup Cache Transform", Description:="Used to populate a cache for the Advanced Lookup transformation.", ComponentType:=ComponentType.Transform, UITypeName:="ZENMEFEN.TaskFactory.AdvancedLookupCacheTransform.UI.AdvancedLookupCacheTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", IconResource:="ZENMEFEN.TaskFactory.AdvancedLookupCache.ico")>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Class AdvancedLookupCacheTransform
        Inherits BasePipelineComponent

        ''' <summary>
        ''' Becomes True in PreExecute when the component name ends with "--DEBUG". It is passed to
        ''' the connection, and it controls the extra information message in GetIndexColumns.
        ''' </summary>
        Dim _DEBUG_MODE As Boolean = False
        ''' <summary>
        ''' Set by AcquireConnections and cleared by ReleaseConnections; while it is Nothing,
        ''' Validate and ReinitializeMetaData skip every check against cache columns.
        ''' </summary>
        Dim _cacheConnection As AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager
        Dim _connectionManager As ConnectionManager = Nothing
        ''' <summary>
        ''' Built in PreExecute with the same columns, in the same order, as _columnData, and passed
        ''' to SaveToTable after each buffer.
        ''' </summary>
        Dim _visualDataTable As DataTable = Nothing
        Dim _outputId As Integer = 0
        ''' <summary>
        ''' Holds one entry per cache column, filled in PreExecute and reordered by
        ''' BufferArraySorter; the order of this array is the column order used by CreateTable and
        ''' by every value array given to WriteInsert.
        ''' </summary>
        Dim _columnData As ColumnInfo()
        Dim _dataLayer As IAdvancedLookupConnectDataLayer
        ''' <summary>
        ''' A four-digit year, 24-hour clock and three fractional second digits with no time-zone
        ''' suffix, so any precision finer than a millisecond is dropped when dates are stored.
        ''' </summary>
        Private Const DateTimeFormatForXml As String = "yyyy-MM-dd'T'HH:mm:ss.fff"

        ''' <summary>
        ''' Resolves the runtime connection named "ConnectionManager", which must match the name
        ''' created in ProvideComponentProperties. It then unwraps the cache connection manager and
        ''' takes its data layer.
        ''' </summary>
        Public Overrides Sub AcquireConnections(ByVal transaction As Object)

            Dim conn As IDTSRuntimeConnection100
            Try
                conn = ComponentMetaData.RuntimeConnectionCollection.Item("ConnectionManager")
            Catch ex As Exception
                ' The indexer will throw an exception if the name does not exist.
                Dim cancel As Boolean
                ' The same code is both fired to the log and thrown, so the host sees the message
                ' and execution also stops.
                ErrorSupport.FireErrorWithArgs(-1071611878, cancel, New Object() {"ConnectionManager"})
                Throw New PipelineComponentHResultException(-1071611878)
            End Try

            ' It is possible for the connection manager to be nothing 
            ' if it has not been assigned to the RuntimeConnection at all.
            If conn.ConnectionManager Is Nothing Then
                Dim cancelMissing As Boolean
                ErrorSupport.FireErrorWithArgs(-1071611877, cancelMissing, New Object() {conn.ConnectionManagerID})
                Throw New PipelineComponentHResultException(-1071611877)
            End If

            ' Looks up the same runtime connection by name, this time through the base class, to
            ' reach the ConnectionManager object.
            _connectionManager = GetConnectionManager("ConnectionManager")
            ' DirectCast throws an InvalidCastException if the assigned connection manager is any
            ' type other than the advanced lookup cache connection manager.
            _cacheConnection = DirectCast(_connectionManager.InnerObject, AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)

            'Set the dataLayer
            _dataLayer = _cacheConnection.DataLayer

        End Sub

        ''' <summary>
        ''' Checks run in a fixed order: the license, exactly one input, valid input columns, and an
        ''' assigned connection. The column mapping checks run only once the cache connection has
        ''' been acquired. Returning VS_NEEDSNEWMETADATA for a mapping to a missing cache column
        ''' lets the designer call ReinitializeMetaData, which removes such mappings.
        ''' </summary>
        Public Overrides Function Validate() As DTSValidationStatus

            Licensing.CheckLicense("IsAdvancedLookupTransformEnabled")

            If ComponentMetaData.InputCollection.Count <> 1 Then
                ComponentMetaData.FireError(7, ComponentMetaData.Name, "Incorrect number of inputs", "", 0, Nothing)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            If Not ComponentMetaData.AreInputColumnsValid Then
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            If ComponentMetaData.RuntimeConnectionCollection.Item("ConnectionManager").ConnectionManager Is Nothing Then
                ComponentMetaData.FireError(7, ComponentMetaData.Name, "Please select a connection manager", "", 0, Nothing)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            ' The connection is often not acquired yet at design time, so the component reports
            ' itself valid without checking the column mappings.
            If _cacheConnection Is Nothing Then
                Return DTSValidationStatus.VS_ISVALID
            End If

            'Check input column mappings.  If they exist check the mapped columns exist.
            For Each column As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                Dim customProps As IDTSCustomPropertyCollection100 = column.CustomPropertyCollection
                Dim cacheColumnNameProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(customProps, "CacheColumnName")

                If cacheColumnNameProp IsNot Nothing Then
                    ' "<ignore>" marks an input column that is deliberately left out of the cache,
                    ' so only real cache column names are checked.
                    If cacheColumnNameProp.Value.ToString() <> "<ignore>" Then

                        Dim cacheColumnExists As Boolean = False

                        For Each acol As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In _cacheConnection.Columns
                            ' The third argument makes the match ignore letter case, so a mapping
                            ' to "customerid" is satisfied by a cache column named "CustomerID".
                            If [String].Compare(acol.Name, cacheColumnNameProp.Value.ToString(), True) = 0 Then
                                cacheColumnExists = True
                                Exit For
                            End If
                        Next

                        If Not cacheColumnExists Then
                            ComponentMetaData.FireError(7, ComponentMetaData.Name, [String].Format("Input column '{0}' is mapped to '{1}' from the cache connection manager. '{1}' column cannot be found in cache connection manager columns.", column.Name, cacheColumnNameProp.Value), "", 0, Nothing)
                            ' Stops at the first broken mapping; any later broken mappings are
                            ' reported on a later validation pass.
                            Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                        End If

                    End If
                End If
            Next

            'Warn if cache columns aren't mapped to input columns.
            For Each acol As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In _cacheConnection.Columns
                ' This reverse pass only warns. An unmapped cache column gets BufferIndex -1 in
                ' GetAndSortOutputColumns, so ProcessInput writes DBNull into it for every row.
                Dim cacheColumnExists As Boolean = False

                For Each column As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                    Dim customProps As IDTSCustomPropertyCollection100 = column.CustomPropertyCollection
                    Dim cacheColumnNameProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(customProps, "CacheColumnName")

                    If cacheColumnNameProp IsNot Nothing Then
                        If cacheColumnNameProp.Value.ToString() <> "<ignore>" Then
                            If [String].Compare(acol.Name, cacheColumnNameProp.Value.ToString(), True) = 0 Then
                                cacheColumnExists = True
                                Exit For
                            End If
                        End If
                    End If
                Next

                If Not cacheColumnExists Then
                    ComponentMetaData.FireWarning(7, ComponentMetaData.Name, [String].Format("Cache column '{0}' is not mapped to an input column. This may cause issues during execution if the column is used by the Advanced Lookup Cache Connection manager's search functions.", acol.Name), "", 0)
                End If
            Next

            Return DTSValidationStatus.VS_ISVALID
        End Function

        ''' <summary>
        ''' Releases only what AcquireConnections obtained, then clears the field, so Validate and
        ''' ReinitializeMetaData go back to skipping the cache column checks.
        ''' </summary>
        Public Overrides Sub ReleaseConnections()

            If _cacheConnection IsNot Nothing Then
                ComponentMetaData.RuntimeConnectionCollection.Item("ConnectionManager").ConnectionManager.ReleaseConnection(_cacheConnection)
            End If

            _cacheConnection = Nothing

        End Sub

        ''' <summary>
        ''' When an upstream path is attached, the input's columns are set up from its virtual input
        ''' through the base class helper.
        ''' </summary>
        Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)

            SetupInputColumnsFromVirtualInput(ComponentMetaData.InputCollection.GetObjectByID(inputID))

        End Sub

        ''' <summary>
        ''' Removes every existing input, output and custom property first, so calling this again
        ''' rebuilds the component from scratch. The runtime connection is named "ConnectionManager"
        ''' because AcquireConnections, Validate and ReleaseConnections all look it up by that exact
        ''' name.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()

            MyBase.RemoveAllInputsOutputsAndCustomProperties()

            ComponentMetaData.Name = "TF Advanced Lookup Cache Transform"
            ComponentMetaData.Description = "Used to populate a cache for the Advanced Lookup transformation."
            ComponentMetaData.ContactInfo = "Advanced Lookup Cache Transform; Northwind Tools, Inc; Task Factory (c) 2009 - 2016 Northwind Tools, Inc; http://www.vendor.example;support@vendor.example"

            CreateComponentProperties()

            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
            Dim cm As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.[New]()
            cm.Name = "ConnectionManager"
            cm.Description = "Connection for the lookup"

            SetComponentVersion()

            Dim input As IDTSInput100 = ComponentMetaData.InputCollection.[New]()
            input.Name = "Input"
            ' Any error row fails the whole component instead of being redirected.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
            ' Marking the input as having side effects keeps the engine from removing the
            ' component as unused when nothing downstream reads its output.
            input.HasSideEffects = True

            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
            output.Name = "Default Output"
            ' Being synchronous, the output shares the input's buffer, so rows are only directed
            ' onward, not copied.
            output.SynchronousInputID = ComponentMetaData.InputCollection.Item(0).ID
            ' Together with UsesDispositions, the exclusion group means a row reaches this output
            ' only when ProcessInput calls DirectRow for it.
            output.ExclusionGroup = 1

            ComponentMetaData.UsesDispositions = True
            ComponentMetaData.ValidateExternalMetadata = True

        End Sub

        ''' <summary>
        ''' Runs only when a cache connection is held. It removes each CacheColumnName property that
        ''' names a column the connection no longer has. After removal, that input column no longer
        ''' maps to any cache column, so GetInputIndex skips it.
        ''' </summary>
        Public Overrides Sub ReinitializeMetaData()

            If _cacheConnection Is Nothing Then
                Exit Sub
            End If

            'Remove input column mappings if the input columns no longer exist in the cache connection.
            For Each column As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                Dim customProps As IDTSCustomPropertyCollection100 = column.CustomPropertyCollection
                Dim cacheColumnNameProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(customProps, "CacheColumnName")

                If cacheColumnNameProp IsNot Nothing Then
                    Select Case cacheColumnNameProp.Value.ToString()
                        Case "<ignore>"
                            ' A deliberate exclusion is kept as it is.
                        Case Else
                            Dim cacheColumnExists As Boolean = False

                            For Each acol As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In _cacheConnection.Columns
                                If [String].Compare(acol.Name, cacheColumnNameProp.Value.ToString(), True) = 0 Then
                                    cacheColumnExists = True
                                    Exit For
                                End If
                            Next

                            If Not cacheColumnExists Then
                                ' The removal targets the column's own custom property collection,
                                ' not the input column collection being looped over.
                                column.CustomPropertyCollection.RemoveObjectByID(cacheColumnNameProp.ID)
                            End If
                    End Select
                End If
            Next

        End Sub

        ''' <summary>
        ''' Runs after the last ProcessInput call and clears the data layer held by the connection;
        ''' PreExecute reads DataLayer again on the next execution.
        ''' </summary>
        Public Overrides Sub PostExecute()

            'Release the handle to the ADO.Net connection.
            _cacheConnection.DataLayer = Nothing

        End Sub

        ''' <summary>
        ''' The order matters here. The cache columns are built before CreateTable because both
        ''' CreateTable and the DataTable need them. The data layer is read only after
        ''' AcquireConnection, so it reflects what the connection holds at that point.
        ''' </summary>
        Public Overrides Sub PreExecute()

            ' For example, a component named "Load Cache--DEBUG" runs in debug mode.
            If ComponentMetaData.Name.EndsWith("--DEBUG") Then
                _DEBUG_MODE = True
            End If

            'Get the output.
            _outputId = ComponentMetaData.OutputCollection(0).ID

            GetAndSortOutputColumns()

            _cacheConnection.DebugMode = _DEBUG_MODE

            If _DEBUG_MODE Then
                ' The component metadata is handed to the connection only in debug mode.
                _cacheConnection.ComponentMetadata = ComponentMetaData
            End If

            'Create the table in the cache.
            Dim cacheTableName As String = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, ("CacheTableName")).Value.ToString()

            ' The acquired connection is used here only for its connection string, which is logged
            ' as an information message.
            Dim oleDBConn As DbConnection = CType(_cacheConnection.AcquireConnection(Nothing), DbConnection)


            'Get the data layer.
            _dataLayer = _cacheConnection.DataLayer

            Try
                ComponentMetaData.FireInformation(0, (ComponentMetaData.Name & " - SQL CE Connection String"), oleDBConn.ConnectionString, "", 0, Nothing)

                ' A failure here is fired as an error but not rethrown, so execution still reaches
                ' the DataTable setup below.
                _dataLayer.CreateTable(cacheTableName, _cacheConnection.CaseSensitiveComparison, _columnData)

            Catch ex As Exception
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "Failed to setup cache location: " & ex.ToString(), String.Empty, 0, Nothing)
            End Try

            _visualDataTable = CreateVisualDataTable(cacheTableName, _columnData)

        End Sub

        ''' <summary>
        ''' Turns one buffer cell into a value to store. Nothing and null BLOBs become DBNull.
        ''' DT_NTEXT is decoded as UTF-16, DT_TEXT with the column's code page, and DT_IMAGE is kept
        ''' as raw bytes. The four types accepted by IsDateTimeType become formatted strings. All
        ''' other types are returned as the buffer gives them.
        ''' </summary>
        Private Function GetDtsColumnValue(ByVal buffer As PipelineBuffer, bufferColumnIndex As Integer) As Object

            Dim objValue As Object = buffer(bufferColumnIndex)

            If objValue Is Nothing Then
                objValue = DBNull.Value
            Else

                Dim dataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType = buffer.GetColumnInfo(bufferColumnIndex).DataType

                If TypeOf objValue Is BlobColumn Then
                    If DirectCast(objValue, BlobColumn).IsNull Then
                        objValue = DBNull.Value
                    Else
                        'Get the code page from the column info so it can be used if necessary to convert a string.
                        Dim codePage As Integer = buffer.GetColumnInfo(bufferColumnIndex).CodePage

                        '      Get the length of the data in the BLOB column.
                        Dim sourceLength As UInteger = buffer.GetBlobLength(bufferColumnIndex)
                        If sourceLength < 0 OrElse sourceLength > Int32.MaxValue Then
                            Throw New Exception("GetBlobLength out of range, Min & Max Int32.")
                        End If

                        '    Create a buffer to hold the data.
                        Dim length__1 As Integer = Convert.ToInt32(sourceLength)

                        'Get the entire BLOB into the buffer.
                        Dim blobData As Byte() = buffer.GetBlobData(bufferColumnIndex, 0, length__1)

                        '      Unicode Text Conversion.
                        If dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT Then
                            ' UTF-16 uses two bytes per character here, so a 10-byte BLOB decodes
                            ' to 5 characters.
                            objValue = System.Text.Encoding.Unicode.GetString(blobData, 0, length__1)

                            '      Multi-byte Character Set (MBCS) conversion.
                        ElseIf dataType = wrapper.DataType.DT_TEXT Then
                            ' The column's code page picks the decoder; for example, code page
                            ' 1252 maps each byte to one character.
                            objValue = System.Text.Encoding.GetEncoding(codePage).GetString(blobData, 0, length__1)

                            '      BLOB data.
                        ElseIf dataType = wrapper.DataType.DT_IMAGE Then
                            objValue = blobData
                        End If
                    End If
                ElseIf IsDateTimeType(dataType) Then
                    ' The buffer cell is read again and returned directly, so date values are
                    ' stored as text in the format held by DateTimeFormatForXml.
                    Return GetDateTimeAsString(dataType, buffer(bufferColumnIndex))
                End If
            End If

            Return objValue
        End Function

        ''' <summary>
        ''' All four date types share the same format, and any other type falls back to ToString.
        ''' Nothing yields an empty string, though GetDtsColumnValue has already turned Nothing into
        ''' DBNull before calling here.
        ''' </summary>
        Private Function GetDateTimeAsString(ByVal dataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByVal objValue As Object) As String
            If objValue Is Nothing Then
                Return ""
            End If

            If dataType = wrapper.DataType.DT_DBDATE Then
                Return Convert.ToDateTime(objValue).ToString(DateTimeFormatForXml)
            End If

            If dataType = wrapper.DataType.DT_DBTIMESTAMP Then
                Return Convert.ToDateTime(objValue).ToString(DateTimeFormatForXml)
            End If

            If dataType = wrapper.DataType.DT_DATE OrElse dataType = wrapper.DataType.DT_DBTIMESTAMP2 Then
                Return Convert.ToDateTime(objValue).ToString(DateTimeFormatForXml)
            End If

            Return objValue.ToString()
        End Function

        ''' <summary>
        ''' Only DT_DATE, DT_DBDATE, DT_DBTIMESTAMP and DT_DBTIMESTAMP2 count; other time types such
        ''' as DT_DBTIME2 pass through GetDtsColumnValue unconverted.
        ''' </summary>
        Private Function IsDateTimeType(ByVal dataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType) As Boolean
            If dataType = wrapper.DataType.DT_DATE Then
                Return True
            End If
            If dataType = wrapper.DataType.DT_DBDATE Then
                Return True
            End If
            If dataType = wrapper.DataType.DT_DBTIMESTAMP Then
                Return True
            End If
            If dataType = wrapper.DataType.DT_DBTIMESTAMP2 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Called once per buffer; the final call has EndOfRowset set. Each row becomes an array in
        ''' _columnData order and is written through WriteInsert, and the whole buffer is then saved
        ''' with the visual table. The CType requires the data layer to be a SqlLiteDataLayer and
        ''' throws otherwise.
        ''' </summary>
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)

            Dim cacheTableName As String = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, ("CacheTableName")).Value.ToString()
            Dim sldal As SqlLiteDataLayer = CType(_dataLayer, SqlLiteDataLayer)

            While buffer.NextRow

                ' The array has one slot per cache column, not per input column. With 4 cache
                ' columns of which 3 are mapped, one slot is always DBNull.
                Dim values As Object() = New Object(_columnData.Length - 1) {}
                Dim valueIndex As Integer = 0

                For x As Integer = 0 To _columnData.Length - 1

                    Dim col As ColumnInfo = _columnData(x)

                    ' A BufferIndex of -1 marks a cache column that no input column maps to.
                    If col.BufferIndex > -1 Then
                        If buffer(col.BufferIndex) Is Nothing Then
                            values(valueIndex) = DBNull.Value
                        Else
                            values(valueIndex) = GetDtsColumnValue(buffer, col.BufferIndex)
                        End If
                    Else
                        values(valueIndex) = DBNull.Value
                    End If

                    valueIndex += 1
                Next

                sldal.WriteInsert(values)
                ' Without this call the row would not reach the output, because the output belongs
                ' to an exclusion group.
                buffer.DirectRow(_outputId)
            End While

            _dataLayer.SaveToTable(cacheTableName, _visualDataTable)

            If buffer.EndOfRowset Then
                ' The index is built once, after the last buffer. If GetIndexColumns failed, it
                ' passes an empty string.
                _dataLayer.CreateIndexOnTable(GetIndexColumns())
            End If

        End Sub

        ''' <summary>
        ''' Builds a DataTable schema that mirrors the cache columns. Each pipeline type is first
        ''' fitted to a managed-compatible buffer type and then mapped to its .NET type; for
        ''' example, DT_WSTR becomes System.String.
        ''' </summary>
        Friend Shared Function CreateVisualDataTable(ByVal tableName As String, columns As ColumnInfo()) As DataTable
            'This will line up with the SQLite types.  I just didn't use the SQLite data types.
            Dim dt As New DataTable(tableName)

            For Each col As ColumnInfo In columns
                Dim dtCol As New DataColumn(col.Name)

                Dim isLong As Boolean = False
                dtCol.DataType = PipelineComponent.BufferTypeToDataRecordType(PipelineComponent.ConvertBufferDataTypeToFitManaged(col.DataType, isLong))

                ' A length of 0 means no limit and becomes MaxLength -1. A non-zero length is
                ' applied only to strings: DT_WSTR of length 50 gets MaxLength 50, while the
                ' length of a DT_I4 column is ignored.
                If col.Length = 0 Then
                    dtCol.MaxLength = -1
                Else
                    If dtCol.DataType.ToString() = "System.String" Then
                        dtCol.MaxLength = col.Length
                    End If
                End If

                dt.Columns.Add(dtCol)
            Next

            Return dt
        End Function

        ''' <summary>
        ''' Creates three custom properties: "ConnectionManager", "CacheTableName" (read by
        ''' PreExecute and ProcessInput) and "ColumnMappings".
        ''' </summary>
        Private Sub CreateComponentProperties()

            Dim cm As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ConnectionManager", [String].Empty, "", "", True)
            cm = SharedMethods.CreateCustomProperty(ComponentMetaData, "CacheTableName", "", "table1", "", True)
            Dim columns As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ColumnMappings", [String].Empty, "", "", True)
            ' ContainsID tells the runtime that this property's value holds lineage IDs.
            columns.ContainsID = True

        End Sub

        ''' <summary>
        ''' Walks the cache columns, not the input columns. For each one it finds the mapped input
        ''' column's lineage ID and converts it to a buffer index, then copies the type details. It
        ''' must run in PreExecute, where the input buffer and BufferManager are available.
        ''' </summary>
        Private Sub GetAndSortOutputColumns()

            Dim output As IDTSInput100 = ComponentMetaData.InputCollection(0)
            Dim columns As New List(Of ColumnInfo)
            Dim columnIndex As Integer = 0

            For Each acol As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In _cacheConnection.Columns

                Dim column As New ColumnInfo()

                Dim inputColumnBufferIndex As Integer = GetInputIndex(output.InputColumnCollection, acol.Name)

                If inputColumnBufferIndex > -1 Then
                    ' GetInputIndex returns a lineage ID, which FindColumnByLineageID turns into
                    ' the position in the buffer.
                    column.BufferIndex = BufferManager.FindColumnByLineageID(output.Buffer, inputColumnBufferIndex)
                Else
                    column.BufferIndex = -1
                End If

                column.Name = acol.Name
                column.DataType = CType(acol.DataType, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType)
                column.Length = acol.Length
                column.Precision = acol.Precision
                column.Scale = acol.Scale
                column.Length = acol.Length
                column.CodePage = acol.CodePage

                columns.Add(column)
                columnIndex += 1
            Next

            _columnData = columns.ToArray()
            Dim bufferArraySorter As New BufferArraySorter()
            Array.Sort(Of ColumnInfo)(_columnData, bufferArraySorter)

        End Sub

        ''' <summary>
        ''' Collects bracketed names such as [City] from the connection's FilterCriteria. It drops
        ''' duplicates through dt.Select and orders the rest by each cache column's IndexPosition.
        ''' For "[City] = ? AND [Zip] = ? AND [City] &lt;&gt; ''", with City at position 2 and Zip
        ''' at 1, it returns "[Zip],[City]". Any exception becomes a warning and an empty string.
        ''' </summary>
        Private Function GetIndexColumns() As String

            Try
                'Get the list of columns used in the filterexpression property using a regex.
                Dim re As New System.Text.RegularExpressions.Regex("\[[a-zA-Z0-9-_\s]+\]")
                Dim matchMatches As System.Text.RegularExpressions.MatchCollection = re.Matches(_cacheConnection.FilterCriteria)

                'Get the column Indexes..
                'Use a data table to sort.
                Dim dt As New DataTable()
                dt.Columns.Add(New DataColumn("Index", GetType(Int32)))
                dt.Columns.Add(New DataColumn("Column", GetType(String)))

                For Each aMatch As System.Text.RegularExpressions.Match In matchMatches
                    ' Only the first occurrence of each bracketed name is kept, so the same name
                    ' is never listed twice.
                    Dim rows() As DataRow = dt.Select("Column='" & aMatch.Value & "'")

                    If rows IsNot Nothing AndAlso rows.Length <> 0 Then
                        Continue For
                    End If

                    Dim dr As DataRow = dt.NewRow()
                    Dim cacheColumn As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn = _cacheConnection.FindColumnByName(aMatch.Value.Replace("[", "").Replace("]", ""))

                    If cacheColumn IsNot Nothing Then
                        dr("Index") = cacheColumn.IndexPosition
                    Else
                        ' A bracketed name that matches no cache column gets index 0, so it sorts
                        ' ahead of any column with a higher position.
                        dr("Index") = 0
                    End If
                    dr("Column") = aMatch.Value
                    dt.Rows.Add(dr)
                Next

                'Sort data table.

                Dim tableView As New DataView(dt)
                tableView.Sort = "Index"

                Dim columns As String() = New String(tableView.Count - 1) {}

                Dim xCol As Integer = 0
                For Each drv As DataRowView In tableView
                    ' Names keep their brackets in the result.
                    columns(xCol) = Convert.ToString(drv("Column"))
                    xCol += 1
                Next

                If _DEBUG_MODE Then
                    ComponentMetaData.FireInformation(0, ComponentMetaData.Name, "Indexes being used: " & String.Join(",", columns), "", 0, Nothing)
                End If

                Return String.Join(",", columns)

            Catch ex As Exception
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name, String.Format("Could not create index. Error was '{0}'", ex.Message), String.Empty, 0)
            End Try

            Return String.Empty

        End Function

        ''' <summary>
        ''' Returns the LineageID of the input column whose CacheColumnName matches columnName, not
        ''' a buffer index. Input columns marked "&lt;ignore&gt;" or without the property are
        ''' skipped, and -1 means no input column maps to the cache column.
        ''' </summary>
        Private Shared Function GetInputIndex(ByVal columns As IDTSInputColumnCollection100, ByVal columnName As String) As Integer

            For Each acol As IDTSInputColumn100 In columns

                Dim customProps As IDTSCustomPropertyCollection100 = acol.CustomPropertyCollection
                Dim cacheColumnNameProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(customProps, "CacheColumnName")

                If cacheColumnNameProp IsNot Nothing Then
                    Select Case cacheColumnNameProp.Value.ToString()

                        Case "<ignore>"
                            Continue For

                        Case Else
                            ' This match ignores letter case, as in Validate, and the first input
                            ' column mapped to the name wins.
                            If [String].Compare(cacheColumnNameProp.Value.ToString(), columnName, True) = 0 Then
                                Return acol.LineageID
                            End If
                    End Select
                End If
            Next

            Return -1
        End Function

    End Class

End Namespace
