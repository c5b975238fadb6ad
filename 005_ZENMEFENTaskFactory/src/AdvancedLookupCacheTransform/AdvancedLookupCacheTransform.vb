' Copies rows flowing through an SSIS data flow into a cache table owned by a custom lookup cache
' connection manager, passing each row unchanged to a single synchronous output. At design time
' ProvideComponentProperties builds the input, output, custom properties and a runtime connection
' slot, while Validate and ReinitializeMetaData check each input column's CacheColumnName mapping
' against the connection manager's columns. At run time AcquireConnections must run before
' PreExecute, which orders the cache columns by buffer position and creates the table through the
' connection manager's data layer. ProcessInput then inserts every row, saves after each buffer
' and, on the last buffer, indexes the columns named in the connection manager's filter criteria.
' PostExecute and ReleaseConnections clear the data layer and the connection reference.
Imports System.Collections.ObjectModel
Imports System.Text

Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline

Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Text.RegularExpressions

Imports ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager

Namespace AdvancedLookupCacheTransform

<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
<Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponent _
    (DisplayName:=Constants.DisplayName, _
     IconResource:=Constants.IconFile, _
     Description:=Constants.Description, _
     UITypeName:=Constants.UI_TYPE_NAME, _
     ComponentType:=ComponentType.Transform)> _
Public Class AdvancedLookupCacheTransform
    Inherits BasePipelineComponent

    ''' <summary>
    ''' Turned on in PreExecute when the component name ends with "--DEBUG" and never turned off
    ''' here; it is passed to the connection manager and enables the index information message.
    ''' </summary>
    Private _debugMode As Boolean = False

    ''' <summary>
    ''' Inner object of the assigned connection manager, set in AcquireConnections and cleared in
    ''' ReleaseConnections. Validate and ReinitializeMetaData treat Nothing as not connected and
    ''' skip their mapping checks.
    ''' </summary>
    Private _conn As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager

    ' Dataflow objects.
    Private _connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = Nothing
    ''' <summary>
    ''' Schema-only table built in PreExecute from _columnInfos and handed to SaveToTable after
    ''' every buffer.
    ''' </summary>
    Private _dataTable As DataTable = Nothing
    ''' <summary>
    ''' ID of the only output, captured in PreExecute so ProcessInput can direct each row to it.
    ''' </summary>
    Private _outputId As Integer = 0
    ''' <summary>
    ''' One entry per cache column, sorted by ascending BufferIndex; unmapped cache columns carry -1
    ''' and so come first. ProcessInput fills each row array in this order.
    ''' </summary>
    Private _columnInfos() As ColumnInfo
    ''' <summary>
    ''' Taken from the connection manager in AcquireConnections and taken again in PreExecute after
    ''' the connection is opened.
    ''' </summary>
    Private _dataLayer As IAdvancedLookupConnectDataLayer

    ' Called to acquire connection managers
    Public Overrides Sub AcquireConnections(ByVal transaction As Object)

        Dim connectionManager As IDTSRuntimeConnection100

        ' Looking up a runtime connection by a name that does not exist throws, so the failure is
        ' reported and turned into an HResult exception.
        Try
            connectionManager = ComponentMetaData.RuntimeConnectionCollection(Constants.PropertyConnectionManager)
        Catch ex As Exception

            Call MyBase.ErrorSupport.FireErrorWithArgs(-1071611878, False, Constants.PropertyConnectionManager)

            Throw New PipelineComponentHResultException(-1071611878)

        End Try

        ' The named runtime connection exists but no connection manager has been assigned to it.
        If connectionManager.ConnectionManager Is Nothing Then

            Call MyBase.ErrorSupport.FireErrorWithArgs(-1071611877, False, connectionManager.ConnectionManagerID)

            Throw New PipelineComponentHResultException(-1071611877)

        End If

        _connectionManager = Me.GetConnectionManager(Constants.PropertyConnectionManager)

        ' CType throws InvalidCastException when the assigned connection manager is not the custom
        ' lookup cache type.
        _conn = CType(_connectionManager.InnerObject, ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
        _dataLayer = _conn.DataLayer

    End Sub

    ''' <summary>
    ''' Checks run in order and the first failure decides the status; the unmapped cache column
    ''' warnings further down never change a valid result.
    ''' </summary>
    Public Overrides Function Validate() As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus

        'Validate license
        Licensing.CheckLicense("IsAdvancedLookupTransformEnabled")

        ' Validate the component has been setup to have 1 input.
        If ComponentMetaData.InputCollection.Count <> 1 Then
            MyBase.ComponentMetaData.FireError(7, MyBase.ComponentMetaData.Name, "Incorrect number of inputs", "", 0, False)
            Return DTSValidationStatus.VS_NEEDSNEWMETADATA
        End If

        ' Validate that the component's input columns are valid.
        If Me.ComponentMetaData.AreInputColumnsValid = False Then
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        ' Ensure the connection manager is set.
        If MyBase.ComponentMetaData.RuntimeConnectionCollection(Constants.PropertyConnectionManager).ConnectionManager Is Nothing Then
            MyBase.ComponentMetaData.FireError(7, MyBase.ComponentMetaData.Name, "Please select a connection manager", "", 0, False)
            Return DTSValidationStatus.VS_NEEDSNEWMETADATA
        End If

        ' If the connection manager is null, nothing else to do.
        If _conn Is Nothing Then
            Return DTSValidationStatus.VS_ISVALID
        End If

        ' Each input column that has a CacheColumnName other than "<ignore>" must name an existing
        ' cache column. The comparison ignores case, so "customerid" matches "CustomerID".
        For Each inputColumn As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection

            Dim cacheColumnNameProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "CacheColumnName")
            If cacheColumnNameProperty IsNot Nothing AndAlso cacheColumnNameProperty.Value.ToString <> "<ignore>" Then
                Dim found As Boolean = False
                For Each cacheColumn As AdvancedLookupColumn In _conn.Columns
                    If String.Compare(cacheColumn.Name, cacheColumnNameProperty.Value.ToString, True) = 0 Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    ComponentMetaData.FireError(7, ComponentMetaData.Name, String.Format("Input column '{0}' is mapped to '{1}' from the cache connection manager. '{1}' column cannot be found in cache connection manager columns.", inputColumn.Name, cacheColumnNameProperty.Value), "", 0, False)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If
            End If
        Next

        ' Reverse check: a cache column that no input column maps to only warns; ProcessInput
        ' writes DBNull for it because its BufferIndex is -1.
        For Each cacheColumn As AdvancedLookupColumn In _conn.Columns
            Dim cacheColumnFound As Boolean = False
            For Each inputColumn As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection
                Dim cacheColumnNameProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "CacheColumnName")
                If cacheColumnNameProperty IsNot Nothing AndAlso cacheColumnNameProperty.Value.ToString <> "<ignore>" Then
                    If String.Compare(cacheColumn.Name, cacheColumnNameProperty.Value.ToString, True) = 0 Then
                        cacheColumnFound = True
                        Exit For
                    End If
                End If
            Next
            If Not cacheColumnFound Then
                ComponentMetaData.FireWarning(7, ComponentMetaData.Name, String.Format("Cache column '{0}' is not mapped to an input column. This may cause issues during execution if the column is used by the Advanced Lookup Cache Connection manager's search functions.", cacheColumn.Name), "", 0)
            End If
        Next

        ' Success
        Return DTSValidationStatus.VS_ISVALID

    End Function


    Public Overrides Sub ReleaseConnections()

        ' Only releases when AcquireConnections actually obtained the connection manager object.
        If _conn IsNot Nothing Then
            MyBase.ComponentMetaData.RuntimeConnectionCollection(Constants.PropertyConnectionManager).ConnectionManager.ReleaseConnection(_conn)
        End If

        _conn = Nothing

    End Sub

    'The input columns are setup within the OnInputPathAttached event.
    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)

        ' Input columns are built from the virtual input as soon as an upstream path is attached.
        Me.SetupInputColumnsFromVirtualInput(Me.ComponentMetaData.InputCollection.GetObjectByID(inputID))

    End Sub

    ''' <summary>
    ''' Rebuilds the component from nothing: all inputs, outputs, custom properties and runtime
    ''' connections are removed before being created again.
    ''' </summary>
    Public Overrides Sub ProvideComponentProperties()

        'Reset the component.
        MyBase.RemoveAllInputsOutputsAndCustomProperties()

        ComponentMetaData.Name = Constants.DisplayName
        ComponentMetaData.Description = Constants.Description
        ComponentMetaData.ContactInfo = Constants.ContactInfo

        Me.CreateCustomProperties()

        ' Reset the connection collection
        MyBase.ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

        ' Create the new connection
        Dim connection As IDTSRuntimeConnection100 = MyBase.ComponentMetaData.RuntimeConnectionCollection.New
        ' The slot name must equal Constants.PropertyConnectionManager because AcquireConnections
        ' and Validate look the connection up by that name.
        connection.Name = Constants.PropertyConnectionManager
        connection.Description = "Connection for the lookup"

        'To set custom component version
        Call Me.SetComponentVersion()

        Dim input As IDTSInput100 = MyBase.ComponentMetaData.InputCollection.New()
        input.Name = "Input"
        ' Any row error fails the component; no error output is created here.
        input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
        ' HasSideEffects keeps the engine from removing the component when its output is not
        ' connected, so the cache is still filled.
        input.HasSideEffects = True

        Dim output As IDTSOutput100 = MyBase.ComponentMetaData.OutputCollection.New()
        output.Name = "Default Output"
        ' SynchronousInputID makes the output share the input buffer. With an ExclusionGroup set,
        ' a row reaches the output only when ProcessInput calls DirectRow.
        output.SynchronousInputID = ComponentMetaData.InputCollection(0).ID
        output.ExclusionGroup = 1

        ' Enable error outputs.
        MyBase.ComponentMetaData.UsesDispositions = True

        'allow external metadata
        MyBase.ComponentMetaData.ValidateExternalMetadata = True


    End Sub

    ' Remove cache column mappings that no longer exist in the cache connection manager.
    Public Overrides Sub ReinitializeMetaData()

        ' Without a connection manager the cache columns are unknown, so no mapping can be judged
        ' stale.
        If _conn Is Nothing Then
            Exit Sub
        End If

        For Each inputColumn As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection

            Dim cacheColumnNameProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "CacheColumnName")
            ' Removes the mapping property when its value names no cache column. An "<ignore>"
            ' mapping is kept.
            If cacheColumnNameProperty IsNot Nothing AndAlso cacheColumnNameProperty.Value.ToString <> "<ignore>" Then
                Dim found As Boolean = False
                For Each cacheColumn As AdvancedLookupColumn In _conn.Columns
                    If String.Compare(cacheColumn.Name, cacheColumnNameProperty.Value.ToString, True) = 0 Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    ' Once the property is removed, GetLineageFromInputColumnUsingCacheColumn no
                    ' longer finds this column, so no cache column takes its value.
                    inputColumn.CustomPropertyCollection.RemoveObjectByID(cacheColumnNameProperty.ID)
                End If
            End If
        Next

    End Sub

    Public Overrides Sub PostExecute()

        ' Requires _conn still set by AcquireConnections; the data layer is dropped from the
        ' connection manager after execution.
        _conn.DataLayer = Nothing

    End Sub


    Public Overrides Sub PreExecute()

        If ComponentMetaData.Name.EndsWith("--DEBUG") Then
            _debugMode = True
        End If

        ' Output 0 is the only output ProvideComponentProperties creates.
        _outputId = ComponentMetaData.OutputCollection(0).ID
        ' Needs both _conn and the buffer manager, so it can only run after AcquireConnections and
        ' within PreExecute.
        CreateColumnInfosArray()

        Dim tableName As String = CStr(SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PropertyCacheTableName).Value)

        _conn.DebugMode = _debugMode

        If _debugMode Then
            _conn.ComponentMetadata = Me.ComponentMetaData
        End If

        ' The connection is acquired before DataLayer is read so the data layer used below belongs
        ' to this opened connection.
        Dim conn As Data.Common.DbConnection = DirectCast(_conn.AcquireConnection(Nothing), Data.Common.DbConnection)
        _dataLayer = _conn.DataLayer
        ' A failure to create the table is reported as an error but not rethrown, so PreExecute
        ' still goes on to build the DataTable definition.
        Try
            ComponentMetaData.FireInformation(0, String.Concat(ComponentMetaData.Name, " - SQL CE Connection String"), conn.ConnectionString, "", 0, False)
            _dataLayer.CreateTable(tableName, _conn.CaseSensitiveComparison, _columnInfos)
        Catch ex As Exception
            ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, String.Concat("Failed to setup cache location: ", ex.ToString), String.Empty, 0, False)
        End Try

        ' The DataTable uses the same sorted column order as the rows written in ProcessInput.
        _dataTable = CreateDataTableDefinition(tableName, _columnInfos)

    End Sub

    ''' <summary>
    ''' Converts one buffer cell into a value for the cache. Nulls become DBNull, blobs are read in
    ''' full and decoded by type, the four date/time types become fixed-format strings, and all
    ''' other values are returned as they are.
    ''' </summary>
    Private Function GetColumnValue(ByVal buffer As PipelineBuffer, ByVal columnIndex As Integer) As Object

        Dim source As Object = buffer(columnIndex)

        If source Is Nothing Then
            source = DBNull.Value
        Else
            Dim dt As DataType = buffer.GetColumnInfo(columnIndex).DataType
            If TypeOf source Is BlobColumn Then
                If CType(source, BlobColumn).IsNull Then
                    source = DBNull.Value
                Else
                    Dim codePage As Integer = buffer.GetColumnInfo(columnIndex).CodePage
                    ' GetBlobLength returns an unsigned value while GetBlobData takes an Int32
                    ' count, so lengths above Int32.MaxValue are rejected before conversion.
                    Dim length As UInteger = buffer.GetBlobLength(columnIndex)

                    'Make sure length doesn't exceed the max length of an int. 
                    If length < 0 OrElse length > Int32.MaxValue Then
                        Throw New System.Exception("GetBlobLength out of range, Min & Max Int32.")
                    End If

                    Dim blobLength As Int32 = Convert.ToInt32(length)
                    Dim blobData As Byte() = buffer.GetBlobData(columnIndex, 0, blobLength)

                    ' DT_NTEXT is decoded as UTF-16 and DT_TEXT with the column's code page, for
                    ' example 1252. DT_IMAGE stays as raw bytes; any other blob type is returned
                    ' as the BlobColumn itself.
                    If dt = DataType.DT_NTEXT Then
                        'Unicode data
                        source = System.Text.Encoding.Unicode.GetString(blobData, 0, blobLength)
                    ElseIf dt = DataType.DT_TEXT Then
                        'Non-Unicode data
                        source = System.Text.Encoding.GetEncoding(codePage).GetString(blobData, 0, blobLength)
                    ElseIf dt = DataType.DT_IMAGE Then
                        'Image data
                        source = blobData
                    End If
                End If
            ElseIf IsDateTimeDataType(dt) Then

                ' Date/time values leave early as strings rather than as DateTime objects.
                Return ConvertDataToDateTimeFormat(dt, buffer(columnIndex))

            End If
        End If

        Return source

    End Function

    ''' <summary>
    ''' All four date/time types give the same text, for example 7 March 2015 14:05:09.5 becomes
    ''' "2015-03-07T14:05:09.500". Fractions beyond milliseconds are dropped and no time zone is
    ''' written. GetColumnValue only calls this for types IsDateTimeDataType accepts and never with
    ''' Nothing.
    ''' </summary>
    Private Function ConvertDataToDateTimeFormat(ByVal dataType As DataType, value As Object) As String

        If value Is Nothing Then
            Return String.Empty
        End If

        If dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE Then
            Return Convert.ToDateTime(value).ToString("yyyy-MM-dd'T'HH:mm:ss.fff")
        ElseIf dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP Then
            Return Convert.ToDateTime(value).ToString("yyyy-MM-dd'T'HH:mm:ss.fff")
        ElseIf dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE OrElse dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP2 Then
            Return Convert.ToDateTime(value).ToString("yyyy-MM-dd'T'HH:mm:ss.fff")
        Else
            Return value.ToString()
        End If


    End Function


    ''' <summary>
    ''' True for DT_DATE, DT_DBDATE, DT_DBTIMESTAMP and DT_DBTIMESTAMP2; this decides which values
    ''' GetColumnValue formats as strings.
    ''' </summary>
    Private Function IsDateTimeDataType(ByVal dataType As DataType) As Boolean

        Select Case dataType
            Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP2
                Return True
            Case Else
                Return False
        End Select

    End Function

    Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)

        Dim tableName As String = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PropertyCacheTableName).Value.ToString()

        ' DirectCast throws InvalidCastException unless the data layer is a SqlLiteDataLayer,
        ' since row inserts go through its WriteInsert.
        Dim sqliteLayer As SqlLiteDataLayer = DirectCast(_dataLayer, SqlLiteDataLayer)
        While buffer.NextRow()

            ' A fresh array per row, one slot per cache column, filled in _columnInfos order
            ' rather than in the connection manager's column order.
            Dim row(_columnInfos.Length - 1) As Object
            Dim colIdx As Integer = 0
            For i As Integer = 0 To _columnInfos.Length - 1

                Dim colInfo As ColumnInfo = _columnInfos(i)

                ' A BufferIndex of -1 marks a cache column without a mapped input column; it is
                ' stored as DBNull.
                If colInfo.BufferIndex > -1 Then

                    If buffer(colInfo.BufferIndex) Is Nothing Then
                        row(colIdx) = DBNull.Value
                    Else
                        row(colIdx) = GetColumnValue(buffer, colInfo.BufferIndex)

                    End If

                Else

                    row(colIdx) = DBNull.Value

                End If

                colIdx += 1

            Next

            ' The row is written to the cache first and then directed to the output; without
            ' DirectRow the exclusion group would keep it from downstream components.
            sqliteLayer.WriteInsert(row)
            buffer.DirectRow(_outputId)

        End While

        ' Runs once per buffer after all of its rows have been inserted.
        _dataLayer.SaveToTable(tableName, _dataTable)

        ' EndOfRowset is only true on the final buffer, so the index is built once after all data
        ' is loaded.
        If buffer.EndOfRowset Then
            _dataLayer.CreateIndexOnTable(GetColumnsForIndexFromInputConditions())
        End If

    End Sub

    ''' <summary>
    ''' Maps each ColumnInfo to a DataColumn of the matching managed type. A Length of 0 gives
    ''' MaxLength -1, meaning unlimited; otherwise only string columns get a length, so a
    ''' 50-character string column gets MaxLength 50.
    ''' </summary>
    Friend Shared Function CreateDataTableDefinition(ByVal table As String, ByVal columnInfos() As ColumnInfo) As DataTable

        Dim dt As New DataTable(table)

        For Each col As ColumnInfo In columnInfos

            Dim dc As New DataColumn(col.Name)
            Dim isLong As Boolean = False
            dc.DataType = BufferTypeToDataRecordType(ConvertBufferDataTypeToFitManaged(col.DataType, isLong))

            If col.Length = 0 Then
                dc.MaxLength = -1
            ElseIf dc.DataType.ToString = "System.String" Then
                dc.MaxLength = CInt(col.Length)
            End If

            dt.Columns.Add(dc)

        Next

        Return dt

    End Function

    Private Sub CreateCustomProperties()

        ' Each property is created with its name; CacheTableName defaults to "table1", which
        ' PreExecute and ProcessInput read as the table name.
        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, Constants.PropertyConnectionManager, String.Empty, "", "", True)
        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, Constants.PropertyCacheTableName, "", "table1", "", True)
        ' ContainsID marks the property value as holding lineage IDs so the designer keeps them in
        ' step with column changes.
        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, Constants.PropertyColumnMappings, String.Empty, "", "", True).ContainsID = True

    End Sub

    ''' <summary>
    ''' Builds _columnInfos from the connection manager's cache columns, linking each one to the
    ''' buffer position of the input column mapped to it.
    ''' </summary>
    Private Sub CreateColumnInfosArray()

        Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection(0)
        Dim columnInfos As New List(Of ColumnInfo)

        Dim columnLineageId As Integer = 0
        For Each columnDefinition As AdvancedLookupColumn In _conn.Columns
            Dim colInfo As New ColumnInfo
            ' -1 means no input column maps to this cache column; otherwise the lineage ID is
            ' turned into a buffer column index.
            Dim columnLineageId2 As Integer = GetLineageFromInputColumnUsingCacheColumn(input.InputColumnCollection, columnDefinition.Name)
            If columnLineageId2 > -1 Then
                colInfo.BufferIndex = MyBase.BufferManager.FindColumnByLineageID(input.Buffer, columnLineageId2)
            Else
                colInfo.BufferIndex = -1
            End If
            colInfo.Name = columnDefinition.Name
            colInfo.DataType = CType(columnDefinition.DataType, DataType)
            colInfo.Length = columnDefinition.Length
            colInfo.Precision = columnDefinition.Precision
            colInfo.Scale = columnDefinition.Scale
            colInfo.Length = columnDefinition.Length
            colInfo.CodePage = columnDefinition.CodePage
            columnInfos.Add(colInfo)
            columnLineageId += 1
        Next

        _columnInfos = CType(columnInfos.ToArray(), ColumnInfo())

        ' Sorts by ascending BufferIndex. For cache columns A at buffer index 3, B unmapped and C
        ' at index 1, the order becomes B, C, A. Array.Sort is not stable, so several unmapped
        ' columns may change places among themselves.
        Dim reverserSearchArray As New BufferArraySorter
        Array.Sort(_columnInfos, reverserSearchArray)

    End Sub

    ''' <summary>
    ''' Builds the index column list from the bracketed names in the connection manager's filter
    ''' criteria. For "[City] = ? AND [Zip] = ?" it returns "[City],[Zip]" when City has the lower
    ''' IndexPosition. Brackets are kept in the result, and any failure returns an empty string
    ''' after a warning.
    ''' </summary>
    Private Function GetColumnsForIndexFromInputConditions() As String

        Try

            Dim columnRegex As New Regex("\[[a-zA-Z0-9-_\s]+\]")
            Dim matches As MatchCollection = columnRegex.Matches(_conn.FilterCriteria)

            Dim table As New DataTable
            table.Columns.Add(New DataColumn("Index", GetType(Integer)))
            table.Columns.Add(New DataColumn("Column", GetType(String)))

            For Each columnMatch As Match In matches

                ' Duplicates are detected on the exact bracketed text, so a column named twice in
                ' the criteria is indexed once.
                Dim cacheColumnIsAlreadyAdded As DataRow() = table.Select("Column='" + columnMatch.Value + "'")

                If cacheColumnIsAlreadyAdded Is Nothing OrElse cacheColumnIsAlreadyAdded.Length = 0 Then
                    Dim dr As DataRow = table.NewRow()
                    Dim lookupColumn As AdvancedLookupColumn = _conn.FindColumnByName(columnMatch.Value.Replace("[", "").Replace("]", ""))
                    If lookupColumn IsNot Nothing Then
                        dr("Index") = lookupColumn.IndexPosition
                    Else
                        ' Names with no matching cache column get index 0 and therefore sort ahead
                        ' of known columns.
                        dr("Index") = 0
                    End If
                    dr("Column") = columnMatch.Value
                    table.Rows.Add(dr)
                End If

            Next

            Dim view As New DataView(table)
            ' Sorting on Index orders the columns by the cache columns' IndexPosition, ascending.
            view.Sort = "Index"
            Dim cols(view.Count - 1) As String

            Dim counter As Integer = 0
            For Each rowView As DataRowView In view
                cols(counter) = Convert.ToString(rowView("Column"))
                counter += 1
            Next

            If _debugMode Then
                ComponentMetaData.FireInformation(0, ComponentMetaData.Name, "Indexes being used: " + String.Join(",", cols), "", 0, False)
            End If

            Return String.Join(",", cols)

        Catch ex As Exception
            ' Errors during parsing only warn; CreateIndexOnTable then receives the empty string
            ' returned below.
            ComponentMetaData.FireWarning(0, ComponentMetaData.Name, String.Format("Could not create index. Error was '{0}'", ex.Message), String.Empty, 0)
        End Try

        Return String.Empty

    End Function

    ''' <summary>
    ''' Returns the lineage ID of the first input column whose CacheColumnName matches, ignoring
    ''' case and skipping "&lt;ignore&gt;", or -1 when none does. If two input columns map to the
    ''' same cache column, the first one wins.
    ''' </summary>
    Private Shared Function GetLineageFromInputColumnUsingCacheColumn(ByVal inputColumns As IDTSInputColumnCollection100, ByVal columnName As String) As Integer
        For Each inputColumn As IDTSInputColumn100 In inputColumns
            Dim cacheColumnNameProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "CacheColumnName")
            If cacheColumnNameProperty IsNot Nothing AndAlso cacheColumnNameProperty.Value.ToString <> "<ignore>" AndAlso String.Compare(cacheColumnNameProperty.Value.ToString, columnName, True) = 0 Then
                Return inputColumn.LineageID
            End If
        Next
        Return -1
    End Function

End Class

''' <summary>
''' Orders ColumnInfo entries by ascending BufferIndex for the sort in CreateColumnInfosArray.
''' </summary>
Public Class BufferArraySorter
    Implements IComparer(Of BasePipelineComponent.ColumnInfo)

    Public Function Compare(ByVal x As BasePipelineComponent.ColumnInfo, ByVal y As BasePipelineComponent.ColumnInfo) As Integer Implements System.Collections.Generic.IComparer(Of BasePipelineComponent.ColumnInfo).Compare
        If x.BufferIndex > y.BufferIndex Then
            Return 1
        ElseIf x.BufferIndex = y.BufferIndex Then
            Return 0
        Else
            Return -1
        End If
    End Function

End Class

''' <summary>
''' Shared names for the component attributes and its properties. PropertyConnectionManager serves
''' both as the runtime connection name and as a custom property name.
''' </summary>
Public Class Constants
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AdvancedLookupCacheTransform.UI.AdvancedLookupCacheTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
    Public Const DisplayName As String = "TF Advanced Lookup Cache Transform"
    Public Const IconFile As String = "ZENMEFEN.TaskFactory.AdvancedLookupCache.ico"
    Public Const Description As String = "Used to populate a cache for the Advanced Lookup transformation."
    Public Const ContactInfo As String = "Advanced Lookup Cache Transform; Northwind Data, Inc; Task Factory (c) 2009 - 2016 Northwind Data, Inc; http://www.northwind.example;support@northwind.example"
    Public Const PropertyConnectionManager As String = "ConnectionManager"
    Public Const PropertyCacheTableName As String = "CacheTableName"
    Public Const PropertyColumnMappings As String = "ColumnMappings"
    Public Const PropertyCacheColumnName As String = "CacheColumnName"
    Public Const CONNECTION_MANAGER_NAME As String = "AdvancedLookupCache"
End Class
End Namespace
