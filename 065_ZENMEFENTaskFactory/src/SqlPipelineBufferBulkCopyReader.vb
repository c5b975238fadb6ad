Option Strict On

Imports ZENMEFEN.TaskFactory
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.IO
Imports System.String
Imports System.Text
Imports System.Text.RegularExpressions

Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper


#Region "Data Records"
    ''' <summary>
    ''' Exposes one pipeline buffer as an IDataReader so SqlBulkCopy can pull rows straight from it
    ''' into the staging table. Reader ordinals are positions in the mapped column list, not buffer
    ''' indexes; _bufferColumnIndex translates between them.
    ''' </summary>
    Friend Class SqlPipelineBufferBulkCopyReader
        Implements IDataReader

#Region " Members "

        Private _buffer As PipelineBuffer
        Private _columnNames() As String ' Column names in the source data
        Private _hasBinaryColumns() As Boolean ' Does source column[n] contain binary data?

        ''' <summary>
        ''' Zero turns off row direction in Read; rows are then only read for the bulk copy and are
        ''' never directed to an output.
        ''' </summary>
        Private _rowIndex As Integer = 0
        Private _rowFlagColumn As String = String.Empty
        ''' <summary>
        ''' This holds a buffer index, not a reader ordinal, because Read indexes _buffer with it
        ''' directly. It stays -1 when there is no flag column or no buffer manager.
        ''' </summary>
        Private _rowFlagColumnIdx As Integer = -1
        ''' <summary>
        ''' This is a buffer index into which Read writes the reason text for error rows; -1 means
        ''' no text is written.
        ''' </summary>
        Private _rowFlagErrorIdx As Integer = -1

        Private _rowFlaggingInfo As RowFlagColumnSettings = Nothing
        Private _bulkCopy As SqlBulkCopy

        Private _inputColumnCount As Int32
        Private _destinationNames() As String ' Identification strings of the source columns
        Private _bufferColumnIndex() As Integer ' Column index values
        Private _columnType() As Type ' The .NET type of column[n], mapped from buffer type to fit managed type

        ' Summary:
        '    Gets the bulk copy managed implementation class.
        ' Value: You need to return the type of the specific bulk copy implementation class.
        Protected ReadOnly Property SqlBulkCopy() As SqlBulkCopy
            Get
                Return Me._bulkCopy
            End Get
        End Property
        ' Summary:
        '    Gets the number of columns in the current component input row.
        ' Returns:
        '    The number of columns in the current component input row.
        Protected ReadOnly Property ColumnCount() As Integer
            Get
                Return Me._inputColumnCount
            End Get
        End Property
        ' Summary:
        '    Gets the identification strings of each of the columns in the component input row.
        ' Value: A string array with the identification strings of the columns.
        Protected ReadOnly Property ColumnNames() As String()
            Get
                Return Me._destinationNames
            End Get
        End Property
        ' Summary:
        '    Gets an integer array with the ordinal positions of the columns in the component input row.
        ' Value: An integer array with the ordinal positions of the columns.
        Protected ReadOnly Property ColumnPositions() As Integer()
            Get
                Return Me._bufferColumnIndex
            End Get
        End Property
        ' Summary:
        '    Gets an array with the Common Language Runtime (CLR) types of the columns in the component input row.
        ' Value: A Type array with the CLR types of the columns.
        Protected ReadOnly Property ColumnTypes() As Type()
            Get
                Return Me._columnType
            End Get
        End Property


#End Region

        ' Summary:
        '    Throws an exception if the component input column index is not valid.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Exceptions:
        '   System.ApplicationException
        Protected Sub ThrowOnBadColumnIndex(ByVal i As Integer)
            If i < 0 OrElse i > Me._inputColumnCount Then
                Throw New ApplicationException(String.Format("Column does not exist for index ({0})", i))
            End If
        End Sub

        ''' <summary>
        ''' The i parameter here is a buffer column index, so callers translate the reader ordinal
        ''' through _bufferColumnIndex first. Null values come back as DBNull.Value, which
        ''' SqlBulkCopy writes as NULL.
        ''' </summary>
        Private Function InternalGetValue(ByVal i As Integer) As Object
            Dim buffObject As Object = Me._buffer(i)

            If buffObject Is Nothing Then
                Return DBNull.Value
            End If

            Dim smallLob As Microsoft.SqlServer.Dts.Pipeline.BlobColumn = TryCast(buffObject, Microsoft.SqlServer.Dts.Pipeline.BlobColumn)

            If smallLob IsNot Nothing Then
                If smallLob.IsNull Then
                    Return DBNull.Value
                Else
                    Dim buffCol As BufferColumn = Me._buffer.GetColumnInfo(i)
                    Dim cp As Integer = buffCol.CodePage
                    Dim length As UInteger = Me._buffer.GetBlobLength(i)
                    ' GetBlobData takes an Int32 length, so a blob longer than Integer.MaxValue
                    ' bytes is rejected before the conversion below.
                    If length < 0 OrElse length > Integer.MaxValue Then
                        Throw New Exception("GetBlobLength out of range, Min & Max Int32.")
                    End If

                    Dim intLength As Int32 = Convert.ToInt32(length)
                    Dim bytes() As Byte = Me._buffer.GetBlobData(i, 0, intLength)
                    Select Case CType(Me._buffer.GetColumnInfo(i).DataType, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType)
                        ' NTEXT is decoded as UTF-16, and TEXT uses the column's own code page, so
                        ' the staging table receives strings rather than raw bytes.
                        Case DataType.DT_NTEXT 'Unicode string, two bytes per char.
                            Return System.Text.Encoding.Unicode.GetString(bytes, 0, intLength)
                        Case DataType.DT_TEXT 'String with specific code page, one byte per char.
                            Return System.Text.Encoding.GetEncoding(cp).GetString(bytes, 0, intLength)
                        Case DataType.DT_IMAGE 'Binary - byte array.
                            Return bytes
                    End Select
                End If
            End If

            Return buffObject
        End Function

#Region " Reader Methods "

        ' Summary:
        '    Closes the IDataReader object.
        Public Sub Close() Implements IDataReader.Close
        End Sub

        ' Summary:
        '    Frees, releases, or resets unmanaged resources.
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not (Me._bulkCopy Is Nothing) Then
                Me._bulkCopy.Close()
                Me._bulkCopy = Nothing
            End If

        End Sub

        ' Summary:
        '    Gets a Boolean value that indicates the column contains NULL values.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    A Boolean value that indicates the column contains null values.
        Public Function GetBoolean(i As Integer) As Boolean Implements IDataReader.GetBoolean
            Return False
        End Function
        ' Summary:
        '    Gets an 8-bit unsigned integer value.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    The 8-bit unsigned integer value.
        Public Function GetByte(i As Integer) As Byte Implements IDataReader.GetByte
            Return Nothing
        End Function
        ' Summary:
        '    Reads a stream of bytes from the specified column offset into the buffer as an
        '    array, starting at the given buffer offset.
        ' Parameters:
        '   i
        '      The positional index of the column.
        '   buffer
        '      The buffer to read bytes into.
        '   bufferoffset
        '      The starting position of the read operation on the buffer.
        '   length
        '      The maximum length to copy into the buffer.
        ' Returns:
        '    The number of bytes read.
        Public Function GetBytes(i As Integer, fieldOffset As Long, buffer As Byte(), bufferoffset As Integer, length As Integer) As Long Implements IDataReader.GetBytes
            Return Nothing
        End Function
        ' Summary:
        '    Gets a character value.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    The character value.
        Public Function GetChar(i As Integer) As Char Implements IDataReader.GetChar
            Return Nothing
        End Function
        ' Summary:
        '    Reads a stream of characters from the specified column offset into the buffer
        '    as an array, starting at the given buffer offset.
        ' Parameters:
        '   i
        '      The positional index of the column.
        '   buffer
        '      The buffer.
        '   bufferoffset
        '      The starting position of the read operation on the buffer.
        '   length
        '      The maximum length to copy into the buffer.
        ' Returns:
        '    The number of characters read.
        Public Function GetChars(i As Integer, fieldOffset As Long, buffer As Char(), bufferoffset As Integer, length As Integer) As Long Implements IDataReader.GetChars
            Return Nothing
        End Function
        Public Function GetData(i As Integer) As IDataReader Implements IDataReader.GetData
            Return Nothing
        End Function
        ' Summary:
        '    Gets the database column source type name.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    A string represents the column's source type name.
        Public Function GetDataTypeName(i As Integer) As String Implements IDataReader.GetDataTypeName
            Me.ThrowOnBadColumnIndex(i)
            Return Me._columnType(i).ToString()
        End Function
        ' Summary:
        '    Gets the column value as a System.DateTime object.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    The column value as a system.datetime object.
        Public Function GetDateTime(i As Integer) As Date Implements IDataReader.GetDateTime
            Return Nothing
        End Function
        ' Summary:
        '    Gets the column value as a System.Decimal object.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    The column value as a decimal object.
        Public Function GetDecimal(i As Integer) As Decimal Implements IDataReader.GetDecimal
            Return Nothing
        End Function
        ' Summary:
        '    Gets the column as a double-precision floating point number.
        ' Parameters:
        '   i
        '      The positional index for the column.
        ' Returns:
        '    A double-precision floating point value.
        Public Function GetDouble(i As Integer) As Double Implements IDataReader.GetDouble
            Return Nothing
        End Function
        ' Summary:
        '    Gets the System.Type of the column source type.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    The types that are used by the data source.
        Public Function GetFieldType(i As Integer) As Type Implements IDataReader.GetFieldType
            Me.ThrowOnBadColumnIndex(i)
            Return Me._columnType(i)
        End Function
        ' Summary:
        '    Gets the column value a single-precision floating point number.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    The column value as a single-precision floating point number.
        Public Function GetFloat(i As Integer) As Single Implements IDataReader.GetFloat
            Return Nothing
        End Function
        ' Summary:
        '    Returns the value of the specified column as a globally-unique identifier (GUID).
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    The guid value.
        Public Function GetGuid(i As Integer) As Guid Implements IDataReader.GetGuid
            Return Nothing
        End Function
        ' Summary:
        '    Gets the column value as a 16-bit signed integer.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    The column as a 16- bit signed integer value.
        Public Function GetInt16(i As Integer) As Short Implements IDataReader.GetInt16
            Return Nothing
        End Function
        ' Summary:
        '    Gets the column value as a 32-bit signed integer.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    The column as 32-bit signed integer value.
        Public Function GetInt32(i As Integer) As Integer Implements IDataReader.GetInt32
            Return Nothing
        End Function
        ' Summary:
        '    Gets the column value as a 64-bit signed integer.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    The 64-bit signed integer value.
        Public Function GetInt64(i As Integer) As Long Implements IDataReader.GetInt64
            Return Nothing
        End Function
        ' Summary:
        '    Gets the name of the column, given the zero-based column ordinal.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    The name of the column.
        Public Function GetName(i As Integer) As String Implements IDataReader.GetName
            Me.ThrowOnBadColumnIndex(i)
            Return Me._columnNames(i)
        End Function
        ' Summary:
        '    Gets the column ordinal given the name of the column.
        ' Parameters:
        '   name
        '      The name of the column.
        ' Returns:
        '    The ordinal of the column.
        Public Function GetOrdinal(name As String) As Integer Implements IDataReader.GetOrdinal
            Return Nothing
        End Function
        ' Summary:
        '    Returns a System.Data.DataTable that describes the column metadata of the IDataReader.
        ' Returns:
        '    A System.Data.DataTable that describes the column metadata.
        Public Function GetSchemaTable() As DataTable Implements IDataReader.GetSchemaTable
            Return Nothing
        End Function
        ' Summary:
        '    Gets the column as a string value.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    The column as a string.
        Public Overridable Function GetString(i As Integer) As String Implements IDataReader.GetString
            ' String columns are read with the buffer's typed getter; every other type goes
            ' through InternalGetValue and Convert.ToString, so a null blob arrives here as
            ' DBNull.
            Me.ThrowOnBadColumnIndex(i)
            Dim idx As Integer = Me._bufferColumnIndex(i)

            ' special case, this column contains text from the buffer
            If Me._columnType(i) Is GetType(String) Then
                Return Me._buffer.GetString(idx)
            Else
                Return Convert.ToString(Me.InternalGetValue(idx))
            End If
        End Function
        ' Summary:
        '    Gets the column value in its native format.
        ' Parameters:
        '   i
        '      The positional index of the column.
        ' Returns:
        '    The column value in its native format.
        Public Overridable Function GetValue(i As Integer) As Object Implements IDataReader.GetValue
            Me.ThrowOnBadColumnIndex(i)
            Dim idx As Integer = Me._bufferColumnIndex(i)
            Return Me.InternalGetValue(idx)
        End Function
        ' Summary:
        '    Populates an array of objects with the column values in the current row.
        ' Parameters:
        '   values
        '      The preallocated array to be filled and that contains the column values from
        '      the current row.
        ' Returns:
        '    The number of instances of System.Object in the array.
        Public Overridable Function GetValues(values As Object()) As Integer Implements IDataReader.GetValues
            ' This copies no more than the caller's array can hold or the reader exposes. For
            ' example, with a 10-slot array and 4 columns it fills slots 0 to 3 and returns 4.
            Dim copyLength As Integer = values.Length
            If copyLength > Me._inputColumnCount Then
                copyLength = Me._inputColumnCount
            End If
            Dim loopTo As Integer = copyLength - 1
            For i As Integer = 0 To loopTo
                Dim idx As Integer = Me._bufferColumnIndex(i)
                values(i) = Me.InternalGetValue(idx)
            Next

            Return copyLength
        End Function

        ''' <summary>
        ''' Builds the SqlBulkCopy, its column mappings and the per-ordinal lookup arrays. It must
        ''' run before PopulateSQLData, and the component must implement IExtendedPipelineComponent
        ''' or the DirectCast throws.
        ''' </summary>
        Public Sub SetupWriter(component As PipelineComponent, tableOrViewName As String, Optional extendedJoin As RowFlagColumnSettings = Nothing, Optional ByVal errorColumnIndex As Integer = -1)
            Me._rowFlaggingInfo = extendedJoin
            Me._rowFlagErrorIdx = errorColumnIndex
            Dim ComponentUtility As IExtendedPipelineComponent = DirectCast(component, IExtendedPipelineComponent)

            ' With an external transaction, no SqlTransaction is handed to SqlBulkCopy. Otherwise
            ' the copy enlists in the component's own transaction, which must belong to the same
            ' connection.
            If Not ComponentUtility.UsingExternalTransaction Then
                Me._bulkCopy = New SqlBulkCopy(DirectCast(ComponentUtility.Connection, SqlConnection), SqlBulkCopyOptions.Default, DirectCast(ComponentUtility.Transaction, SqlTransaction))
            Else
                Me._bulkCopy = New SqlBulkCopy(DirectCast(ComponentUtility.Connection, SqlConnection), SqlBulkCopyOptions.Default, Nothing)
            End If
            Me._bulkCopy.DestinationTableName = ComponentUtility.TempTableName

            ' SqlBulkCopy measures this timeout in seconds, so a single WriteToServer call may run
            ' for up to 10 minutes.
            Me._bulkCopy.BulkCopyTimeout = 600
            Dim input As IDTSInput100 = component.ComponentMetaData.InputCollection(0)

            ' Only input columns that carry a custom property named after the table or view take
            ' part, in input collection order. That order becomes the reader ordinal order.
            Dim sourceColumns As IList(Of IDTSInputColumn100) = GetColumnListMatchingDestinationMap(input.InputColumnCollection, tableOrViewName)
            Me._inputColumnCount = sourceColumns.Count


            ' The loop below fills slots 0 to count - skip. With skip = 2 the last slot is left
            ' free for the flag column, which is appended after the loop.
            Dim skip As Integer = 1

            Dim extendedHasUpdate As Boolean = False

            Dim loopIndex As Integer
            If extendedJoin IsNot Nothing Then
                Me._rowFlagColumn = extendedJoin.RowFlagColumn
                ' check if extended join column exists
                For Each col As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In sourceColumns
                    If col.Name = extendedJoin.RowFlagColumn Then
                        extendedHasUpdate = True
                    End If
                Next
                ' The flag column is needed by Read even when it has no destination mapping. For
                ' example, 3 mapped columns plus an unmapped flag column give a count of 4: slots
                ' 0 to 2 are filled in the loop, and slot 3 holds the flag.
                If Not (extendedHasUpdate) Then
                    ' Column is not mapped, reserve a slot for it
                    _inputColumnCount += 1
                    skip = 2
                End If
            End If

            ' These arrays are all sized by the final count, including any reserved flag slot. An
            ' empty column list with no flag column gives zero-length arrays and a reader with no
            ' fields.
            Me._bufferColumnIndex = New Int32(Me._inputColumnCount - 1) {}
            Me._columnType = New Type(Me._inputColumnCount - 1) {}
            Me._hasBinaryColumns = New Boolean(Me._inputColumnCount - 1) {}
            Me._columnNames = New String(Me._inputColumnCount - 1) {}
            Me._destinationNames = New String(Me._inputColumnCount - 1) {}

            For loopIndex = 0 To Me._inputColumnCount - skip
                Dim col As IDTSInputColumn100 = sourceColumns(loopIndex)

                Me._columnNames(loopIndex) = col.Name
                Me._destinationNames(loopIndex) = col.IdentificationString

                ComponentUtility.ComponentFireInformation(0, "SqlPipelineBufferBulkCopyReader", String.Format("Mapping {0} to {1}", col.Name, col.CustomPropertyCollection(tableOrViewName).Value), "", 0, False)
                Dim scm As New SqlBulkCopyColumnMapping(col.Name, col.CustomPropertyCollection(tableOrViewName).Value.ToString)
                ' The mapping is by position, so reader ordinal loopIndex must return this
                ' column's value. GetValue and GetValues rely on that through _bufferColumnIndex.
                scm.SourceOrdinal = loopIndex
                Dim t As SqlBulkCopyColumnMapping = Me._bulkCopy.ColumnMappings.Add(scm)

                Dim dtColumn As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType = col.DataType
                Dim hasBinary As Boolean = False
                Dim dataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType = ComponentUtility.ConvertBufferDataTypeToFitManaged(dtColumn, hasBinary)

                Me._columnType(loopIndex) = ComponentUtility.BufferTypeToDataRecordType(dataType)

                Me._hasBinaryColumns(loopIndex) = hasBinary

                ' Without a buffer manager, the buffer index for this ordinal stays 0 and the flag
                ' index is not set.
                If component.BufferManager IsNot Nothing Then
                    Me._bufferColumnIndex(loopIndex) = component.BufferManager.FindColumnByLineageID(input.Buffer, col.LineageID)

                    If _rowFlagColumn = col.Name Then
                        _rowFlagColumnIdx = _bufferColumnIndex(loopIndex)
                    End If
                End If
            Next

            ' After a completed For loop, loopIndex is one past its last value, which is count -
            ' 1, the slot reserved above. With 3 mapped columns the loop ends with loopIndex = 3.
            If Not (extendedHasUpdate) AndAlso extendedJoin IsNot Nothing Then
                Dim inputCol As IDTSInputColumn100 = Nothing
                For Each col As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In input.InputColumnCollection
                    If col.Name = extendedJoin.RowFlagColumn Then
                        inputCol = col
                        Exit For
                    End If
                Next
                ' The flag column has to be an input column even when it is unmapped, because Read
                ' inspects its value for every row.
                If inputCol Is Nothing Then
                    Throw New Exception("Could not find the flag column in the source columns. Column name is '" & extendedJoin.RowFlagColumn & "'")
                Else
                    Me._columnNames(loopIndex) = inputCol.Name
                    Me._destinationNames(loopIndex) = inputCol.IdentificationString
                    'Column exists
                    Dim scm As New SqlBulkCopyColumnMapping(inputCol.Name, extendedJoin.RowFlagColumn)
                    scm.SourceOrdinal = loopIndex
                    Me._bulkCopy.ColumnMappings.Add(scm)

                    Dim dtColumn As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType = inputCol.DataType
                    Dim hasBinary As Boolean = False
                    Dim dataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType = ComponentUtility.ConvertBufferDataTypeToFitManaged(dtColumn, hasBinary)

                    Me._columnType(loopIndex) = ComponentUtility.BufferTypeToDataRecordType(dataType)

                    Me._hasBinaryColumns(loopIndex) = hasBinary

                    If component.BufferManager IsNot Nothing Then
                        Me._bufferColumnIndex(loopIndex) = component.BufferManager.FindColumnByLineageID(input.Buffer, inputCol.LineageID)
                        _rowFlagColumnIdx = _bufferColumnIndex(loopIndex)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the input columns that have a custom property named tableOrViewName. A column
        ''' whose properties throw while being read is skipped instead of failing the whole setup.
        ''' </summary>
        Private Function GetColumnListMatchingDestinationMap(ByVal cols As IDTSInputColumnCollection100, ByVal tableOrViewName As String) As List(Of IDTSInputColumn100)

            Dim mappedColumns As New List(Of IDTSInputColumn100)

            ' get a list of all the components that are mapped within our component
            For Each col As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In cols

                Try
                    ' see if we get a match on where the component has a custom property for our table/view name
                    If col.CustomPropertyCollection.OfType(Of Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100).FirstOrDefault(Function(cpy As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100) cpy.Name = tableOrViewName) IsNot Nothing Then

                        ' add to our returned list
                        mappedColumns.Add(col)
                    End If
                Catch
                End Try
            Next

            Return mappedColumns
        End Function

        ' Summary:
        '    Returns a value that indicates whether the column contains nonexistent or missing
        '    values.
        ' Parameters:
        '   i
        '      The zero-based column ordinal.
        ' Returns:
        '    true if the specified column value is equivalent to System.DBNull otherwise,
        '    false.
        Public Function IsDBNull(i As Integer) As Boolean Implements IDataReader.IsDBNull
            ' This checks the buffer's null flag directly, so a null blob reports True here as
            ' well.
            Me.ThrowOnBadColumnIndex(i)
            Dim idx As Integer = Me._bufferColumnIndex(i)
            Return Me._buffer.IsNull(idx)
        End Function
        ' Summary:
        '    Advances the data reader to the next result, when reading the results of batch
        '    Transact-SQL statements.
        ' Returns:
        '    true if there are more rowsets otherwise, false.
        Public Function NextResult() As Boolean Implements IDataReader.NextResult
            Return False
        End Function

        ''' <summary>
        ''' Copies rows into the table.
        ''' </summary>
        ''' <param name="pipelineBuffer">The pipeline buffer to copy rows from.</param>
        Public Sub PopulateSQLData(ByVal pipelineBuffer As PipelineBuffer, Optional ByVal rowIndex As Integer = 0)
            ' The buffer and row index must be set before WriteToServer, because the bulk copy
            ' calls back into Read and GetValue on this object during that call.
            Me._rowIndex = rowIndex
            Me._buffer = pipelineBuffer


            ' Use this object as the data feed to the bulk copy operation.
            Me._bulkCopy.WriteToServer(Me) ' eventually invokes IDataReader functions defined in this class
        End Sub

        ' Summary:
        '    Advances the IDataReader to the next record.
        ' Returns:
        '    true if there are more rows otherwise, false.
        ' Exceptions:
        '   System.Data.SqlClient.SqlException
        Public Overridable Function Read() As Boolean Implements IDataReader.Read
            Dim result As Boolean = False

            ' Attempt to advance to the next row
            If Not Me._buffer.EndOfRowset Then
                result = Me._buffer.NextRow()
            Else
                Return False
            End If

            ' Row direction only happens when a row index was supplied and a row was actually
            ' fetched. The bulk copy still receives every row that Read returns True for, error
            ' rows included.
            If _rowIndex > 0 And result Then

                ' When a flag column exists, only rows whose flag matches one of the three values
                ' are directed in this branch, each to the error output under its own code.
                ' Without a flag column, every row goes to the output given by _rowIndex.
                If _rowFlagColumnIdx > -1 Then
                    ' First check if the row is marked as an update.
                    If Convert.ToString(Me._buffer(_rowFlagColumnIdx)) = _rowFlaggingInfo.UpdateValue Then
                        ' Check if we have keys if we are updating.
                        If Not _rowFlaggingInfo.IsKeyDefined Then
                            If _rowFlagErrorIdx > -1 Then
                                Me._buffer(_rowFlagErrorIdx) = "An update was detected and no keys are defined for this update action to occur. You must define keys in the Upsert."
                            End If
                            ' The update branch uses code 1000, delete uses 1001, and reject uses
                            ' 1002, so the error output can tell the three cases apart.
                            Me._buffer.DirectErrorRow(_rowIndex, 1000, _rowFlagColumnIdx)
                        End If
                    End If
                    ' The flag is read again rather than cached, so each comparison sees the
                    ' current buffer value.
                    If Convert.ToString(Me._buffer(_rowFlagColumnIdx)) = _rowFlaggingInfo.DeleteValue Then
                        ' Check if we have keys if we are deleting.
                        If Not _rowFlaggingInfo.IsKeyDefined Then
                            If _rowFlagErrorIdx > -1 Then
                                Me._buffer(_rowFlagErrorIdx) = "A delete was detected and no keys are defined for this delete action to occur. You must define keys in the Upsert."
                            End If
                            Me._buffer.DirectErrorRow(_rowIndex, 1001, _rowFlagColumnIdx)
                        End If
                    End If
                    ' Rejected rows go to the error output whether or not keys are defined.
                    If Convert.ToString(Me._buffer(_rowFlagColumnIdx)) = _rowFlaggingInfo.RejectValue Then
                        If _rowFlagErrorIdx > -1 Then
                            Me._buffer(_rowFlagErrorIdx) = "Row was marked as rejected."
                        End If
                        Me._buffer.DirectErrorRow(_rowIndex, 1002, _rowFlagColumnIdx)
                    End If
                Else
                    Me._buffer.DirectRow(_rowIndex)
                End If
            End If
            Return result
        End Function
#End Region

#Region " Properties "
        ' Summary:
        '    Gets a value indicating the depth of nesting for the current row.
        ' Returns:
        '    The level of nesting.
        Public ReadOnly Property Depth() As Integer Implements IDataReader.Depth
            Get
                Return Nothing
            End Get
        End Property
        ' Summary:
        '    Gets the number of columns in the current row.
        ' Returns:
        '    The number of columns in the current record.
        Public ReadOnly Property FieldCount() As Integer Implements IDataReader.FieldCount
            Get
                Return Me._inputColumnCount
            End Get
        End Property
        ' Summary:
        '    Gets a value that indicates whether the data reader is closed.
        ' Returns:
        '    true if the data reader is closed otherwise, false.
        Public ReadOnly Property IsClosed() As Boolean Implements IDataReader.IsClosed
            Get
                Return False
            End Get
        End Property
        ' Summary:
        '    Gets the value of a column in its native format.
        ' Parameters:
        '   name
        '      The name of the column.
        Public ReadOnly Property Item(name As String) As Object Implements IDataReader.Item
            Get
                Return Nothing
            End Get
        End Property
        ' Summary:
        '    Gets the value of a column in its native format.
        ' Parameters:
        '   i
        '      The positional index of the column.
        Public ReadOnly Property Item(i As Integer) As Object Implements IDataReader.Item
            Get
                Me.ThrowOnBadColumnIndex(i)
                Dim idx As Integer = Me._bufferColumnIndex(i)
                Return Me.InternalGetValue(idx)
            End Get
        End Property
        ' Summary:
        '    Gets the number of rows changed, inserted, or deleted by execution of the SQL
        '    statement.
        ' Returns:
        '    The number of rows changed, inserted, or deleted.
        Public ReadOnly Property RecordsAffected() As Integer Implements IDataReader.RecordsAffected
            Get
                ' This reports the buffer's row count, not a count of rows written by SqlBulkCopy.
                Return Me._buffer.RowCount
            End Get
        End Property
#End Region
    End Class
#End Region


