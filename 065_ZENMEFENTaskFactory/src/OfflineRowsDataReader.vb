' Presents an in-memory array of DataRow objects as a forward-only reader over the base reader's
' column layout. WriteRows stores the array and resets the cursor before passing the rows to
' SqlBulkCopy.WriteToServer. Read moves the shared cursor one row at a time, and the getters read
' the cursor's row, mapping each reader column through ColumnPositions to a row ordinal.
Imports ZENMEFEN.TaskFactory
Class OfflineRowsDataReader
    Inherits SqlPipelineBufferBulkCopyReader

    Private offlineRows() As DataRow
    ''' <summary>
    ''' -1 means before the first row, so Read must advance it before any getter indexes the array.
    ''' </summary>
    Private currentOfflineRowIndex As Integer = -1

    Public Sub New()
    End Sub

    Public Sub WriteRows(ByVal rows As DataRow())
        offlineRows = rows
        ' Resetting lets a second batch start again from its first row.
        currentOfflineRowIndex = -1
        SqlBulkCopy.WriteToServer(rows)
    End Sub


    Public Overrides Function Read() As Boolean
        Dim hasMoreRows As Boolean

        ' With 3 rows the index goes -1, 0, 1, 2, returning True three times, then False.
        If currentOfflineRowIndex < offlineRows.Length - 1 Then
            currentOfflineRowIndex += 1
            hasMoreRows = True
        Else
            hasMoreRows = False
        End If

        Return hasMoreRows
    End Function
    Private Function GetValueSpecial(ByVal ordinal As Integer) As Object
        Dim returnValue As Object

        returnValue = offlineRows(currentOfflineRowIndex)(ordinal)

        ' A Nothing cell is handed out as DBNull.Value, the database null marker.
        If returnValue Is Nothing Then
            returnValue = DBNull.Value
        End If

        Return returnValue
    End Function
    Public Overrides Function GetString(ByVal i As Integer) As String
        ThrowOnBadColumnIndex(i)
        Dim value As String
        Dim colIndex As Integer = ColumnPositions(i)

        If ColumnTypes(i) Is GetType(String) Then
            value = Convert.ToString(offlineRows(currentOfflineRowIndex)(colIndex))
        Else
            value = Convert.ToString(GetValueSpecial(colIndex))
        End If
        Return value
    End Function
    Public Overrides Function GetValue(ByVal i As Integer) As Object
        ThrowOnBadColumnIndex(i)
        Dim colIndex As Integer = ColumnPositions(i)
        Return GetValueSpecial(colIndex)
    End Function
    Public Overrides Function GetValues(ByVal values() As Object) As Integer
        Dim length As Integer = values.Length
        ' At most ColumnCount entries are filled; a 10-slot array over 4 columns fills 4 and
        ' returns 4.
        If length > ColumnCount Then
            length = ColumnCount
        End If
        For i As Integer = 0 To length - 1 Step 1
            Dim colIndex As Integer = ColumnPositions(i)
            values(i) = GetValueSpecial(colIndex)
        Next
        Return length
    End Function

End Class

