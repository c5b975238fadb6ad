' Stages pipeline rows in a SQL Server temporary table and builds the T-SQL that moves them into a
' live destination table. CreateTempTable or GetTempTableDefinition first reads the destination's
' columns through GetTableColumnsSql, which caches them in mDestinationSchemaTable. The key-join
' and change-detection builders read that cache later, so they depend on one of those calls having
' run first. The Get...Statement methods return separate delete, update and insert statements,
' while CreateMergeStatement combines update, insert and an optional delete into one MERGE whose
' source is the temporary table. The generated delete, update, insert and merge statements call
' the staged rows alias a and the live rows alias b, and all of them take the staging table name
' from GetTempTableName.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
Imports System.Text
Imports System.Text.RegularExpressions

Public Class TempTableHelper
    ''' <summary>
    ''' Connection on which every command of this instance runs: the metadata queries, the temporary
    ''' table creation and the data read-back.
    ''' </summary>
    Private mConn As DbConnection
    ''' <summary>
    ''' Passed to each SharedMethods helper that builds commands, parameters and data adapters for
    ''' mConn.
    ''' </summary>
    Private mConnectionManager As ConnectionManager
    ''' <summary>
    ''' Destination column metadata (name, identity flag, nullability as 0/1, type, length,
    ''' precision, scale, collation) that GetTableColumnsSql caches; the key joins and the
    ''' change-detection where clauses look columns up here by COLUMN_NAME.
    ''' </summary>
    Private mDestinationSchemaTable As DataTable
    ''' <summary>
    ''' Ten hex characters from a new Guid, appended to generated staging names so that separate
    ''' instances staging the same destination get different table names.
    ''' </summary>
    Private mTableGuid As String
    ''' <summary>
    ''' Set only by CreateTempTable(script); while it is non-empty, GetTempTableName returns it as
    ''' is and GetTempTableData returns Nothing.
    ''' </summary>
    Private mCustomTableName As String = String.Empty
    ''' <summary>
    ''' Holds the EngineEdition server property read by the public constructor; it stays -1 when the
    ''' Friend constructor is used.
    ''' </summary>
    Private mEdition As Integer = -1

    Private Const AzureEdition As Integer = 5

    Public Sub New(ByVal cn As DbConnection, ByVal connectionManager As ConnectionManager)
        mConn = cn
        mConnectionManager = connectionManager
        Dim g As System.Guid = Guid.NewGuid()
        ' mConn and mConnectionManager must be assigned before this call, because GetServerEdition
        ' builds its command from both and may open the connection.
        mEdition = GetServerEdition()
        ' Guid.ToString() gives the hyphenated form without braces, so stripping hyphens leaves 32
        ' hex characters and the first 10 are kept, e.g. a1b2c3d4-e5f6-... becomes a1b2c3d4e5.
        mTableGuid = g.ToString().Replace("}", "").Replace("{", "").Replace("-", "").Substring(0, 10)
    End Sub

    ''' <summary>
    ''' Builds an instance with no connection or connection manager, so only the name and SQL text
    ''' builders that do not query the server can be used. If no key columns have been cached,
    ''' GetKeyStatement falls back to plain equality joins.
    ''' </summary>
    Friend Sub New(ByVal tableGuid As Guid)
        ' Guid.Empty is treated as no Guid given and is replaced by a new random one before the
        ' suffix is cut.
        If tableGuid = Guid.Empty Then
            tableGuid = Guid.NewGuid()
        End If

        mTableGuid = tableGuid.ToString().Replace("}", "").Replace("{", "").Replace("-", "").Substring(0, 10)
    End Sub

    ''' <summary>
    ''' Removes the temporary table
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <param name="transaction"></param>
    ''' <remarks></remarks>
    Public Sub CleanupTempTable(ByVal tableName As String, ByVal transaction As DbTransaction)
        Dim tempTableName As String = String.Empty


        If Not String.IsNullOrEmpty(mCustomTableName) Then
            Return
        End If
    End Sub

    ''' <summary>
    ''' Returns a datatable with all the data on the temporary table.
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <param name="transaction"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTempTableData(ByVal tableName As String, ByVal transaction As DbTransaction) As DataTable
        Dim tempTableName As String = String.Empty

        ' A table created from a custom script is not read back through this method, so callers
        ' get Nothing instead of a DataTable.
        If Not String.IsNullOrEmpty(mCustomTableName) Then
            Return Nothing
        End If

        Try
            ' Uses the same name that CreateTempTable(tableName, ...) created, so this must run on
            ' that connection: # tables are session-local in SQL Server.
            tempTableName = GetTempTableName(tableName)

            Dim sql As String = String.Format("select * from {0}", tempTableName)
            Dim cmd As DbCommand = SharedMethods.GetCommand(mConnectionManager, sql, mConn, 0)

            ' On SQL Server, a command issued on a connection with an open local transaction must
            ' carry that transaction, so it is attached whenever one is supplied.
            If transaction IsNot Nothing Then
                cmd.Transaction = transaction
            End If

            Dim da As DbDataAdapter = SharedMethods.GetDataAdapter(mConnectionManager, cmd)
            Dim dsTemp As New DataSet()

            da.Fill(dsTemp)
            ' The select returns exactly one result set, which the adapter fills as the first
            ' table of the DataSet.
            Return dsTemp.Tables(0)
        Catch ex As Exception
            ' The original exception is replaced by one carrying the temp table name and the inner
            ' message text only.
            Throw New Exception(String.Format("Could not retrieve temp table data from table '{0}'. Error was '{1}'", tempTableName, ex.Message))
        End Try

    End Function

    Private Function GetServerEdition() As Integer
        ' The scalar comes back as an integer-valued sql_variant, which Convert.ToInt32 turns into
        ' the edition number.
        Dim cmd As DbCommand = SharedMethods.GetCommand(mConnectionManager, "select SERVERPROPERTY('EngineEdition') as Edition", mConn, 0)

        ' The connection is opened here if needed and is left open, so later commands on mConn can
        ' run without opening it again.
        If mConn.State = ConnectionState.Closed Then
            mConn.Open()
        End If

        Return Convert.ToInt32(cmd.ExecuteScalar())
    End Function

    Public Function GetTempTableName(ByVal tableName As String) As String
        ' Example: "dbo.[Order Lines]" reduces to "Order Lines" and becomes
        ' "#temp_Order_Lines__a1b2c3d4e5". Spaces and dots become underscores so that the result
        ' stays one identifier inside square brackets.
        If String.IsNullOrEmpty(mCustomTableName) Then
            Return String.Format("#temp_{0}__{1}", GetTableWithoutSchema(tableName).Replace(" ", "_").Replace(".", "_"), mTableGuid)
        Else
            Return mCustomTableName
        End If
    End Function

    ''' <summary>
    ''' Gets the delete statement for deleting rows in the live table that exist in the temporary table
    ''' </summary>
    ''' <param name="selectedTableName"></param>
    ''' <param name="columnMappings"></param>
    ''' <param name="deleteMethod"></param>
    ''' <param name="columnToUpdate"></param>
    ''' <param name="columnValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTempTableToLiveTableDeleteStatementForUpsert(ByVal selectedTableName As String, ByVal columnMappings As IList(Of ColumnMapping), ByVal deleteMethod As Enums.UpsertDeleteMethod, Optional ByVal columnToUpdate As String = "", Optional ByVal columnValue As String = "") As String
        ' Builds the statement that handles live rows missing from the staged batch, using the
        ' same temporary table name as the inserts and updates.
        Dim tempTableName As String = GetTempTableName(selectedTableName)
        Dim keysList As New List(Of String)
        Dim updateValue As String = String.Empty

        ' Every mapping flagged IsKey counts here, without the "<ignore>" filter that the update
        ' and insert builders apply.
        For Each column As ColumnMapping In columnMappings
            If column.IsKey Then
                keysList.Add(column.DestinationColumn)
            End If
        Next

        ' With no key columns there is nothing to match on, so an empty string comes back and the
        ' caller has to skip this step.
        If keysList.Count > 0 Then
            If deleteMethod = Enums.UpsertDeleteMethod.RemoveRows Then
                ' The live table is left-joined to the staged table, and rows where every staged
                ' key is null have no staged match. Example: keys Id produce "delete b from
                ' [dbo].[Orders] b left join [#temp_Orders__a1b2c3d4e5] a on a.[Id] = b.[Id] where
                ' a.[Id] is null".
                Return String.Format("delete b from {1} b left join [{0}] a on {2} where {3}", GetTableWithoutSchema(tempTableName), FixTableNameWithSquareBrackets(selectedTableName), GetInsertKeysJoinStatement(keysList), GetDeleteFromUpsertKeysWhereStatement(keysList))
            Else
                ' For any other delete method the unmatched live rows are flagged instead of
                ' removed. columnValue is inserted verbatim, so a string literal must arrive
                ' already quoted, e.g. "'Deleted'".
                Return String.Format("update b set b.[{4}] = {5} from {1} b left join [{0}] a on {2} where {3}", GetTableWithoutSchema(tempTableName), FixTableNameWithSquareBrackets(selectedTableName), GetInsertKeysJoinStatement(keysList), GetDeleteFromUpsertKeysWhereStatement(keysList), columnToUpdate, columnValue)
            End If
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Gets the delete statement for deleting rows in the live table that exist in the temporary table
    ''' </summary>
    ''' <param name="selectedTableName"></param>
    ''' <param name="columnMappings"></param>
    ''' <param name="rowFlagColumnSettings"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTempTableToLiveTableDeleteStatement(ByVal selectedTableName As String, ByVal columnMappings As IList(Of ColumnMapping), Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim tempTableName As String = GetTempTableName(selectedTableName)
        Dim keysList As New List(Of String)
        ' The inner join limits the delete to live rows whose keys also appear in the staged
        ' table.
        Dim query As String = "delete b from [{0}] a inner join {1} b on {2}"

        For Each column As ColumnMapping In columnMappings
            If column.IsKey Then
                keysList.Add(column.DestinationColumn)
            End If
        Next

        If keysList.Count > 0 Then
            ' Nullable key columns get isnull-wrapped comparisons from GetKeyStatement when the
            ' schema cache is filled, so NULL keys can still match.
            Dim sql As String = String.Format(query, GetTableWithoutSchema(tempTableName), FixTableNameWithSquareBrackets(selectedTableName), GetInsertKeysJoinStatement(keysList))

            If rowFlagColumnSettings IsNot Nothing Then
                ' With row flags, only staged rows whose flag equals DeleteValue cause deletes.
                ' Example: flag column Op with string value D adds "where a.[Op] = 'D'".
                sql &= " where " & GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.DeleteValue)
            End If

            Return sql
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Gets the update statement for updating rows in the live table that exist in the temporary table
    ''' </summary>
    ''' <param name="selectedTableName"></param>
    ''' <param name="columnMappings"></param>
    ''' <param name="columnUpdateMappings">Columns to be used on the compare update (where clause).</param>
    ''' <param name="updateMethod">The Update method</param>
    ''' <param name="postUpdateColumn">The name of a column to set after update. It will be set to DateTime.Now</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTempTableToLiveTableUpdateStatement(ByVal selectedTableName As String, ByVal columnMappings As IList(Of ColumnMapping), ByVal columnUpdateMappings As List(Of ColumnMapping), ByVal updateMethod As Enums.UpsertUpdateMethod, Optional ByVal postUpdateColumn As String = "", Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim sqlStatement As New StringBuilder(100)
        Dim keysList As New List(Of String)
        Dim tempTableName As String = GetTempTableName(selectedTableName)
        ' Placeholders: 0 is the set list, 1 the staged table, 2 the live table and 3 the key
        ' join.
        Dim updateQuery As String = "update b set {0} from [{1}] a inner join {2} b on {3}"

        ' The post-update column goes first and is set to the server's GetDate() instead of a
        ' staged value.
        If Not String.IsNullOrEmpty(postUpdateColumn) Then
            sqlStatement.AppendFormat("b.[{0}] = GetDate()", postUpdateColumn)
        End If

        ' Ignored, key and identity columns are never assigned, and keys are only collected for
        ' the join. Example: Id (key), Name, Qty with postUpdateColumn Modified give "b.[Modified]
        ' = GetDate(),b.[Name] = a.[Name],b.[Qty] = a.[Qty]".
        For Each mapping As ColumnMapping In columnMappings
            If mapping.DestinationColumn = "<ignore>" Then
                Continue For
            End If

            If mapping.IsKey Then
                keysList.Add(mapping.DestinationColumn)
                Continue For
            End If

            If mapping.IsDestinationIdentity Then
                Continue For
            End If

            ' Skipped so the post-update column is not assigned twice in the same set list.
            If mapping.DestinationColumn = postUpdateColumn Then
                Continue For
            End If

            If sqlStatement.Length > 0 Then
                sqlStatement.Append(",")
            End If

            sqlStatement.AppendFormat("b.[{0}] = a.[{0}]", mapping.DestinationColumn)
        Next

        ' When only key, identity or ignored columns are mapped and no post-update column is
        ' given, nothing can be set and an empty string is returned.
        If sqlStatement.Length > 0 Then
            Dim sql As String = String.Format(updateQuery, sqlStatement.ToString(), GetTableWithoutSchema(tempTableName), FixTableNameWithSquareBrackets(selectedTableName), GetInsertKeysJoinStatement(keysList))
            Dim updateCompareWhereClause As String = String.Empty

            ' An update-compare list takes precedence, and the row flag is passed into it so both
            ' filters are combined with "and". Without that list, the row flag alone decides which
            ' staged rows update.
            If columnUpdateMappings IsNot Nothing Then
                updateCompareWhereClause = GetColumnUpdateWhereStatement(columnUpdateMappings, updateMethod, rowFlagColumnSettings)
            ElseIf rowFlagColumnSettings IsNot Nothing Then
                updateCompareWhereClause = GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue)
            End If

            If updateCompareWhereClause.Length > 0 Then
                sql &= " where " & updateCompareWhereClause
            End If

            Return sql
        Else
            Return String.Empty
        End If

    End Function

    Private Function GetRowFlagWhereStatement(ByVal rowColumnSettings As RowFlagColumnSettings, ByVal value As String) As String
        ' String flags are quoted with embedded apostrophes doubled, e.g. O'K becomes 'O''K'.
        ' Other types are written raw, so a numeric value such as 2 gives "a.[Op] = 2". The filter
        ' always tests the staged alias a.
        If rowColumnSettings.ValueType Is GetType(String) Then
            Return String.Format("a.[{0}] = '{1}'", rowColumnSettings.RowFlagColumn, value.Replace("'", "''"))
        Else
            Return String.Format("a.[{0}] = {1}", rowColumnSettings.RowFlagColumn, value)
        End If

    End Function


    Friend Function FixTableNameWithSquareBrackets(ByVal tableName As String) As String
        ' Each match is either a bracketed part, which may contain dots, or a run of characters
        ' without dots or opening brackets. Example: "dbo.[Order Lines]" yields "dbo" and "[Order
        ' Lines]", and "[my.db].dbo.T" yields three parts.
        Dim s As List(Of String) = Regex.Matches(tableName, "[^\.\[]+|\[([^\]]*)\]").Cast(Of Match).Select(Function(m) m.Value).ToList()
        Dim newTable As String = String.Empty

        For Each t As String In s
            If newTable.Length > 0 Then
                newTable &= "."
            End If

            ' Existing brackets are stripped before the part is re-wrapped, so "[dbo].Orders" and
            ' "dbo.Orders" both become "[dbo].[Orders]".
            newTable &= String.Format("[{0}]", t.Replace("[", "").Replace("]", ""))
        Next

        Return newTable
    End Function

    Public Function GetTempTableToLiveTableInsertStatement(ByVal tableName As String, ByVal columnMappings As IList(Of ColumnMapping), ByVal enableIdentityInsert As Boolean, Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim columnsStatement As New StringBuilder(100)
        Dim selectStatement As New StringBuilder(100)
        Dim tempTableName As String = GetTempTableName(tableName)
        Dim keysList As New List(Of String)
        ' The live table name is bracketed part by part, while the staged table is referenced by
        ' its bare name in a single bracket pair.
        Dim insertStatement As String = "insert into " & FixTableNameWithSquareBrackets(tableName)

        ' The column list and the select list are built in the same pass, so their positions
        ' always line up, and every mapping except "<ignore>" is inserted, keys and identity
        ' included.
        For Each mapping As ColumnMapping In columnMappings
            If mapping.DestinationColumn = "<ignore>" Then
                Continue For
            End If

            If columnsStatement.Length > 0 Then
                columnsStatement.Append(",")
                selectStatement.Append(",")
            End If

            ' With identity insert on and no row flag, a NULL identity in a staged row is
            ' replaced by the next values the live table would issue, one per NULL row. Example:
            ' IDENT_CURRENT 41 and IDENT_INCR 1 give 42, 43 and so on. The alias keeps the column
            ' name in the select list.
            If mapping.IsDestinationIdentity AndAlso enableIdentityInsert AndAlso rowFlagColumnSettings Is Nothing Then
                selectStatement.AppendFormat("isnull(a.[{0}], IDENT_CURRENT('{1}') + IDENT_INCR('{1}') * ROW_NUMBER() OVER (PARTITION BY a.[{0}] ORDER BY (SELECT NULL))) [{0}]", mapping.DestinationColumn, tableName)
            Else
                selectStatement.AppendFormat("a.[{0}]", mapping.DestinationColumn)
            End If

            columnsStatement.AppendFormat("[{0}]", mapping.DestinationColumn)

            ' Keys are gathered only to build the anti-join below when no row flag is given.
            If mapping.IsKey Then
                keysList.Add(mapping.DestinationColumn)
            End If
        Next

        If columnsStatement.Length > 0 Then
            Dim extraWhereStatement As String = String.Empty

            ' A row flag replaces key matching entirely: the staged flag value alone says which
            ' rows are new.
            If rowFlagColumnSettings IsNot Nothing Then
                If Not String.IsNullOrEmpty(extraWhereStatement) Then
                    extraWhereStatement &= " and "
                End If

                extraWhereStatement &= GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.InsertValue)
            Else
                ' Without a row flag, new rows are those with no live match, e.g. keys Id and Line
                ' give "b.[Id] is null and b.[Line] is null".
                extraWhereStatement = GetInsertKeysWhereStatement(keysList)
            End If

            Dim sql As String = String.Empty

            If extraWhereStatement.Length > 0 Then
                If rowFlagColumnSettings Is Nothing Then
                    ' Left-joining the live table and keeping rows whose live keys are null
                    ' inserts only staged rows that are not already present.
                    sql = String.Format("{0} ({1}) select {2} from [{3}] a left join {4} b on {5} where {6}", insertStatement, columnsStatement.ToString(), selectStatement.ToString(), GetTableWithoutSchema(tempTableName), FixTableNameWithSquareBrackets(tableName), GetInsertKeysJoinStatement(keysList), extraWhereStatement)
                Else
                    ' With a row flag there is no join; every staged row carrying InsertValue is
                    ' inserted, whether or not it already exists live.
                    sql = String.Format("{0} ({1}) select {2} from [{3}] a where {4}", insertStatement, columnsStatement.ToString(), selectStatement.ToString(), GetTableWithoutSchema(tempTableName), extraWhereStatement)
                End If
            Else
                ' Reached when there is neither a row flag nor a key, so every staged row is
                ' inserted.
                sql = String.Format("{0} ({1}) select {2} from [{3}] a", insertStatement, columnsStatement.ToString(), selectStatement.ToString(), GetTableWithoutSchema(tempTableName))

            End If

            Return sql
        Else
            Return String.Empty
        End If

    End Function


    ''' <summary>
    ''' Gets the insert statement for inserting new rows into the live table from the temporary table
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <param name="columnMappings"></param>
    ''' <param name="enableIdentityInsert"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTempTableToLiveRowByRowTableInsertStatement(ByVal tableName As String, ByVal columnMappings As IList(Of ColumnMapping), ByVal enableIdentityInsert As Boolean, Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        ' Builds the same column and select lists as GetTempTableToLiveTableInsertStatement,
        ' including the identity fill, but never joins to the live table.
        Dim columnsStatement As New StringBuilder(100)
        Dim selectStatement As New StringBuilder(100)
        Dim tempTableName As String = GetTempTableName(tableName)
        Dim keysList As New List(Of String)
        Dim insertStatement As String = "insert into " & FixTableNameWithSquareBrackets(tableName)

        For Each mapping As ColumnMapping In columnMappings
            If mapping.DestinationColumn = "<ignore>" Then
                Continue For
            End If

            If columnsStatement.Length > 0 Then
                columnsStatement.Append(",")
                selectStatement.Append(",")
            End If

            If mapping.IsDestinationIdentity AndAlso enableIdentityInsert AndAlso rowFlagColumnSettings Is Nothing Then
                selectStatement.AppendFormat("isnull(a.[{0}], IDENT_CURRENT('{1}') + IDENT_INCR('{1}') * ROW_NUMBER() OVER (PARTITION BY a.[{0}] ORDER BY (SELECT NULL))) [{0}]", mapping.DestinationColumn, tableName)
            Else
                selectStatement.AppendFormat("a.[{0}]", mapping.DestinationColumn)
            End If

            columnsStatement.AppendFormat("[{0}]", mapping.DestinationColumn)

            If mapping.IsKey Then
                keysList.Add(mapping.DestinationColumn)
            End If
        Next

        If columnsStatement.Length > 0 Then
            Dim extraWhereStatement As String = String.Empty

            ' Only a row flag produces a filter here, so without one every staged row is selected
            ' and no key-based existence check is made.
            If rowFlagColumnSettings IsNot Nothing Then
                If Not String.IsNullOrEmpty(extraWhereStatement) Then
                    extraWhereStatement &= " and "
                End If

                extraWhereStatement &= GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.InsertValue)
            End If


            Dim sql As String = String.Empty

            If extraWhereStatement.Length > 0 Then
                If rowFlagColumnSettings Is Nothing Then
                    sql = String.Format("{0} ({1}) select {2} from [{3}] a", insertStatement, columnsStatement.ToString(), selectStatement.ToString(), GetTableWithoutSchema(tempTableName))
                Else
                    sql = String.Format("{0} ({1}) select {2} from [{3}] a where {4}", insertStatement, columnsStatement.ToString(), selectStatement.ToString(), GetTableWithoutSchema(tempTableName), extraWhereStatement)
                End If
            Else
                sql = String.Format("{0} ({1}) select {2} from [{3}] a", insertStatement, columnsStatement.ToString(), selectStatement.ToString(), GetTableWithoutSchema(tempTableName))

            End If

            Return sql
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Gets the list of primary keys on a join statement for joining the Temp table with the live table
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetInsertKeysJoinStatement(ByVal keysList As List(Of String)) As String
        ' Joins each key with "and", taking the per-key comparison from GetKeyStatement. An empty
        ' list returns an empty string, which leaves the caller's "on" clause empty.
        Dim result As String = String.Empty

        For Each key As String In keysList
            If result.Length > 0 Then
                result &= " and "
            End If

            Dim keyResult As String = GetKeyStatement(key)
            result &= keyResult
        Next

        Return result

    End Function

    ''' <summary>
    ''' Returns a key statement depending on column type
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetKeyStatement(ByVal key As String) As String
        ' Chooses how one key column is compared between alias a and alias b, based on its cached
        ' nullability and type.
        Dim result As String = String.Empty

        ' When GetTableColumnsSql has not run, or the key is not in the cache, the method falls
        ' through to a plain equality test.
        If mDestinationSchemaTable Is Nothing = False Then
            Dim rows() As DataRow = mDestinationSchemaTable.Select("COLUMN_NAME = '" & key.Replace("'", "''") & "'")

            If rows Is Nothing = False AndAlso rows.Length > 0 Then
                Dim row As DataRow = rows(0)

                'if nullable, then create null friendly statement
                If Convert.ToBoolean(row("IS_NULLABLE")) = True Then
                    ' Nullable keys are compared through isnull so that two NULLs match. Numeric
                    ' keys default to 0, so a staged NULL and a live 0 are also treated as the
                    ' same key.
                    If IsColumnNumeric(row("DATA_TYPE").ToString()) Then
                        result = String.Format("isnull(a.[{0}], 0) = isnull(b.[{0}], 0)", key)
                    ElseIf IsColumnGuid(row("DATA_TYPE").ToString()) Then
                        ' Guid keys default to the all-zero Guid text, so NULL and that Guid
                        ' compare equal.
                        result = String.Format("isnull(a.[{0}], '{1}') = isnull(b.[{0}], '{1}')", key, Guid.Empty.ToString())
                    ElseIf IsColumnBinary(row("DATA_TYPE").ToString()) = True Then
                        ' Binary keys cannot take a string or numeric default, so they keep plain
                        ' equality and rows with NULL binary keys do not match.
                        result = String.Format("a.[{0}] = b.[{0}]", key)
                    Else
                        ' All other nullable types default to an empty string, so NULL and '' are
                        ' treated as the same key.
                        result = String.Format("isnull(a.[{0}], '') = isnull(b.[{0}], '')", key)
                    End If
                End If
            End If
        End If

        ' Also reached for non-nullable columns, which need no NULL handling.
        If result.Length = 0 Then
            'else create normal join statement
            result = String.Format("a.[{0}] = b.[{0}]", key)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Gets the where condition for querying destination rows that do not already exist on the temp table
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetInsertKeysWhereStatement(ByVal keysList As List(Of String)) As String
        Dim result As String = String.Empty

        For Each key As String In keysList
            If result.Length > 0 Then
                result &= " and "
            End If

            ' After a left join of the live table, a null live key means the staged row had no
            ' match; every key must be null.
            Dim keyResult As String = String.Format("b.[{0}] is null", key)
            result &= keyResult
        Next

        Return result

    End Function

    ''' <summary>
    ''' Gets the where condition for querying destination rows for deleting
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDeleteFromUpsertKeysWhereStatement(ByVal keysList As List(Of String)) As String
        Dim result As String = String.Empty

        For Each key As String In keysList
            If result.Length > 0 Then
                result &= " and "
            End If

            ' The mirror of GetInsertKeysWhereStatement: after the live table is left-joined to
            ' the staged one, null staged keys mark live rows absent from the batch.
            Dim keyResult As String = String.Format("a.[{0}] is null", key)
            result &= keyResult
        Next

        Return result

    End Function

    ''' <summary>
    ''' Gets the where condition for only updating if any of the update value columns have changed
    ''' </summary>
    ''' <param name="updateColumns"></param>
    ''' <param name="updateMethod">Update method</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetColumnUpdateWhereStatement(ByVal updateColumns As List(Of ColumnMapping), ByVal updateMethod As Enums.UpsertUpdateMethod, Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim result As String = String.Empty

        ' Bulk updates apply to every matched row, so no change filter is built, and any row flag
        ' passed in is ignored here as well.
        If updateMethod = Enums.UpsertUpdateMethod.BulkUpdate Then
            Return String.Empty
        End If

        ' Each compared column adds one predicate, and the predicates are joined with "or", so a
        ' row updates when any compared column differs.
        For Each column As ColumnMapping In updateColumns
            ' The metadata cache is required here; without a prior GetTableColumnsSql call this
            ' throws instead of falling back.
            If mDestinationSchemaTable Is Nothing = False Then
                Dim rows() As DataRow = mDestinationSchemaTable.Select("COLUMN_NAME = '" & column.DestinationColumn.Replace("'", "''") & "'")
                Dim columnResult As String = String.Empty

                If rows Is Nothing = False AndAlso rows.Length > 0 Then
                    Dim row As DataRow = rows(0)

                    If Convert.ToBoolean(row("IS_NULLABLE")) = True Then
                        If IsColumnNumeric(row("DATA_TYPE").ToString()) = True Then
                            ' The isnull pair catches value changes, and the two extra terms catch
                            ' NULL changes that isnull hides. Example: staged NULL against live 0
                            ' gives 0 <> 0, which is false, but "a is null and b is not null" is
                            ' true, so the row updates.
                            columnResult = String.Format("isnull(a.[{0}], 0) <> isnull(b.[{0}], 0) or (a.[{0}] is not null and b.[{0}] is null) or (a.[{0}] is null and b.[{0}] is not null)", column.DestinationColumn)
                        ElseIf IsColumnGuid(row("DATA_TYPE").ToString()) Then
                            columnResult = String.Format("isnull(a.[{0}], '{1}') <> isnull(b.[{0}], '{1}')  or (a.[{0}] is not null and b.[{0}] is null) or (a.[{0}] is null and b.[{0}] is not null)", column.DestinationColumn, Guid.Empty.ToString())
                        ElseIf IsColumnBinary(row("DATA_TYPE").ToString()) Then
                            ' Binary values are cast to varbinary(max) so that image and fixed
                            ' binary columns can be compared with <>.
                            columnResult = String.Format("cast(a.[{0}] as varbinary(max)) <> cast(b.[{0}] as varbinary(max)) or (a.[{0}] is not null and b.[{0}] is null) or (a.[{0}] is null and b.[{0}] is not null)", column.DestinationColumn)
                        ElseIf IsColumnDate(row("DATA_TYPE").ToString()) Then
                            'this option only update if the last update date is greater than upsert date

                            If updateMethod = Enums.UpsertUpdateMethod.LastUpdateCompare Then
                                ' Under LastUpdateCompare, a date column updates only when the
                                ' staged date is later or the live date is missing. Example:
                                ' staged 2 March against live 1 March updates, while staged 1
                                ' March against live 2 March does not.
                                columnResult = String.Format("a.[{0}] > b.[{0}] or a.[{0}] is not null and b.[{0}] is null", column.DestinationColumn, Guid.Empty.ToString())
                            Else
                                ' Other update methods treat any difference in a date, including a
                                ' change to or from NULL, as a change.
                                columnResult = String.Format("a.[{0}] <> b.[{0}] or (a.[{0}] is null and b.[{0}] is not null) or (a.[{0}] is not null and b.[{0}] is null)", column.DestinationColumn, Guid.Empty.ToString())
                            End If
                        Else
                            columnResult = String.Format("isnull(a.[{0}], '') <> isnull(b.[{0}], '')  or (a.[{0}] is not null and b.[{0}] is null) or (a.[{0}] is null and b.[{0}] is not null)", column.DestinationColumn)
                        End If
                    Else
                        ' Non-nullable columns cannot hold NULL, so a plain inequality is enough.
                        columnResult = String.Format("a.[{0}] <> b.[{1}]", column.DestinationColumn, column.DestinationColumn)
                    End If

                End If

                If result.Length > 0 Then
                    result &= " or "
                End If

                result &= columnResult
            Else
                Throw New Exception("Could not retrieve metadata from destination table. GetColumnUpdateWhereStatement")
            End If

        Next

        ' The parentheses keep the "or" chain together, so the appended row-flag "and" applies to
        ' the whole change test and not just its last column.
        If result.Length > 0 Then
            result = String.Format("({0})", result)

            If rowFlagColumnSettings IsNot Nothing Then
                result &= " and " & GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue)
            End If
        Else
            ' When no column predicates are produced, the row flag alone forms the where clause.
            If rowFlagColumnSettings IsNot Nothing Then
                result = GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue)
            End If
        End If

        Return result

    End Function

    ''' <summary>
    ''' Creates the temp table definition query from a list of column mappings passed
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <param name="columnMappings"></param>
    ''' <param name="rowFlagColumnSettings"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTempTableDefinition(ByVal tableName As String, ByVal columnMappings As List(Of ColumnMapping), Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Try
            ' Uses the same column definitions as CreateTempTable and also fills the metadata
            ' cache as a side effect.
            Dim sqlTabledef As String = GetTableColumnsSql(tableName, columnMappings, rowFlagColumnSettings)
            ' This name has no per-instance suffix; e.g. "dbo.Orders" becomes "#temp_Orders".
            Dim tempTableName As String = String.Format(System.Globalization.CultureInfo.InvariantCulture, "#temp_{0}", GetTableWithoutSchema(tableName))

            ' Regex.Unescape turns the literal \n in the template into a real newline, so the
            ' script's first line holds only "create table [...] (".
            Return Regex.Unescape(String.Format(System.Globalization.CultureInfo.InvariantCulture, "create table [{0}] (\n{1})", tempTableName, sqlTabledef))
        Catch ex As Exception
            Throw New Exception(String.Format("Could not build temporary table definition. Error was: {0}", ex.Message))
        End Try
    End Function

    Friend Function GetTableNameFromScript(ByVal script As String) As String
        ' (.*) cannot cross a newline, so it takes everything on the first line up to the last
        ' whitespace before a "(". Example: "create table [#temp_Orders] (" plus a newline yields
        ' "[#temp_Orders]". With no match the group value is an empty string.
        Dim regEx As New Regex("create\s+table\s+(.*)\s+\(", RegexOptions.IgnoreCase)

        Return regEx.Match(script).Groups(1).Value
    End Function

    Public Sub CreateTempTable(ByVal script As String)
        Try
            ' Once this name is stored, every statement builder uses it as the staging table
            ' instead of the generated #temp_..._suffix name.
            mCustomTableName = GetTableNameFromScript(script).Replace("[", "").Replace("]", "")

            Dim cmd As DbCommand = SharedMethods.GetCommand(mConnectionManager, script, mConn, 0)
            ' The script runs on mConn, so the session that later runs the generated statements
            ' must be this connection.
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw New Exception(String.Format("Could not create temporary destination table: {0}", ex.Message))
        End Try

    End Sub

    Public Sub CreateTempTable(ByVal tableName As String, ByVal columnMappings As IEnumerable(Of ColumnMapping), Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing)
        Try
            ' Read before the name is replaced, because the columns come from the live destination
            ' table and not from the staging name.
            Dim sql As String = GetTableColumnsSql(tableName, columnMappings, rowFlagColumnSettings)
            tableName = GetTempTableName(tableName)

            ' Schema parts are stripped, so the staging table is created as a # table of the
            ' current session, e.g. "create table [#temp_Orders__a1b2c3d4e5] ([Id] int null ...)".
            Dim createTableSql As String = String.Format("create table [{0}] ({1})", GetTableWithoutSchema(tableName), sql)

            Dim cmd As DbCommand = SharedMethods.GetCommand(mConnectionManager, createTableSql, mConn, 0)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw New Exception(String.Format("Could not create temporary destination table: {0}", ex.Message))
        End Try

    End Sub

    Private Function SplitTableIntoArray(tableName As String) As String()
        ' Uses the same tokenizing pattern as FixTableNameWithSquareBrackets, so both methods
        ' split a name identically.
        Return Regex.Matches(tableName, "[^\.\[]+|\[([^\]]*)\]").Cast(Of Match).Select(Function(m) m.Value).ToList().ToArray()
    End Function

    ''' <summary>
    ''' Returns the last part of a one, two or three part name with brackets removed. Example:
    ''' "[db].[dbo].[Orders]" gives "Orders". Any other part count, such as four parts, returns the
    ''' whole input with brackets removed.
    ''' </summary>
    Public Function GetTableWithoutSchema(ByVal tableName As String) As String
        Dim tableParts As String()

        tableParts = SplitTableIntoArray(tableName)

        'if 3 tables are present (First one should be server name)
        If tableParts.Count = 3 Then
            tableName = tableParts(2)
        End If

        'if 2 tables are present (First one should be database)
        If tableParts.Count = 2 Then
            tableName = tableParts(1)
        End If

        If tableParts.Count = 1 Then
            tableName = tableParts(0)
        End If

        Return tableName.Replace("[", "").Replace("]", "")
    End Function

    ''' <summary>
    ''' Pairs with GetTableWithoutSchema: the part before the table name is taken as the schema.
    ''' Example: "db.sales.Orders" gives "sales".
    ''' </summary>
    Public Function GetTableSchema(ByVal tableName As String) As String
        Dim tableParts As String()

        tableParts = SplitTableIntoArray(tableName)

        'if 3 tables are present (First one should be server name)
        If tableParts.Count = 3 Then
            tableName = tableParts(1)
        End If

        'if 2 tables are present (First one should be database)
        If tableParts.Count = 2 Then
            tableName = tableParts(0)
        End If

        'if 1 table is present (then use dbo)
        If tableParts.Count = 1 Then
            ' A bare table name is assumed to live in dbo.
            tableName = "dbo"
        End If

        Return tableName.Replace("[", "").Replace("]", "")
    End Function

    Public Function GetColumnsFromTable(ByVal tableName As String) As List(Of String)
        Dim result As New List(Of String)

        If mConn IsNot Nothing Then
            Try
                ' Table and schema are passed as parameters instead of being spliced into the
                ' query text.
                Dim cmd As DbCommand = SharedMethods.GetCommand(mConnectionManager, "select COLUMN_NAME from INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @tablename and TABLE_SCHEMA =@schema", mConn, 0)
                cmd.CommandType = CommandType.Text

                Dim paramTable As DbParameter = SharedMethods.GetCommandParameter(mConnectionManager, "@tablename", GetTableWithoutSchema(tableName))
                cmd.Parameters.Add(paramTable)
                Dim paramSchema As DbParameter = SharedMethods.GetCommandParameter(mConnectionManager, "@schema", GetTableSchema(tableName))
                cmd.Parameters.Add(paramSchema)

                Dim da As DbDataAdapter = SharedMethods.GetDataAdapter(mConnectionManager, cmd)
                Dim dsTemp As New DataSet()

                da.Fill(dsTemp)

                ' A table with no visible columns is treated as an error, which the catch below
                ' rewraps with the table name.
                If dsTemp.Tables(0) IsNot Nothing AndAlso dsTemp.Tables(0).Rows.Count > 0 Then
                    For Each dr As DataRow In dsTemp.Tables(0).Rows
                        result.Add(dr("COLUMN_NAME").ToString())
                    Next
                Else
                    Throw New Exception("Could not retrieve a the metadata of destination table " & _
                                        tableName & ".")
                End If

            Catch ex As Exception
                Throw New Exception(String.Format("An error occurred while trying to retrieve the table columns for the destination table {0}. Error was : {1}", tableName, ex.Message))
            End Try
        End If

        Return result
    End Function


    ''' <summary>
    ''' Gets the table definition SQL from the destination table
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTableColumnsSql(ByVal tableName As String, ByVal columnMappings As IEnumerable(Of ColumnMapping), Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim columnsSql As New StringBuilder(100)

        If mConn IsNot Nothing Then
            Try
                ' One metadata query per column: COLUMNPROPERTY supplies the identity flag, and
                ' IS_NULLABLE is turned from 'YES'/'NO' into 1/0 so that Convert.ToBoolean can
                ' read it later.
                Dim cmd As DbCommand = SharedMethods.GetCommand(mConnectionManager, "select COLUMN_NAME, Columnproperty(object_id(@schemaandtable), COLUMN_NAME, 'IsIdentity') IS_IDENTITY,  " & _
                                        "case IS_NULLABLE when 'NO' then 0 else 1 end IS_NULLABLE, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE, DATETIME_PRECISION, " & _
                                        "COLLATION_NAME from INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @tablename and TABLE_SCHEMA =@schema", mConn, 0)
                cmd.CommandType = CommandType.Text

                ' object_id needs the name as the caller gave it, schema included, while the
                ' INFORMATION_SCHEMA filter uses the split table and schema parts.
                Dim paramTable As DbParameter = SharedMethods.GetCommandParameter(mConnectionManager, "@schemaandtable", tableName)
                cmd.Parameters.Add(paramTable)

                paramTable = SharedMethods.GetCommandParameter(mConnectionManager, "@tablename", GetTableWithoutSchema(tableName))
                cmd.Parameters.Add(paramTable)
                Dim paramSchema As DbParameter = SharedMethods.GetCommandParameter(mConnectionManager, "@schema", GetTableSchema(tableName))
                cmd.Parameters.Add(paramSchema)

                Dim da As DbDataAdapter = SharedMethods.GetDataAdapter(mConnectionManager, cmd)
                Dim dsTemp As New DataSet()

                da.Fill(dsTemp)

                Dim hasRowFlagColumn As Boolean = False

                If dsTemp.Tables(0) IsNot Nothing AndAlso dsTemp.Tables(0).Rows.Count > 0 Then
                    ' Cached before the loop, so later key joins and change tests see every
                    ' destination column, including the identity columns skipped below.
                    mDestinationSchemaTable = dsTemp.Tables(0)

                    ' Columns are emitted in the order the query returns them, each after a comma
                    ' and newline separator.
                    For Each dr As DataRow In dsTemp.Tables(0).Rows

                        'remove identity fields
                        If Convert.ToBoolean(dr("IS_IDENTITY")) = True Then
                            'is the identity field mapped?
                            If IsColumnMapped(dr("COLUMN_NAME").ToString(), columnMappings) = False Then
                                Continue For
                            End If
                        End If

                        If columnsSql.Length > 0 Then
                            columnsSql.Append("," & vbLf)
                        End If

                        ' Every staging column is declared nullable whatever the destination
                        ' allows, so a staged row can hold NULLs such as a missing identity.
                        ' Example: nvarchar with length -1 and a collation gives "[Name] nvarchar
                        ' (MAX) COLLATE <collation> null".
                        columnsSql.AppendFormat("[{0}] {1} {2} {3} {4} {5} ", dr("COLUMN_NAME").ToString(), _
                                                dr("DATA_TYPE").ToString(), GetLengthPrecisionAndScale(dr), GetCollationForColumn(dr), _
                                                "null", String.Empty)

                        ' Records whether the destination already has the row flag column, so that
                        ' it is not declared twice.
                        If rowFlagColumnSettings IsNot Nothing AndAlso Not String.IsNullOrEmpty(rowFlagColumnSettings.RowFlagColumn) AndAlso dr("COLUMN_NAME").ToString() = rowFlagColumnSettings.RowFlagColumn Then
                            hasRowFlagColumn = True
                        End If
                    Next
                Else
                    ' The cache is cleared so that later builders do not use metadata from an
                    ' earlier table.
                    mDestinationSchemaTable = Nothing
                    Throw New Exception(String.Format("Could not retrieve a datatable with the rows for the temporary destination table named '{0}'.", tableName))
                End If

                If rowFlagColumnSettings IsNot Nothing AndAlso Not String.IsNullOrEmpty(rowFlagColumnSettings.RowFlagColumn) AndAlso Not hasRowFlagColumn Then
                    'the row flag column has been declared but the column was never found (e.g. has not been created before)
                    'so we need to add it to the create table statement
                    If columnsSql.Length > 0 Then
                        columnsSql.Append("," & vbLf)
                    End If

                    ' Staging-only flag column type: int by default, or varchar (50) when the flag
                    ' values are strings, matching how GetRowFlagWhereStatement quotes them.
                    Dim strType As String = "int"

                    If rowFlagColumnSettings.ValueType Is GetType(String) Then
                        strType = "varchar (50)"
                    End If

                    columnsSql.AppendFormat("[{0}] {1} {2} {3} {4} {5} ", rowFlagColumnSettings.RowFlagColumn, strType, _
                                        String.Empty, String.Empty, "null", String.Empty)

                End If

            Catch ex As Exception
                Throw New Exception(String.Format("An error occurred while trying to retrieve the table columns for the temporary destination table: {1}. Error was {0}", ex.Message, tableName))
            End Try
        End If

        Return columnsSql.ToString()
    End Function

    Private Function IsColumnNumeric(ByVal columnType As String) As Boolean
        ' Type names from INFORMATION_SCHEMA are compared case-insensitively. A true result makes
        ' nullable keys and compares default to 0.
        Select Case columnType.ToUpper()
            Case "BIGINT", "NUMERIC", "SMALLINT", "BIT", "DECIMAL", "SMALLMONEY", "INT", "TINYINT", "MONEY", "FLOAT", "REAL"
                Return True
            Case Else
                'ignore everything else
                Return False
        End Select


    End Function

    Private Function IsColumnBinary(ByVal columnType As String) As Boolean
        Select Case columnType.ToUpper()
            ' Binary types get plain key equality and varbinary(max) casts in change tests.
            Case "IMAGE", "BINARY", "VARBINARY"
                Return True
            Case Else
                'ignore everything else
                Return False
        End Select


    End Function

    Private Function IsColumnDate(ByVal columnType As String) As Boolean
        Select Case columnType.ToUpper()
            ' Only these date types get the date-specific change test; datetimeoffset and time
            ' fall through to the string-style isnull comparison.
            Case "DATE", "DATETIME", "DATETIME2", "SMALLDATETIME"
                Return True
            Case Else
                'ignore everything else
                Return False
        End Select
    End Function

    Private Function IsColumnGuid(ByVal columnType As String) As Boolean
        Select Case columnType.ToUpper()
            ' Guid columns are compared with the all-zero Guid text as their NULL default.
            Case "GUID", "UNIQUEIDENTIFIER"
                Return True
            Case Else
                Return False
        End Select

    End Function

    Private Function IsColumnMapped(ByVal columnName As String, ByVal columnMappings As IEnumerable(Of ColumnMapping)) As Boolean
        For Each mapping As ColumnMapping In columnMappings
            ' A destination identity column counts as mapped only when some mapping names it and
            ' that mapping is not "<ignore>".
            If mapping.DestinationColumn = columnName AndAlso mapping.DestinationColumn <> "<ignore>" Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Function GetLengthPrecisionAndScale(ByVal dr As DataRow) As String
        ' Returns the size suffix for a column type, or an empty string for types that take none,
        ' such as int.
        Dim outputFormat As String = "({0})"

        Select Case dr("DATA_TYPE").ToString().ToUpper()
            Case "VARCHAR", "VARBINARY", "CHAR", "BINARY", "NCHAR", "NVARCHAR"
                If IsDBNull(dr("CHARACTER_MAXIMUM_LENGTH")) = False Then
                    ' INFORMATION_SCHEMA reports max-length types with a length of -1, so anything
                    ' at or below zero becomes (MAX), e.g. nvarchar(MAX).
                    If Convert.ToInt32(dr("CHARACTER_MAXIMUM_LENGTH")) <= 0 Then
                        Return String.Format(outputFormat, "MAX")
                    Else
                        Return String.Format(outputFormat, dr("CHARACTER_MAXIMUM_LENGTH"))
                    End If

                End If

            Case "DECIMAL", "NUMERIC"
                If IsDBNull(dr("NUMERIC_PRECISION")) = False Then
                    ' Precision and scale are joined with a comma, e.g. 18 and 2 give "(18,2)".
                    Return String.Format(outputFormat, dr("NUMERIC_PRECISION").ToString() & "," & dr("NUMERIC_SCALE").ToString())
                End If
            Case "DATETIME2", "DATETIMEOFFSET", "TIME"
                If IsDBNull(dr("DATETIME_PRECISION")) = False Then
                    ' Fractional seconds precision, e.g. datetime2 with 3 gives "(3)".
                    Return String.Format(outputFormat, dr("DATETIME_PRECISION"))
                End If
            Case Else
        End Select

        Return String.Empty
    End Function

    Private Function GetConstraintForColumn(ByVal dr As DataRow) As String
        Return String.Empty
    End Function


    Private Function GetCollationForColumn(ByVal dr As DataRow) As String
        If IsDBNull(dr("COLLATION_NAME")) = False Then
            ' Only character columns report a collation. Copying it lets staged text compare with
            ' live text using the same collation rules.
            Return String.Format("COLLATE {0}", dr("COLLATION_NAME"))
        Else
            Return String.Empty
        End If

    End Function

    Public Function CreateMergeStatement(ByVal tableName As String, ByVal columnMappings As IEnumerable(Of ColumnMapping), ByVal columnUpdateMappings As IEnumerable(Of ColumnMapping), ByVal updateMethod As Enums.UpsertUpdateMethod, ByVal enableIdentityInsert As Boolean, Optional ByVal postUpdateColumn As String = "", Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing, Optional ByVal runInserts As Boolean = True, Optional ByVal runUpdates As Boolean = True, Optional ByVal runDeletes As Boolean = False) As String
        ' The MERGE uses the live table as target b and a select over the staging table as source
        ' a. Matched rows are updated, unmatched staged rows are inserted, and each action is
        ' captured through output $action. The final select returns one row per action with its
        ' count, e.g. UPDATE 12 and INSERT 3. Flags that are turned off leave their clause blank.
        Return String.Format("declare @SummaryOfChanges Table(Change varchar(20));" & vbCrLf & _
                             "MERGE {0} as b" & vbCrLf & _
                             "USING ({1}) a on ({2})" & vbCrLf & _
                             " {3} " & vbCrLf & _
                             " {4} {5}" & vbCrLf & _
                             "output $action into @SummaryOfChanges;" & vbCrLf & _
                             "select change, count(*) counts from @SummaryOfChanges group by change", _
                             FixTableNameWithSquareBrackets(tableName), _
                             CreateMergeUsingStatement(tableName, columnMappings, rowFlagColumnSettings), _
                             CreateMergeJoinStatement(columnMappings), _
                             If(runUpdates, CreateMergeUpdateStatement(tableName, columnMappings, columnUpdateMappings, updateMethod, postUpdateColumn, rowFlagColumnSettings), String.Empty), _
                             If(runInserts, CreateMergeInsertStatement(tableName, columnMappings, enableIdentityInsert, rowFlagColumnSettings), String.Empty), _
                             If(runDeletes, CreateMergeDeleteStatement(tableName, rowFlagColumnSettings), String.Empty))

    End Function

    ''' <summary>
    ''' Same per-key comparisons as GetInsertKeysJoinStatement, but mappings set to "&lt;ignore&gt;"
    ''' cannot contribute a key.
    ''' </summary>
    Private Function CreateMergeJoinStatement(ByVal columnMappings As IEnumerable(Of ColumnMapping)) As String
        Dim keysList As New List(Of String)

        For Each column As ColumnMapping In columnMappings
            If column.DestinationColumn = "<ignore>" Then
                Continue For
            End If

            If column.IsKey Then
                keysList.Add(column.DestinationColumn)
            End If
        Next


        Dim result As String = String.Empty

        For Each key As String In keysList
            If result.Length > 0 Then
                result &= " and "
            End If

            Dim keyResult As String = GetKeyStatement(key)
            result &= keyResult
        Next

        Return result

    End Function

    ''' <summary>
    ''' Same column tests as GetColumnUpdateWhereStatement, but nullable numeric, Guid, binary and
    ''' string columns are compared through isnull alone. Example: staged NULL against live 0
    ''' compares 0 &lt;&gt; 0, so that column alone does not mark the row as changed.
    ''' </summary>
    Public Function CreateMergeUpdateWhereStatement(ByVal tableName As String, ByVal updateColumns As IEnumerable(Of ColumnMapping), ByVal updateMethod As Enums.UpsertUpdateMethod, Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim result As String = String.Empty

        If updateMethod = Enums.UpsertUpdateMethod.BulkUpdate Then
            ' Unlike the non-merge version, bulk updates here still honour the row flag, e.g.
            ' "a.[Op] = 'U'".
            Return If(rowFlagColumnSettings IsNot Nothing, GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue), String.Empty)
        End If

        For Each column As ColumnMapping In updateColumns
            If mDestinationSchemaTable Is Nothing = False Then
                Dim rows() As DataRow = mDestinationSchemaTable.Select("COLUMN_NAME = '" & column.DestinationColumn.Replace("'", "''") & "'")
                Dim columnResult As String = String.Empty

                If rows Is Nothing = False AndAlso rows.Length > 0 Then
                    Dim row As DataRow = rows(0)

                    If Convert.ToBoolean(row("IS_NULLABLE")) = True Then
                        If IsColumnNumeric(row("DATA_TYPE").ToString()) Then
                            columnResult = String.Format("isnull(a.[{0}], 0) <> isnull(b.[{0}], 0)", column.DestinationColumn)
                        ElseIf IsColumnGuid(row("DATA_TYPE").ToString()) Then
                            columnResult = String.Format("isnull(a.[{0}], '{1}') <> isnull(b.[{0}], '{1}')", column.DestinationColumn, Guid.Empty.ToString())
                        ElseIf IsColumnBinary(row("DATA_TYPE").ToString()) Then
                            ' If either binary value is NULL, the comparison is not true, so only
                            ' two non-null differing values count as a change.
                            columnResult = String.Format("cast(a.[{0}] as varbinary(max)) <> cast(b.[{1}] as varbinary(max))", column.DestinationColumn, column.DestinationColumn)
                        ElseIf IsColumnDate(row("DATA_TYPE").ToString()) Then
                            'this option only update if the last update date is greater than upsert date

                            If updateMethod = Enums.UpsertUpdateMethod.LastUpdateCompare Then
                                columnResult = String.Format("a.[{0}] > b.[{0}] or a.[{0}] is not null and b.[{0}] is null", column.DestinationColumn, Guid.Empty.ToString())
                            Else
                                columnResult = String.Format("a.[{0}] <> b.[{0}] or a.[{0}] is null and b.[{0}] is not null or a.[{0}] is not null and b.[{0}] is null", column.DestinationColumn, Guid.Empty.ToString())
                            End If
                        Else
                            columnResult = String.Format("isnull(a.[{0}], '') <> isnull(b.[{0}], '')", column.DestinationColumn)
                        End If
                    Else
                        columnResult = String.Format("a.[{0}] <> b.[{1}]", column.DestinationColumn, column.DestinationColumn)
                    End If
                End If

                If result.Length > 0 Then
                    result &= " or "
                End If

                result &= columnResult
            Else
                Throw New Exception("Could not retrieve metadata from destination table. GetColumnUpdateWhereStatement")
            End If

        Next

        If result.Length > 0 Then
            result = String.Format("({0})", result)

            If rowFlagColumnSettings IsNot Nothing Then
                result &= " and " & GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue)
            End If
        Else
            If rowFlagColumnSettings IsNot Nothing Then
                result = GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue)
            End If
        End If

        Return result
    End Function

    Private Function CreateMergeUpdateStatement(ByVal tableName As String, ByVal columnMappings As IEnumerable(Of ColumnMapping), ByVal columnUpdateMappings As IEnumerable(Of ColumnMapping), ByVal updateMethod As Enums.UpsertUpdateMethod, Optional ByVal postUpdateColumn As String = "", Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim sqlStatement As New StringBuilder(100)
        Dim keysList As New List(Of String)
        Dim tempTableName As String = GetTempTableName(tableName)
        ' Placeholders: 0 is the optional " and ..." condition and 1 is the update action, e.g.
        ' "WHEN MATCHED and (a.[Qty] <> b.[Qty]) THEN update set b.[Qty] = a.[Qty]".
        Dim updateStatement As String = "WHEN MATCHED {0} THEN {1}"
        Dim updateQuery As String = "update set {0} "

        If Not String.IsNullOrEmpty(postUpdateColumn) Then
            sqlStatement.AppendFormat("b.[{0}] = GetDate()", postUpdateColumn)
        End If

        For Each mapping As ColumnMapping In columnMappings
            If mapping.DestinationColumn = "<ignore>" Then
                Continue For
            End If

            If mapping.IsKey Then
                keysList.Add(mapping.DestinationColumn)
                Continue For
            End If

            If mapping.IsDestinationIdentity Then
                Continue For
            End If

            If mapping.DestinationColumn = postUpdateColumn Then
                Continue For
            End If

            If sqlStatement.Length > 0 Then
                sqlStatement.Append(",")
            End If

            sqlStatement.AppendFormat("b.[{0}] = a.[{0}]", mapping.DestinationColumn)
        Next

        If sqlStatement.Length > 0 Then
            Dim sql As String = String.Format(updateQuery, sqlStatement.ToString())
            Dim extraWhereStatement As String = String.Empty

            ' As in the non-merge update, a compare list takes precedence and already contains the
            ' row-flag condition.
            If columnUpdateMappings IsNot Nothing Then
                extraWhereStatement = CreateMergeUpdateWhereStatement(tableName, columnUpdateMappings, updateMethod, rowFlagColumnSettings)
            ElseIf rowFlagColumnSettings IsNot Nothing Then
                extraWhereStatement = GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue)
            End If

            If extraWhereStatement.Length > 0 Then
                ' The condition is attached to WHEN MATCHED with a leading "and".
                extraWhereStatement = " and " & extraWhereStatement
            End If

            Return String.Format(updateStatement, extraWhereStatement, sql)
        Else
            Return String.Empty
        End If

    End Function

    Private Function CreateMergeInsertStatement(ByVal tableName As String, ByVal columnMappings As IEnumerable(Of ColumnMapping), ByVal enableIdentityInsert As Boolean, Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim columnsStatement As New StringBuilder(100)
        Dim selectStatement As New StringBuilder(100)

        For Each mapping As ColumnMapping In columnMappings
            If mapping.DestinationColumn = "<ignore>" Then
                Continue For
            End If

            If columnsStatement.Length > 0 Then
                columnsStatement.Append(",")
                selectStatement.Append(",")
            End If

            ' A staged NULL identity takes IDENT_CURRENT plus IDENT_INCR of the live table, e.g.
            ' 41 and 1 give 42. This expression has no ROW_NUMBER term, unlike the one used in the
            ' insert statements.
            If mapping.IsDestinationIdentity AndAlso enableIdentityInsert AndAlso rowFlagColumnSettings Is Nothing Then
                selectStatement.AppendFormat("isnull(a.[{0}], IDENT_CURRENT('{1}') + IDENT_INCR('{1}'))", mapping.DestinationColumn, tableName)
            Else
                selectStatement.AppendFormat("a.[{0}]", mapping.DestinationColumn)
            End If

            columnsStatement.AppendFormat("[{0}]", mapping.DestinationColumn)
        Next

        If columnsStatement.Length > 0 Then
            Dim extraWhereStatement As String = String.Empty

            If rowFlagColumnSettings IsNot Nothing Then
                If Not String.IsNullOrEmpty(extraWhereStatement) Then
                    extraWhereStatement &= " and "
                End If

                extraWhereStatement &= GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.InsertValue)
            End If

            If extraWhereStatement.Length > 0 Then
                extraWhereStatement = " and " & extraWhereStatement
            End If

            ' The columns line up with the values list because both builders skip the same
            ' "<ignore>" mappings in one pass.
            Dim sql As String = String.Format("insert ({0}) values ({1})", columnsStatement.ToString(), selectStatement.ToString())
            Return String.Format("WHEN NOT MATCHED {0} THEN {1}", extraWhereStatement, sql)
        Else
            Return String.Empty
        End If

    End Function

    Private Function CreateMergeDeleteStatement(ByVal tableName As String, Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        'NOT SUPPORTED BY THE TEMP TABLE USED FROM THE HELPER SO IGNORING THIS IS SAFE!
        'Delete statements should never be run together with the merge statement, but instead, a Sql executor run before and after the pipeline.
        'This keeps SCD-like functionality that we can then re-use for other destination types

        Dim updateStatement As String = "WHEN MATCHED AND {0} THEN DELETE"

        Dim extraWhereStatement As String = String.Empty

        ' The match is restricted to staged rows whose flag equals DeleteValue, e.g. "WHEN MATCHED
        ' AND a.[Op] = 'D' THEN DELETE". Without a row flag no delete clause is produced.
        If rowFlagColumnSettings IsNot Nothing Then
            If Not String.IsNullOrEmpty(extraWhereStatement) Then
                extraWhereStatement &= " and "
            End If

            extraWhereStatement &= GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.DeleteValue)
        End If

        If extraWhereStatement.Length > 0 Then
            Return String.Format(updateStatement, extraWhereStatement)
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Builds the MERGE source: a select of every mapped column from the staging table, so the
    ''' a.[...] references in the other clauses resolve.
    ''' </summary>
    Private Function CreateMergeUsingStatement(ByVal tableName As String, ByVal columnMappings As IEnumerable(Of ColumnMapping), Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim columnsStatement As New StringBuilder(100)
        Dim tempTableName As String = GetTempTableName(tableName)
        Dim rowFlagColumnExists As Boolean = False

        For Each mapping As ColumnMapping In columnMappings
            If mapping.DestinationColumn <> "<ignore>" Then
                If columnsStatement.Length > 0 Then
                    columnsStatement.Append(",")
                End If

                columnsStatement.AppendFormat("[{0}]", mapping.DestinationColumn)

                If rowFlagColumnSettings IsNot Nothing AndAlso rowFlagColumnSettings.RowFlagColumn = mapping.DestinationColumn Then
                    rowFlagColumnExists = True
                End If
            End If
        Next

        ' The row flag column is added when no mapping names it. GetTableColumnsSql creates it in
        ' the staging table when the destination lacks it, so the column exists to be selected.
        If rowFlagColumnExists = False AndAlso rowFlagColumnSettings IsNot Nothing Then
            columnsStatement.AppendFormat(",[{0}]", rowFlagColumnSettings.RowFlagColumn)
        End If

        If columnsStatement.Length > 0 Then
            ' Example: mappings Id and Qty with flag Op give "select [Id],[Qty],[Op] from
            ' [#temp_Orders__a1b2c3d4e5]".
            Return String.Format("select {0} from [{1}]", columnsStatement.ToString(), GetTableWithoutSchema(tempTableName))
        Else
            Return String.Empty
        End If

    End Function
End Class
