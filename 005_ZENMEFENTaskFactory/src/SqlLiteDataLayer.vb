Imports System.Data.Common
Imports System.Globalization
Imports Microsoft.SqlServer.Dts.Pipeline
Imports ZENMEFEN.ExpressionEngine
Imports System.Data.OleDb
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.TaskFactory.Util

''' <summary>
''' Caches lookup rows in a SQLite table that is dropped and rebuilt on every pipeline run, then
''' filled through a batching bulk insert.
''' </summary>
Public Class SqlLiteDataLayer
    Implements IAdvancedLookupConnectDataLayer

    Private ReadOnly _mConn As DbConnection
    Private ReadOnly _mBulkInsert As SQLiteBulkInsert

    ''' <summary>
    ''' Added as the last column of every cached table, so no input column may use this name.
    ''' </summary>
    Const PrimaryKeyName As String = "ThePrimaryKey__"

    Public Sub New(connection As DbConnection)
        _mConn = connection

        'To improve performance when caching a large table. 
        _mBulkInsert = New SQLiteBulkInsert(CType(_mConn, System.Data.SQLite.SQLiteConnection), "table1") 'parameter 2 is a dummy because we create the table in the Control Flow Task. So, don't need the actual name.
        _mBulkInsert.CommitMax = 10000 'increases the speed for bulk inserts. BUT NOTE, you will lose the info if the program should crash.
    End Sub

    ''' <summary>
    ''' Create a new table.
    ''' * Drops the table if it exists.
    ''' </summary>
    ''' <param name="columnInfos">Info collected from Design Time component.</param>
    Friend Sub CreateTable(table As String, isCaseSensitive As Boolean, columnInfos() As BasePipelineComponent.ColumnInfo) Implements IAdvancedLookupConnectDataLayer.CreateTable
        Dim sb As New Text.StringBuilder

        Dim sortKeyColInfos As New List(Of BasePipelineComponent.ColumnInfo)

        ' The bulk insert and CreateIndexOnTable always target table1, so they match only when
        ' this default is used.
        If String.IsNullOrEmpty(table) Then
            table = "table1"
        End If

        Dim sbColumnList As New Text.StringBuilder(100)
        Dim sbParameterList As New Text.StringBuilder(100)

        'Start over every time the pipeline is executed. Because, the ColumnInfo could change
        'by the developer.
        sb.AppendLine(String.Format(CultureInfo.CurrentCulture, "DROP TABLE IF EXISTS {0}", table))
        Using dropCommand = _mConn.CreateCommand
            dropCommand.CommandText = sb.ToString
            dropCommand.ExecuteNonQuery()
        End Using

        sb = New Text.StringBuilder
        ' CREATE TABLE table_name(
        ' column datatype Null?, column datatype Null?, 
        ' PRIMARY KEY (column, column) );

        sb.AppendLine(String.Format(CultureInfo.CurrentCulture, "CREATE TABLE {0}", table))
        sb.AppendLine("(")

        Dim firstColumn As Boolean = True


        _mInsertCommand = New System.Data.SQLite.SQLiteCommand()

        For Each columnInfo In columnInfos

            Dim notNull As String = "NULL"


            'Always set the primary key to not null.
            If columnInfo.SortKeyPosition <> 0 Then
                notNull = "NOT NULL"
                sortKeyColInfos.Add(columnInfo)
            End If

            ' NOCASE makes lookups on text columns match regardless of case, but SQLite folds only
            ' ASCII letters.
            Dim c = "COLLATE NOCASE"
            If isCaseSensitive Then
                c = "COLLATE BINARY"
            End If

            ' Doubling the closing bracket keeps the name inside its brackets, so a]b is written
            ' as [a]]b].
            Dim quotedName As String = columnInfo.Name.Replace("]", "]]")

            'Add to the end of the previous line.
            If firstColumn = False Then sb.AppendLine(",")
            ' A type the mapping does not know yields an empty string, which leaves the column
            ' declared with no type.
            sb.Append(String.Format(CultureInfo.CurrentCulture, "[{0}] {1} {2} {3}", quotedName, ConvertSsisDataTypeToSqlLite(columnInfo), notNull, c))

            If sbColumnList.Length > 0 Then
                sbColumnList.Append(",")
            End If
            sbColumnList.AppendFormat("[{0}]", quotedName)

            If sbParameterList.Length > 0 Then
                sbParameterList.Append(",")
            End If
            sbParameterList.AppendFormat("[@{0}]", quotedName)

            ' Goes from the pipeline buffer type to its managed type, then to the matching DbType.
            Dim dt = SharedMethods.GetDbType(SharedMethods.BufferTypeToDataRecordType( _
                SharedMethods.ConvertBufferDataTypeToFitManaged(columnInfo.DataType, Nothing)))

            'Guid, date, times, datetimeoffset is all "string" in sql lite.
            If dt = DbType.Guid Or dt = DbType.Date Or dt = DbType.DateTime Or dt = DbType.DateTime2 Or dt = DbType.DateTimeOffset Then
                dt = DbType.String
            End If

            'To improve performance for large data. 
            _mBulkInsert.AddParameter(columnInfo.Name, dt)

            firstColumn = False
        Next

        'Add a primary key field so that duplicates rows can exist. 
        sb.AppendFormat(",[{0}] INTEGER PRIMARY KEY", PrimaryKeyName)

        _mInsertStatement = "insert into " & table & "(" & sbColumnList.ToString & ")values(" & sbParameterList.ToString & ")"

        _mInsertCommand.CommandText = _mInsertStatement
        _mInsertCommand.Connection = CType(_mConn, System.Data.SQLite.SQLiteConnection)

        ' Ends the last column definition before the closing parenthesis.
        sb.AppendLine()
        sb.AppendLine(")")

        Using createCommand = _mConn.CreateCommand
            createCommand.CommandText = sb.ToString
            createCommand.ExecuteNonQuery()
        End Using


    End Sub

    ''' <summary>
    ''' Values follow SQLite type affinity: dates become date, exact numerics become real, and
    ''' unknown types give an empty string.
    ''' </summary>
    Private Shared Function ConvertSsisDataTypeToSqlLite(columnInfo As BasePipelineComponent.ColumnInfo) As String

        Select Case columnInfo.DataType
            Case DataType.DT_BOOL
                Return "integer"
            Case DataType.DT_BYTES
                Return "blob"
            Case DataType.DT_CY
                Return "real"
            Case DataType.DT_DATE
                Return "date"
            Case DataType.DT_DBDATE
                Return "date"
            Case DataType.DT_DBTIME
                Return "date"
            Case DataType.DT_DBTIMESTAMP
                Return "date"
            Case DataType.DT_DBTIME2
                Return "date"
            Case DataType.DT_DBTIMESTAMP2
                Return "date"
            Case DataType.DT_DBTIMESTAMPOFFSET
                Return "date"
            Case DataType.DT_DECIMAL
                Return "real"
            Case DataType.DT_GUID
                Return "text"
            Case DataType.DT_I1
                Return "integer"
            Case DataType.DT_I2
                Return "integer"
            Case DataType.DT_I4
                Return "integer"
            Case DataType.DT_I8
                Return "integer"
            Case DataType.DT_IMAGE
                Return "blob"
            Case DataType.DT_NTEXT
                Return "text"
            Case DataType.DT_NUMERIC
                Return "real"
            Case DataType.DT_R4
                Return "real"
            Case DataType.DT_R8
                Return "real"
            Case DataType.DT_STR
                Return "text"
            Case DataType.DT_TEXT
                Return "text"
            Case DataType.DT_UI1
                Return "integer"
            Case DataType.DT_UI2
                Return "integer"
            Case DataType.DT_UI4
                Return "integer"
            Case DataType.DT_UI8
                Return "integer"
            Case DataType.DT_WSTR
                Return "text"

            Case Else
                Return String.Empty
        End Select

    End Function

    Dim _mInsertStatement As String = String.Empty


    Dim _mInsertCommand As System.Data.SQLite.SQLiteCommand


    ''' <summary>
    ''' This is for inserting one row at a time.  Very slow
    ''' </summary>
    Public Sub WriteInsert(objectArray() As Object)
        _mBulkInsert.Insert(objectArray)
    End Sub

    Public Sub SaveToTable(table As String, dataTable As DataTable) Implements IAdvancedLookupConnectDataLayer.SaveToTable
        ' Both arguments are ignored; this writes out the rows still held by the bulk insert.
        _mBulkInsert.Flush()
    End Sub

    ''' <summary>
    ''' indexColumns goes into the statement as is, for example [a],[b].
    ''' </summary>
    Public Sub CreateIndexOnTable(indexColumns As String) Implements IAdvancedLookupConnectDataLayer.CreateIndexOnTable
        If Not String.IsNullOrEmpty(indexColumns) Then

            ' The index name is fixed, so it can be created only once per rebuild; dropping the
            ' table also drops the index.
            Const tableName As String = "table1"

            Dim cmdText As String = String.Format(CultureInfo.CurrentCulture, "CREATE INDEX IDX_TABLE1 on {0} ({1})", tableName, indexColumns)

            Using indexCommand = _mConn.CreateCommand

                indexCommand.CommandText = cmdText
                indexCommand.ExecuteNonQuery()
            End Using

        End If

    End Sub

End Class
