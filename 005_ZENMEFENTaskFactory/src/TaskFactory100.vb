' Streams rows from an Integration Services pipeline buffer into SQL Server through SqlBulkCopy by
' presenting the buffer as an IDataReader. Initialize must run first. It builds the SqlBulkCopy on
' the destination component's connection and temp table, keeps the input columns that carry the
' mapping custom property, and fills parallel per-ordinal arrays of names, identification strings,
' managed types and buffer indexes. It adds a trailing slot for a row-flag column when that column
' is not among the mapped ones. Run then binds a buffer and calls WriteToServer, which pulls rows
' through Read (which may also direct or redirect rows to an output) and values through GetValue
' or GetValues; a subclass replays a DataRow array instead.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Collections.Generic
Imports System.Text
Imports NetAddress

Imports System.Windows.Forms
Imports System.Data.SqlClient

#Region " Shared Code "

''' <summary>
''' Timing helper whose fields are Shared, so every caller in the process sees the same start, stop,
''' title and track list.
''' </summary>
Public Class Benchmark
    Private Shared _starttime As Date
    Private Shared _stoptime As Date
    Private Shared _title As String
    Private Shared _tracklist As New Dictionary(Of String, Date)

    Public Shared Sub StartTicker(Optional title As String = "execution")
    End Sub

    Public Shared Sub StopTicker(title As String)
    End Sub

    ''' <summary>
    ''' Formats the span from dt1 to dt2 as seconds rounded to three places plus raw ticks; e.g. dt2
    ''' 1.23456 s after dt1 gives 1.235, a tab, then " sec (Ticks: 12345600)". A dt2 earlier than
    ''' dt1 gives negative numbers.
    ''' </summary>
    Public Shared Function TimeTaken(dt1 As DateTime, dt2 As DateTime) As String
        Dim T = (dt2 - dt1)
        Dim elapsedtime = CDbl((T.TotalMilliseconds / 1000))
        Return Math.Round(elapsedtime, 3) & vbTab & " sec (Ticks: " & T.Ticks & ")"
    End Function

End Class

#End Region

''' <summary>
''' Adapts one PipelineBuffer to IDataReader so SqlBulkCopy can stream it row by row. Reader
''' ordinals are positions in the mapped-column arrays and are translated to buffer indexes through
''' _mColumnIndexes before any buffer access.
''' </summary>
Class SqlPipelineBufferBulkCopyReader
    Implements System.Data.IDataReader
    Private _mBuffer As PipelineBuffer
    ''' <summary>
    ''' Column name per reader ordinal, filled in Initialize and returned by GetName.
    ''' </summary>
    Private _mIndexNames() As String
    ''' <summary>
    ''' Int64 flag reported by ConvertBufferDataTypeToFitManaged for each ordinal.
    ''' </summary>
    Private _mIsValueInt64() As Boolean
    ''' <summary>
    ''' Output that Read directs rows to; the default of zero turns off all directing and error
    ''' redirection.
    ''' </summary>
    Private _mBufferOutputID As Integer = 0
    Private _mRowFlagColumn As String = String.Empty
    ''' <summary>
    ''' Buffer index of the row-flag column, or -1 when none was found. In that case Read directs
    ''' every row to the output instead of inspecting flags.
    ''' </summary>
    Private _mRowFlagColumnIndex As Int32 = -1
    ''' <summary>
    ''' Buffer index of the column that receives an error description; -1 means Read writes no
    ''' description.
    ''' </summary>
    Private _mErrorDescriptionIndex As Int32 = -1
    Private _mRowFlagColumnSettings As RowFlagColumnSettings = Nothing

    Protected ReadOnly Property BulkCopy As SqlBulkCopy
        Get
            Return _mBulkCopy
        End Get
    End Property

    Private _mBulkCopy As SqlBulkCopy

    Protected ReadOnly Property ColumnCount As Integer
        Get
            Return _mColumnCount
        End Get
    End Property

    Private _mColumnCount As Integer

    Protected ReadOnly Property ColumnIds As String()
        Get
            Return _mColumnIDs
        End Get
    End Property

    Private _mColumnIDs() As String

    Protected ReadOnly Property ColumnIndexes As Integer()
        Get
            Return _mColumnIndexes
        End Get
    End Property

    Private _mColumnIndexes() As Integer

    Protected ReadOnly Property ColumnTypes As Type()
        Get
            Return _mColumnTypes
        End Get
    End Property

    Private _mColumnTypes() As Type

    ''' <summary>
    ''' Guards the ordinal-based members by throwing ApplicationException when the ordinal is
    ''' negative or greater than _mColumnCount.
    ''' </summary>
    Protected Sub DoesColumnExist(columnIndex As Int32)

        If columnIndex < 0 OrElse columnIndex > _mColumnCount Then
            Throw New ApplicationException(String.Format("Column does not exist for index ({0})", columnIndex))
        End If
    End Sub

    ''' <summary>
    ''' Takes a buffer index, not a reader ordinal. Nothing becomes DBNull. Blob columns are read
    ''' whole and decoded: DT_NTEXT as UTF-16, DT_TEXT with the column's code page, and DT_IMAGE as
    ''' raw bytes. Any other blob type leaves the BlobColumn object itself as the value.
    ''' </summary>
    Private Function GetColumnValue(columnIndex As Int32) As Object
        Dim columnValue As Object = _mBuffer(columnIndex)

        If Nothing Is columnValue Then
            columnValue = DBNull.Value
        Else
            Dim column As BlobColumn = TryCast(columnValue, BlobColumn)

            If Not (column Is Nothing) Then
                If column.IsNull Then
                    columnValue = DBNull.Value
                Else
                    Dim codePage As Integer = _mBuffer.GetColumnInfo(columnIndex).CodePage
                    Dim length As UInteger = _mBuffer.GetBlobLength(columnIndex)
                    ' GetBlobData takes an Integer length, so the unsigned blob length must fit in
                    ' Int32 before it is converted.
                    If length < 0 OrElse length > Int32.MaxValue Then Throw New Exception("GetBlobLength out of range, Min & Max Int32.")
                    Dim lengthAsInteger As Integer = Convert.ToInt32(length)
                    Dim blobData As Byte() = _mBuffer.GetBlobData(columnIndex, 0, lengthAsInteger)
                    Select Case _mBuffer.GetColumnInfo(columnIndex).DataType
                        Case DataType.DT_NTEXT
                            columnValue = Encoding.Unicode.GetString(blobData, 0, lengthAsInteger)
                        Case DataType.DT_TEXT
                            columnValue = Encoding.GetEncoding(codePage).GetString(blobData, 0, lengthAsInteger)
                        Case DataType.DT_IMAGE
                            columnValue = blobData
                    End Select
                End If
            End If
        End If

        Return columnValue
    End Function

    Public Sub Close() Implements System.Data.IDataReader.Close
        ' Do nothing here
    End Sub

    ''' <summary>
    ''' Only drops the reference to the SqlBulkCopy. Run uses that field, so it needs a new
    ''' Initialize after this call.
    ''' </summary>
    Public Sub Dispose() Implements System.Data.IDataReader.Dispose
        If Not _mBulkCopy Is Nothing Then
            _mBulkCopy = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The typed getters return fixed defaults whatever the row holds. Real values come only
    ''' through GetValue, GetValues, GetString and the integer indexer.
    ''' </summary>
    Public Function GetBoolean(i As Integer) As Boolean Implements System.Data.IDataReader.GetBoolean
        Return False
    End Function ' GetBoolean

    Public Function GetByte(i As Integer) As Byte Implements System.Data.IDataReader.GetByte
        Return 0
    End Function ' GetByte

    Public Function GetBytes(i As Integer, fieldOffset As Long, buffer() As Byte, bufferoffset As Integer, length As Integer) As Long Implements System.Data.IDataReader.GetBytes
        Return 0
    End Function ' GetBytes

    Public Function GetChar(i As Integer) As Char Implements System.Data.IDataReader.GetChar
        Return ChrW(0)
    End Function ' GetChar

    Public Function GetChars(i As Integer, fieldOffset As Long, buffer() As Char, bufferoffset As Integer, length As Integer) As Long Implements System.Data.IDataReader.GetChars
        Return 0
    End Function ' GetChars

    Public Function GetData(i As Integer) As IDataReader Implements System.Data.IDataReader.GetData
        Return Nothing
    End Function ' GetData

    ''' <summary>
    ''' Reports the managed type's full name, e.g. "System.String" for a string column.
    ''' </summary>
    Public Function GetDataTypeName(i As Integer) As String Implements System.Data.IDataReader.GetDataTypeName
        DoesColumnExist(i)
        Return _mColumnTypes(i).ToString()
    End Function ' GetDataTypeName

    Public Function GetDateTime(i As Integer) As DateTime Implements System.Data.IDataReader.GetDateTime
        Return DateTime.MinValue
    End Function ' GetDateTime

    Public Function GetDecimal(i As Integer) As Decimal Implements System.Data.IDataReader.GetDecimal
        Return [Decimal].Zero
    End Function ' GetDecimal

    Public Function GetDouble(i As Integer) As Double Implements System.Data.IDataReader.GetDouble
        Return 0.0
    End Function ' GetDouble

    Public Function GetFieldType(i As Integer) As Type Implements System.Data.IDataReader.GetFieldType
        DoesColumnExist(i)
        Return _mColumnTypes(i)
    End Function ' GetFieldType

    Public Function GetFloat(i As Integer) As Single Implements System.Data.IDataReader.GetFloat
        Return 0.0
    End Function ' GetFloat

    Public Function GetGuid(i As Integer) As System.Guid Implements System.Data.IDataReader.GetGuid
        Return Guid.Empty
    End Function ' GetGuid

    Public Function GetInt16(i As Integer) As Short Implements System.Data.IDataReader.GetInt16
        Return 0
    End Function ' GetInt16

    Public Function GetInt32(i As Integer) As Integer Implements System.Data.IDataReader.GetInt32
        Return 0
    End Function ' GetInt32

    Public Function GetInt64(i As Integer) As Long Implements System.Data.IDataReader.GetInt64
        Return 0
    End Function ' GetInt64

    Public Function GetName(i As Integer) As String Implements System.Data.IDataReader.GetName
        DoesColumnExist(i)
        Return _mIndexNames(i)
    End Function ' GetName

    ''' <summary>
    ''' Returns 0 for every name.
    ''' </summary>
    Public Function GetOrdinal(name As String) As Integer Implements System.Data.IDataReader.GetOrdinal
        Return 0
    End Function ' GetOrdinal

    Public Function GetSchemaTable() As DataTable Implements System.Data.IDataReader.GetSchemaTable
        Return Nothing
    End Function ' GetSchemaTable

    ''' <summary>
    ''' String-typed columns are read with PipelineBuffer.GetString. Others go through
    ''' GetColumnValue and Convert.ToString, so a null value becomes an empty string.
    ''' </summary>
    Public Overridable Function GetString(i As Integer) As String Implements System.Data.IDataReader.GetString
        DoesColumnExist(i)

        Dim columnValueAsString As String
        Dim indexIntoBuffer As Int32 = _mColumnIndexes(i)

        If Not _mColumnTypes(i) Is GetType(String) Then
            columnValueAsString = Convert.ToString(GetColumnValue(indexIntoBuffer))
        Else
            columnValueAsString = _mBuffer.GetString(indexIntoBuffer)
        End If

        Return columnValueAsString
    End Function ' GetString

    Public Overridable Function GetValue(i As Integer) As Object Implements System.Data.IDataReader.GetValue
        DoesColumnExist(i)

        Dim indexIntoBuffer As Int32 = _mColumnIndexes(i)
        Dim columnValue As Object = GetColumnValue(indexIntoBuffer)

        Return columnValue
    End Function ' GetValue

    ''' <summary>
    ''' Fills the shorter of the array and the column count; e.g. a 5-slot array with 3 columns
    ''' fills slots 0 to 2, returns 3 and leaves slots 3 and 4 untouched.
    ''' </summary>
    Public Overridable Function GetValues(values() As Object) As Integer Implements System.Data.IDataReader.GetValues
        ' Do only as many columns as we can
        Dim columnsToCopy As Integer = values.Length
        If columnsToCopy > _mColumnCount Then
            columnsToCopy = _mColumnCount
        End If

        For index As Integer = 0 To columnsToCopy - 1
            Dim indexIntoBuffer As Integer = _mColumnIndexes(index)
            values(index) = GetColumnValue(indexIntoBuffer)
        Next index

        Return columnsToCopy
    End Function ' GetValues


    ''' <summary>
    ''' Must run before Run. The destination must implement IExtendedPipelineComponent, or the CType
    ''' cast throws. The settings turn on row-flag handling. errorRowDescriptionIndex is a buffer
    ''' index used by Read.
    ''' </summary>
    Public Sub Initialize(destination As PipelineComponent, mappedColumnProperty As String, Optional rowFlagColumnSettings As RowFlagColumnSettings = Nothing, Optional errorRowDescriptionIndex As Integer = -1)
        _mRowFlagColumnSettings = rowFlagColumnSettings : _mErrorDescriptionIndex = errorRowDescriptionIndex
        Dim extendedPipeline As IExtendedPipelineComponent = CType(destination, IExtendedPipelineComponent)
        ' Setup the copy so that it streams directly to the server
        If Not extendedPipeline.UsingExternalTransaction Then
            _mBulkCopy = New SqlBulkCopy(DirectCast(extendedPipeline.Connection, SqlConnection), _
                                         SqlBulkCopyOptions.Default, _
                                         DirectCast(extendedPipeline.Transaction, SqlTransaction))
        Else
            _mBulkCopy = New SqlBulkCopy(DirectCast(extendedPipeline.Connection, SqlConnection), _
                                         SqlBulkCopyOptions.Default, _
                                         Nothing)
        End If
        ' Every WriteToServer targets the component's temp table and may run up to 600 seconds.
        _mBulkCopy.DestinationTableName = extendedPipeline.TempTableName
        _mBulkCopy.BulkCopyTimeout = 600

        ' Precompute the column count and mapping info
        Dim input As IDTSInput100 = destination.ComponentMetaData.InputCollection(0)
        ' Only input columns with a custom property named mappedColumnProperty are copied. That
        ' property's value becomes the destination column name.
        Dim inputColumns As IList(Of IDTSInputColumn100) = GetMappedInputColumns(input.InputColumnCollection, mappedColumnProperty)
        _mColumnCount = inputColumns.Count
        ' The offset sets the loop's upper bound. With 1 the loop covers every ordinal; with 2 it
        ' stops one short, leaving the last slot for the appended flag column. E.g. 4 mapped
        ' columns and an unmapped flag column give a count of 5, the loop runs x = 0 to 3, and
        ' slot 4 holds the flag.
        Dim selectedRowFlagColumnOffset As Integer = 1 ' Start by adding the rowflag column buffer column...

        ' Check to see if there is no rowflag column input column and if the input has the ColumnName given to us...
        Dim rowFlagInputColumnExists As Boolean = False
        Dim x As Integer
        ' When the flag column is already mapped, no slot is added; its buffer index is captured
        ' inside the loop instead.
        If Not rowFlagColumnSettings Is Nothing Then
            _mRowFlagColumn = rowFlagColumnSettings.RowFlagColumn
            For Each c As IDTSInputColumn100 In inputColumns
                If c.Name = rowFlagColumnSettings.RowFlagColumn Then
                    rowFlagInputColumnExists = True
                End If
            Next

            If rowFlagInputColumnExists = False Then
                _mColumnCount += 1
                selectedRowFlagColumnOffset = 2
            End If
        End If

        ' The arrays are sized to the final count, so the appended flag slot, if any, is included.
        _mColumnIndexes = New Integer(_mColumnCount - 1) {}
        _mColumnTypes = New Type(_mColumnCount - 1) {}
        _mIsValueInt64 = New Boolean((_mColumnCount) - 1) {}
        _mIndexNames = New String(_mColumnCount - 1) {}
        _mColumnIDs = New String(_mColumnCount - 1) {}
        ' When the loop ends, x is one past its bound. With an offset of 2 that is exactly the
        ' reserved last slot, which the flag block below reuses.
        For x = 0 To _mColumnCount - selectedRowFlagColumnOffset
            ' Get the input column
            Dim inputColumn As IDTSInputColumn100 = inputColumns(x)
            _mIndexNames(x) = inputColumn.Name
            _mColumnIDs(x) = inputColumn.IdentificationString


            extendedPipeline.ComponentFireInformation(0, "SqlPipelineBufferBulkCopyReader", String.Format("Mapping {0} to {1}", inputColumn.Name, inputColumn.CustomPropertyCollection(mappedColumnProperty).Value), "", 0, False)

            ' Map the columns from the source to the output... BIND THEM!
            Dim mapping = New SqlBulkCopyColumnMapping(inputColumn.Name, inputColumn.CustomPropertyCollection(mappedColumnProperty).Value.ToString)
            ' Setting SourceOrdinal to x ties the mapping to this reader ordinal, matching what
            ' GetValue and GetValues return.
            mapping.SourceOrdinal = x
            _mBulkCopy.ColumnMappings.Add(mapping)

            ' Scan the column types
            Dim inputColType As DataType = inputColumn.DataType

            Dim int64 As Boolean = False
            ' The buffer type is first made managed-compatible and then turned into the record
            ' type that GetFieldType and GetString rely on.
            Dim _mColumnTypeManaged As DataType = extendedPipeline.ConvertBufferDataTypeToFitManaged(inputColType, int64)
            _mColumnTypes(x) = extendedPipeline.BufferTypeToDataRecordType(_mColumnTypeManaged)
            _mIsValueInt64(x) = int64

            ' Without a BufferManager the buffer indexes keep their default of 0, and the flag
            ' index stays -1.
            If Not destination.BufferManager Is Nothing Then
                _mColumnIndexes(x) = destination.BufferManager.FindColumnByLineageID(input.Buffer, inputColumn.LineageID)

                'get the index for the row flag column
                If _mRowFlagColumn = inputColumn.Name Then
                    _mRowFlagColumnIndex = _mColumnIndexes(x)
                End If

            End If

        Next

        ' Add the flag column if the flag column does not already exist on the input...
        If rowFlagInputColumnExists = False Then
            If Not rowFlagColumnSettings Is Nothing Then
                Dim rowFlagColumnIDS As IDTSInputColumn100 = Nothing
                ' Searches the whole input collection because the flag column is not among the
                ' mapped columns. It throws if the column is not on the input at all.
                For Each c As IDTSInputColumn100 In input.InputColumnCollection
                    If c.Name = rowFlagColumnSettings.RowFlagColumn Then
                        rowFlagColumnIDS = c
                        Exit For
                    End If
                Next
                If rowFlagColumnIDS Is Nothing Then
                    Throw New Exception("Could not find the flag column in the source columns. Column name is '" & rowFlagColumnSettings.RowFlagColumn & "'")
                End If

                _mIndexNames(x) = rowFlagColumnIDS.Name
                _mColumnIDs(x) = rowFlagColumnIDS.IdentificationString

                ' Map the columns from the source to the output... BIND THEM!
                Dim mapping = New SqlBulkCopyColumnMapping(rowFlagColumnIDS.Name, rowFlagColumnSettings.RowFlagColumn)
                mapping.SourceOrdinal = x
                _mBulkCopy.ColumnMappings.Add(mapping)

                ' Scan the column types
                Dim inputColType As DataType = rowFlagColumnIDS.DataType

                Dim int64 As Boolean = False
                Dim _mColumnTypeManaged As DataType = extendedPipeline.ConvertBufferDataTypeToFitManaged(inputColType, int64)
                _mColumnTypes(x) = extendedPipeline.BufferTypeToDataRecordType(_mColumnTypeManaged)
                _mIsValueInt64(x) = int64

                If Not destination.BufferManager Is Nothing Then
                    _mColumnIndexes(x) = destination.BufferManager.FindColumnByLineageID(input.Buffer, rowFlagColumnIDS.LineageID)
                    _mRowFlagColumnIndex = _mColumnIndexes(x)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps input order. A column whose property check throws is silently left out rather than
    ''' failing Initialize.
    ''' </summary>
    Private Function GetMappedInputColumns(inputColumns As IDTSInputColumnCollection100, mappedColumnProperty As String) As List(Of IDTSInputColumn100)
        Dim newdatacolumns As New List(Of IDTSInputColumn100)
        For Each column As IDTSInputColumn100 In inputColumns
            Try
                If column.CustomPropertyCollection.OfType(Of IDTSCustomProperty100).FirstOrDefault(Function(x) x.Name = mappedColumnProperty) IsNot Nothing Then
                    newdatacolumns.Add(column)
                End If
            Catch

            End Try
        Next
        Return newdatacolumns
    End Function

    ''' <summary>
    ''' Reads the buffer's null flag directly at the translated index, without fetching the value.
    ''' </summary>
    Public Function IsDBNull(i As Integer) As Boolean Implements System.Data.IDataReader.IsDBNull
        DoesColumnExist(i)
        Dim indexIntoBuffer As Integer = _mColumnIndexes(i)
        Dim columnIsNull As Boolean = _mBuffer.IsNull(indexIntoBuffer)

        Return columnIsNull
    End Function ' IsDBNull

    Public Function NextResult() As Boolean Implements System.Data.IDataReader.NextResult
        Return False
    End Function ' NextResult

    ''' <summary>
    ''' Binds the buffer and output ID, then blocks while SqlBulkCopy pulls every row through Read
    ''' and the value getters. An output ID of zero skips all directing.
    ''' </summary>
    Public Sub Run(buffer As PipelineBuffer, Optional bufferOutputID As Integer = 0)
        ' Setup the batch buffer to write out to the server
        _mBufferOutputID = bufferOutputID
        _mBuffer = buffer

        ' Send it
        _mBulkCopy.WriteToServer(Me)
    End Sub

    ''' <summary>
    ''' Advances the buffer until EndOfRowset, and every row reached is still returned to
    ''' SqlBulkCopy. With a positive output ID and no flag column, each row is directed to that
    ''' output. With a flag column, a row matching UpdateValue or DeleteValue while no keys are
    ''' defined, or matching RejectValue, goes to the error output with code 1000, 1001 or 1002.
    ''' Other flagged rows are not directed.
    ''' </summary>
    Public Overridable Function Read() As Boolean Implements System.Data.IDataReader.Read
        Dim hasRows As Boolean = False

        If _mBuffer.EndOfRowset = False Then
            ' Move to the next row
            hasRows = _mBuffer.NextRow()
            If _mBufferOutputID > 0 And hasRows Then
                If _mRowFlagColumnIndex > -1 Then

                    ' The flag value is compared as a string through Convert.ToString, so the
                    ' settings values must match its text form.
                    If Convert.ToString(_mBuffer(_mRowFlagColumnIndex)) = _mRowFlagColumnSettings.UpdateValue AndAlso _mRowFlagColumnSettings.IsKeyDefined = False Then
                        If _mErrorDescriptionIndex > -1 Then _mBuffer(_mErrorDescriptionIndex) = "An update was detected and no keys are defined for this update action to occur. You must define keys in the Upsert."
                        _mBuffer.DirectErrorRow(_mBufferOutputID, 1000, _mRowFlagColumnIndex)
                    End If
                    If Convert.ToString(_mBuffer(_mRowFlagColumnIndex)) = _mRowFlagColumnSettings.DeleteValue AndAlso _mRowFlagColumnSettings.IsKeyDefined = False Then
                        If _mErrorDescriptionIndex > -1 Then _mBuffer(_mErrorDescriptionIndex) = "A delete was detected and no keys are defined for this delete action to occur. You must define keys in the Upsert."
                        _mBuffer.DirectErrorRow(_mBufferOutputID, 1001, _mRowFlagColumnIndex)
                    End If
                    If Convert.ToString(_mBuffer(_mRowFlagColumnIndex)) = _mRowFlagColumnSettings.RejectValue Then
                        If _mErrorDescriptionIndex > -1 Then _mBuffer(_mErrorDescriptionIndex) = "Row was marked as rejected."
                        _mBuffer.DirectErrorRow(_mBufferOutputID, 1002, _mRowFlagColumnIndex)
                    End If
                Else
                    _mBuffer.DirectRow(_mBufferOutputID)
                End If
            End If
        End If
        Return hasRows
    End Function ' Read

    Public ReadOnly Property Depth As System.Int32 Implements System.Data.IDataReader.Depth
        Get
            Return 0
        End Get
    End Property 'Depth

    ''' <summary>
    ''' Includes the appended flag slot, so SqlBulkCopy sees the flag column as the last field.
    ''' </summary>
    Public ReadOnly Property FieldCount As System.Int32 Implements System.Data.IDataReader.FieldCount
        Get
            Return _mColumnCount
        End Get
    End Property 'FieldCount

    Public ReadOnly Property IsClosed As System.Boolean Implements System.Data.IDataReader.IsClosed
        Get
            Return False
        End Get
    End Property 'IsClosed

    ''' <summary>
    ''' The name-based indexer always returns Nothing; only the ordinal indexer reads the buffer.
    ''' </summary>
    Default Public ReadOnly Property Item(name As String) As Object Implements System.Data.IDataReader.Item
        Get
            Return Nothing
        End Get
    End Property 'Item

    Default Public ReadOnly Property Item(i As Integer) As Object Implements System.Data.IDataReader.Item
        Get
            DoesColumnExist(i)
            Dim indexIntoBuffer As Integer = _mColumnIndexes(i)
            Return GetColumnValue(indexIntoBuffer)
        End Get
    End Property 'Item


    ''' <summary>
    ''' Reports the buffer's row count, not the number of rows written to the server.
    ''' </summary>
    Public ReadOnly Property RecordsAffected As System.Int32 Implements System.Data.IDataReader.RecordsAffected
        Get
            Return _mBuffer.RowCount
        End Get
    End Property


End Class ' SqlPipelineBufferBulkCopyReader

#Region " Just For Upsert's StagingUpdateDataReader (Only)..."

''' <summary>
''' Reuses the base Initialize for the connection, mappings, timeout and ordinal arrays, but takes
''' its rows from a DataRow array. Its Run overloads rather than overrides the base Run and calls
''' WriteToServer with the array itself. Read and the overridden getters walk the array through
''' _currentIndex.
''' </summary>
Class SqlPipelineBufferBulkCopyReaderSingleRow
    Inherits ZENMEFEN.TaskFactory.SqlPipelineBufferBulkCopyReader

    Private _buffer As System.Data.DataRow()
    ''' <summary>
    ''' A value of -1 means positioned before the first row; Read moves it to 0.
    ''' </summary>
    Private _currentIndex As Int32 = -1

    Public Sub Run(buffer As System.Data.DataRow())
        ' Setup the batch buffer to write out to the server
        _buffer = buffer
        ' The row position restarts before the first row for each new array.
        _currentIndex = -1
        ' Send it
        BulkCopy.WriteToServer(buffer)
    End Sub

    ''' <summary>
    ''' Moves through the array one row per call; e.g. with 3 rows it returns True three times
    ''' (indexes 0, 1 and 2) and then False. An empty array returns False at once.
    ''' </summary>
    Public Overrides Function Read() As Boolean
        Dim hasRows As Boolean = False

        If _currentIndex + 1 < _buffer.Length Then
            _currentIndex += 1
            hasRows = True
        End If
        Return hasRows
    End Function ' Read

    ''' <summary>
    ''' Private, so the base class's own members still call the base GetColumnValue; only the
    ''' overrides here use this one. It reads the current DataRow by the position stored in
    ''' ColumnIndexes and turns Nothing into DBNull.
    ''' </summary>
    Private Function GetColumnValue(columnIndex As Int32) As Object
        Dim columnValue As Object = _buffer(_currentIndex).Item(columnIndex)

        If Nothing Is columnValue Then
            columnValue = DBNull.Value
        End If
        Return columnValue
    End Function


#Region " Single Row Overrides "

    ''' <summary>
    ''' Both branches end in Convert.ToString; string-typed columns read the DataRow directly and
    ''' skip the Nothing-to-DBNull step.
    ''' </summary>
    Public Overrides Function GetString(i As Integer) As String
        DoesColumnExist(i)

        Dim columnValueAsString As String
        Dim indexIntoBuffer As Int32 = ColumnIndexes(i)

        If ColumnTypes(i) Is GetType(String) Then
            columnValueAsString = Convert.ToString(_buffer(_currentIndex).Item(indexIntoBuffer))
        Else
            columnValueAsString = Convert.ToString(GetColumnValue(indexIntoBuffer))
        End If

        Return columnValueAsString
    End Function ' GetString

    Public Overrides Function GetValue(i As Integer) As Object
        DoesColumnExist(i)

        Dim indexIntoBuffer As Int32 = ColumnIndexes(i)
        Dim columnValue As Object = GetColumnValue(indexIntoBuffer)

        Return columnValue
    End Function ' GetValue

    ''' <summary>
    ''' Same truncation rule as the base class: fills at most ColumnCount slots and returns how many
    ''' it filled.
    ''' </summary>
    Public Overrides Function GetValues(values() As Object) As Integer
        ' Do only as many columns as we can
        Dim columnsToCopy As Integer = values.Length
        If columnsToCopy > ColumnCount Then columnsToCopy = ColumnCount

        For index As Integer = 0 To columnsToCopy - 1
            Dim indexIntoBuffer As Integer = ColumnIndexes(index)
            values(index) = GetColumnValue(indexIntoBuffer)
        Next

        Return columnsToCopy
    End Function ' GetValues

#End Region

End Class

#End Region

''' <summary>
''' Can be applied only to properties; PersistAs stores a name in _name, and nothing in this file
''' reads it.
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
Public Class TaskPropertyAttribute
    Inherits Attribute

    Public Property PersistAs() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Private _name As String

End Class
