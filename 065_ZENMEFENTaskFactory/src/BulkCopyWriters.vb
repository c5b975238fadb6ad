Imports Microsoft.SqlServer.Dts.Pipeline

''' <summary>
''' Bulk-copies the rows of each input buffer into the component's temp table through
''' SqlPipelineBufferBulkCopyReader (SetupWriter, then PopulateSQLData per buffer). A non-zero
''' output ID directs each copied row to that output.
''' </summary>
Friend Class BulkWriter
    Implements IDisposable

    Private _reader As SqlPipelineBufferBulkCopyReader

    Public Sub Init(component As PipelineComponent, tableOrViewName As String, Optional rowFlagSettings As RowFlagColumnSettings = Nothing, Optional errorColumnIndex As Integer = -1)
        _reader = New SqlPipelineBufferBulkCopyReader()
        _reader.SetupWriter(component, tableOrViewName, rowFlagSettings, errorColumnIndex)
    End Sub

    Public Sub Write(buffer As PipelineBuffer, outputID As Integer)
        _reader.PopulateSQLData(buffer, outputID)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _reader IsNot Nothing Then
            _reader.Dispose()
            _reader = Nothing
        End If
    End Sub
End Class

''' <summary>
''' Writes detached DataRows to the temp table one call at a time through OfflineRowsDataReader.
''' </summary>
Friend Class RowByRowWriter
    Implements IDisposable

    Private _reader As OfflineRowsDataReader

    Public Sub Init(component As PipelineComponent, tableOrViewName As String, Optional rowFlagSettings As RowFlagColumnSettings = Nothing, Optional errorColumnIndex As Integer = -1)
        _reader = New OfflineRowsDataReader()
        _reader.SetupWriter(component, tableOrViewName, rowFlagSettings, errorColumnIndex)
    End Sub

    Public Sub Write(rows As DataRow())
        _reader.WriteRows(rows)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _reader IsNot Nothing Then
            _reader.Dispose()
            _reader = Nothing
        End If
    End Sub
End Class

''' <summary>
''' The Update Batch transform's bulk writer: BulkWriter with the names its caller uses.
''' </summary>
Friend Class InputBufferManager
    Inherits BulkWriter

    Public Sub PreExecute(component As PipelineComponent, tableOrViewName As String, rowFlagSettings As RowFlagColumnSettings, errorColumnIndex As Integer)
        Init(component, tableOrViewName, rowFlagSettings, errorColumnIndex)
    End Sub

    Public Sub AddInputBuffer(buffer As PipelineBuffer, outputID As Integer)
        Write(buffer, outputID)
    End Sub
End Class

Namespace ConnectionContextManagement
    ''' <summary>
    ''' The Delete Batch transform's bulk writer: BulkWriter with the names its caller uses.
    ''' </summary>
    Friend Class ConnectionContextManagement
        Inherits BulkWriter

        Public Sub Initialize(component As PipelineComponent, tableOrViewName As String, rowFlagSettings As RowFlagColumnSettings, errorColumnIndex As Integer)
            Init(component, tableOrViewName, rowFlagSettings, errorColumnIndex)
        End Sub

        Public Sub ProcessInput(buffer As PipelineBuffer, outputID As Integer)
            Write(buffer, outputID)
        End Sub
    End Class
End Namespace
