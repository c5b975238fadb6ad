Imports System.Data.SQLite
Imports System.Text

''' <summary>
''' Inserts rows into one SQLite table through one prepared, parameterised INSERT. Rows are
''' written inside a transaction that is committed every CommitMax rows and by Flush.
''' Parameters are bound in the order AddParameter was called, so Insert takes the values in
''' that order.
''' </summary>
Public Class SQLiteBulkInsert

    Private ReadOnly _connection As SQLiteConnection
    Private ReadOnly _tableName As String
    Private ReadOnly _columns As New List(Of String)
    Private ReadOnly _types As New List(Of DbType)
    Private _command As SQLiteCommand
    Private _transaction As SQLiteTransaction
    Private _rowsInTransaction As UInteger

    Public Property CommitMax As UInteger = 10000UI

    Public Sub New(connection As SQLiteConnection, tableName As String)
        _connection = connection
        _tableName = tableName
    End Sub

    Public Sub AddParameter(name As String, dbType As DbType)
        _columns.Add(name)
        _types.Add(dbType)
        ' A new column makes any prepared command out of date.
        If _command IsNot Nothing Then
            _command.Dispose()
            _command = Nothing
        End If
    End Sub

    Private Function BuildCommand() As SQLiteCommand
        Dim columns As New StringBuilder()
        Dim values As New StringBuilder()
        Dim cmd As New SQLiteCommand(_connection)
        For i As Integer = 0 To _columns.Count - 1
            If i > 0 Then
                columns.Append(",")
                values.Append(",")
            End If
            columns.Append("[").Append(_columns(i).Replace("]", "]]")).Append("]")
            values.Append("@p").Append(i)
            Dim p As New SQLiteParameter("@p" & i, _types(i))
            cmd.Parameters.Add(p)
        Next
        cmd.CommandText = "INSERT INTO [" & _tableName.Replace("]", "]]") & "] (" & columns.ToString() & ") VALUES (" & values.ToString() & ")"
        Return cmd
    End Function

    Public Sub Insert(values As Object())
        If values.Length <> _columns.Count Then
            Throw New ArgumentException(String.Format("Expected {0} values, got {1}.", _columns.Count, values.Length), "values")
        End If
        If _command Is Nothing Then
            _command = BuildCommand()
        End If
        If _transaction Is Nothing Then
            _transaction = _connection.BeginTransaction()
            _command.Transaction = _transaction
        End If
        For i As Integer = 0 To values.Length - 1
            _command.Parameters(i).Value = If(values(i), DBNull.Value)
        Next
        _command.ExecuteNonQuery()
        _rowsInTransaction += 1UI
        If CommitMax > 0UI AndAlso _rowsInTransaction >= CommitMax Then
            Flush()
        End If
    End Sub

    ''' <summary>
    ''' Commits the rows written since the last commit.
    ''' </summary>
    Public Sub Flush()
        If _transaction IsNot Nothing Then
            _transaction.Commit()
            _transaction.Dispose()
            _transaction = Nothing
        End If
        _rowsInTransaction = 0UI
    End Sub

End Class
