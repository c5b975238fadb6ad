' Builds and fills a SQLite cache table for the advanced lookup. The constructor wraps the
' connection in a bulk inserter bound to table1. CreateTable then drops and recreates the cache
' table from column descriptions and registers one insert parameter per column. After that,
' WriteInsert passes rows to the inserter, SaveToTable flushes them, and CreateIndexOnTable
' indexes table1. CreateTable must run before any rows are written, because it defines the
' inserter's parameters.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.Data.SqlTypes
Imports System.Globalization
Imports System.Collections.Generic
Imports System.Text
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper


Public Class SqlLiteDataLayer
    Implements IAdvancedLookupConnectDataLayer
    ''' <summary>
    ''' The DDL commands and the bulk inserter share this connection, and it must be a
    ''' SQLiteConnection because it is cast with DirectCast.
    ''' </summary>
    Private ReadOnly connection As DbConnection
    Private ReadOnly SQLBulkInsert As SQLiteBulkInsert
    ''' <summary>
    ''' This INTEGER PRIMARY KEY column is appended after the mapped columns. In SQLite such a
    ''' column aliases the rowid, so it gets a value when inserts leave it out.
    ''' </summary>
    Private Const PrimaryKeyColumnName As String = "ThePrimaryKey__"

    Public Sub New(connection As DbConnection)
        Me.connection = connection
        ' DirectCast throws if the connection is not a SQLiteConnection.
        SQLBulkInsert = New SQLiteBulkInsert(DirectCast(Me.connection, SQLiteConnection), "table1")
        SQLBulkInsert.CommitMax = 10000UI
    End Sub

    ''' <summary>
    ''' Each CreateTable call rebuilds this insert text, and templateCommand holds it bound to the
    ''' connection.
    ''' </summary>
    Private InsertSql As String = String.Empty
    Private templateCommand As SQLiteCommand

    ''' <summary>
    ''' Example: columns A (sort key 1, DT_I4) and B (sort key 0, DT_WSTR), not case-sensitive, give
    ''' CREATE TABLE table1 ( [A] integer NOT NULL COLLATE NOCASE, [B] text NULL COLLATE NOCASE
    ''' ,[ThePrimaryKey__] INTEGER PRIMARY KEY ).
    ''' </summary>
    Friend Sub CreateTable(table As String, isCaseSensitive As Boolean, columnInfos As BasePipelineComponent.ColumnInfo())

        Dim strCreate As New System.Text.StringBuilder
        Dim sortKeyColumns As New List(Of BasePipelineComponent.ColumnInfo)
        Dim firstColumn As Boolean = True

        ' A null or empty name falls back to table1, which is the table the inserter and index
        ' use.
        If String.IsNullOrEmpty(table) Then
            table = "table1"
        End If

        Dim columns As New StringBuilder(100)
        Dim parameters As New StringBuilder(100)

        ' The drop runs as its own command before the create, so calling this again replaces any
        ' earlier cache table along with its rows and indexes.
        strCreate.AppendLine(String.Format(CultureInfo.CurrentCulture, "DROP TABLE IF EXISTS {0}", table))

        Using Cmd As IDbCommand = Me.connection.CreateCommand
            Cmd.CommandText = strCreate.ToString()
            Cmd.ExecuteNonQuery()
        End Using

        strCreate = New System.Text.StringBuilder
        strCreate.AppendLine(String.Format(CultureInfo.CurrentCulture, "CREATE TABLE {0}", table))
        strCreate.AppendLine("(")

        firstColumn = True
        templateCommand = New SQLiteCommand

        For Each columnInfo In columnInfos
            Dim strCollate As String = "NULL"
            ' Sort key columns are declared NOT NULL, so inserting a null key makes SQLite raise a
            ' constraint error, while other columns accept nulls.
            If columnInfo.SortKeyPosition <> 0 Then
                strCollate = "NOT NULL"
                sortKeyColumns.Add(columnInfo)
            End If

            ' Every column gets the same collation: NOCASE, which ignores case for ASCII letters
            ' only, or BINARY when isCaseSensitive is set.
            Dim isCollate As String = "COLLATE NOCASE"
            If isCaseSensitive Then
                isCollate = "COLLATE BINARY"
            End If

            If Not firstColumn Then
                strCreate.AppendLine(",")
            End If
            ' An unmapped data type yields an empty type name, which leaves the column with no
            ' declared type.
            strCreate.Append(String.Format(CultureInfo.CurrentCulture, "[{0}] {1} {2} {3}", columnInfo.Name, GetColumnTypeName(columnInfo), strCollate, isCollate))

            If columns.Length > 0 Then
                columns.Append(",")
            End If
            columns.AppendFormat("[{0}]", columnInfo.Name)

            If parameters.Length > 0 Then
                parameters.Append(",")
            End If
            parameters.AppendFormat("[@{0}]", columnInfo.Name)
            Dim isc As Boolean = False

            Dim columnDbType As DbType
            ' Converts the pipeline buffer type to a DbType through the shared conversions, and
            ' that DbType sets the parameter type for the bulk inserter.
            columnDbType = SharedMethods.GetDbType(SharedMethods.BufferTypeToDataRecordType(SharedMethods.ConvertBufferDataTypeToFitManaged(columnInfo.DataType, isc)))

            ' These GUID and date or time values are bound as strings, so they reach SQLite as
            ' text.
            If (columnDbType = DbType.Guid) Or (columnDbType = DbType.Date) Or (columnDbType = DbType.DateTime) Or (columnDbType = DbType.DateTime2) Or (columnDbType = DbType.DateTimeOffset) Then
                columnDbType = DbType.String
            End If

            ' Parameters are added in column order, so each row passed to WriteInsert must list
            ' its values in the same order as columnInfos.
            SQLBulkInsert.AddParameter(columnInfo.Name, columnDbType)
            firstColumn = False
        Next

        ' This clause carries its own leading comma because it follows the last mapped column.
        strCreate.AppendFormat(",[{0}] INTEGER PRIMARY KEY", PrimaryKeyColumnName)

        ' Example: columns A and B on table1 give insert into table1([A],[B])values([@A],[@B]).
        InsertSql = "insert into " & table & "(" & columns.ToString & ")values(" & parameters.ToString() & ")"
        templateCommand.CommandText = InsertSql
        templateCommand.Connection = DirectCast(Me.connection, SQLiteConnection)

        strCreate.AppendLine()
        strCreate.AppendLine(")")

        Using Cmd As IDbCommand = Me.connection.CreateCommand()
            Cmd.CommandText = strCreate.ToString()
            Cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The interface entry point forwards to the Friend CreateTable.
    ''' </summary>
    Private Sub IAdvancedLookupConnectDataLayer_CreateTable(table As String, isCaseSensitive As Boolean, columnInfos As BasePipelineComponent.ColumnInfo()) Implements IAdvancedLookupConnectDataLayer.CreateTable
        Me.CreateTable(table, isCaseSensitive, columnInfos)
    End Sub

    ''' <summary>
    ''' DT_EMPTY, DT_NULL and unlisted types return an empty string. SQLite uses these names only to
    ''' pick column affinity. For example, "date" matches no INT, TEXT, BLOB or REAL rule, so it
    ''' gets NUMERIC affinity, and an empty name gets BLOB.
    ''' </summary>
    Private Shared Function GetColumnTypeName(columnInfo As BasePipelineComponent.ColumnInfo) As String
        Select Case columnInfo.DataType
            Case DataType.DT_UI1
                Return "integer"
            Case DataType.DT_R4
                Return "real"
            Case DataType.DT_R8
                Return "real"
            Case DataType.DT_DBDATE
                Return "date"
            Case DataType.DT_CY
                Return "real"
            Case DataType.DT_STR
                Return "text"
            Case DataType.DT_I2
                Return "integer"
            Case DataType.DT_I4
                Return "integer"
            Case DataType.DT_I1
                Return "integer"
            Case DataType.DT_UI2
                Return "integer"
            Case DataType.DT_UI4
                Return "integer"
            Case DataType.DT_EMPTY
                Return String.Empty
            Case DataType.DT_NULL
                Return String.Empty
            Case DataType.DT_BOOL
                Return "integer"
            Case DataType.DT_UI8
                Return "integer"
            Case DataType.DT_I8
                Return "integer"
            Case DataType.DT_NUMERIC
                Return "real"
            Case DataType.DT_DECIMAL
                Return "real"
            Case DataType.DT_WSTR
                Return "text"
            Case DataType.DT_BYTES
                Return "blob"
            Case DataType.DT_DATE
                Return "date"
            Case DataType.DT_DBTIME
                Return "date"
            Case DataType.DT_GUID
                Return "text"
            Case DataType.DT_IMAGE
                Return "blob"
            Case DataType.DT_TEXT
                Return "text"
            Case DataType.DT_NTEXT
                Return "text"
            Case DataType.DT_DBTIMESTAMP
                Return "date"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Rows go to the bulk inserter's table1, not through InsertSql.
    ''' </summary>
    Public Sub WriteInsert(objectArray As Object())
        SQLBulkInsert.Insert(objectArray)
    End Sub

    ''' <summary>
    ''' Neither argument is read; the method only flushes what the bulk inserter still holds, so
    ''' call it after the last WriteInsert.
    ''' </summary>
    Public Sub SaveToTable(table As String, dataTable As DataTable) Implements IAdvancedLookupConnectDataLayer.SaveToTable
        SQLBulkInsert.Flush()
    End Sub

    ''' <summary>
    ''' indexColumns is a ready comma-separated column list that is placed verbatim in the
    ''' statement, and an empty or null list skips the index. The index is always IDX_TABLE1 on
    ''' table1, so a second call fails while that index exists, unless CreateTable dropped the table
    ''' in between.
    ''' </summary>
    Public Sub CreateIndexOnTable(indexColumns As String) Implements IAdvancedLookupConnectDataLayer.CreateIndexOnTable
        If Not String.IsNullOrEmpty(indexColumns) Then
            Dim strIndex As String = String.Format(CultureInfo.CurrentCulture, "CREATE INDEX IDX_TABLE1 on {0} ({1})", "table1", indexColumns)

            Using cmd As IDbCommand = connection.CreateCommand()
                cmd.CommandText = strIndex
                cmd.ExecuteNonQuery()
            End Using
        End If
    End Sub

End Class
