' Stages rows in a session temporary table and moves them into a live destination table, either as
' separate delete, update and insert statements or as one MERGE. The temp table is built from the
' destination's INFORMATION_SCHEMA metadata, and every generated statement joins it (alias a) to
' the live table (alias b) on the key columns of the column mappings. Building the temp table's
' columns through GetTableColumnsSql also caches that metadata in destinationColumns, which the
' key-join and change-detection builders read to choose null-aware comparisons, so that call has
' to come first. Temp table names carry a ten-character suffix that is fixed per instance, unless
' a caller-supplied script created the table, whose own name is then used. Builders that take row
' flag settings add a test on a flag column of the temp rows, and the insert builders then drop
' their key-existence check.
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.Collections.Generic
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities140
Imports PWDataDynamics
Imports ZENMEFEN.Common.Sql.DataAccess
Imports ZENMEFEN.TaskFactory.Attributes.Enums
Imports System.Linq

Public Class TempTableHelper

    ''' <summary>
    ''' Connection every command here runs on. A table whose name starts with # is private to the
    ''' session that creates it, so the temp table and every statement built against it have to use
    ''' this same connection. It is Nothing after the Friend constructor, and the two metadata
    ''' methods then return empty results.
    ''' </summary>
    Private ReadOnly cn As DbConnection
    ''' <summary>
    ''' Handed to SharedMethods with each request for a command, parameter or data adapter.
    ''' </summary>
    Private ReadOnly connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager
    ''' <summary>
    ''' Destination column metadata (COLUMN_NAME, IS_IDENTITY, IS_NULLABLE as 1 or 0, DATA_TYPE,
    ''' sizes, collation), filled by GetTableColumnsSql and reset to Nothing when that query finds
    ''' no rows. While it is Nothing, GetColumnCheck falls back to plain equality and both
    ''' update-where builders throw.
    ''' </summary>
    Private destinationColumns As DataTable
    ''' <summary>
    ''' Ten-character suffix added to generated temp table names so that separate instances get
    ''' different names. It is set once, in the constructor.
    ''' </summary>
    Private ReadOnly temporaryResourceGuid As String
    ''' <summary>
    ''' Name read from a script passed to CreateTempTable(script). While it is non-empty,
    ''' GetTempTableName returns it in place of the generated name and GetTempTableData returns
    ''' Nothing.
    ''' </summary>
    Private createdTempTableName As String = String.Empty
    Public Sub New(ByVal cn As DbConnection, ByVal connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager)
        Me.cn = cn
        Me.connectionManager = connectionManager
        ' Braces and dashes are stripped from the GUID text, and the first ten of its 32 hex
        ' digits are kept as the suffix.
        temporaryResourceGuid = Guid.NewGuid().ToString().Replace("}", "").Replace("{", "").Replace("-", "").Substring(0, 10)
    End Sub

    ''' <summary>
    ''' Builds an instance without a connection or connection manager, so only the naming and
    ''' statement-building methods are usable. An empty GUID is swapped for a new one before the
    ''' suffix is taken.
    ''' </summary>
    Friend Sub New(ByVal resourceGuid As Guid)
        If resourceGuid = Guid.Empty Then
            resourceGuid = Guid.NewGuid()
        End If
        temporaryResourceGuid = resourceGuid.ToString().Replace("}", "").Replace("{", "").Replace("-", "").Substring(0, 10)
    End Sub

    ''' <summary>
    ''' Returns the data stored in the temporary table of the given table.
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <param name="transaction">The transaction to run the select in, if any.</param>
    ''' <returns>A DataTable with the temporary table data, or Nothing if a temporary table was created from a script.</returns>
    Public Function GetTempTableData(ByVal tableName As String, ByVal transaction As DbTransaction) As DataTable

        If Not String.IsNullOrEmpty(createdTempTableName) Then
            Return Nothing
        End If
        Dim temporaryTableName = String.Empty

        Try
            ' The name is resolved inside the Try so that the error message below can report it.
            ' It stays empty if resolving it fails.
            temporaryTableName = GetTempTableName(tableName)

            Dim selectSQL = String.Format(CultureInfo.InvariantCulture, "select * from {0}", temporaryTableName)
            Dim cmd As DbCommand = SharedMethods.GetCommand(connectionManager, selectSQL, cn, 0)
            If transaction IsNot Nothing Then
                cmd.Transaction = transaction
            End If
            Dim da As DbDataAdapter = SharedMethods.GetDataAdapter(connectionManager, cmd)

            Dim ds As New DataSet()
            Dim rowsReturned As Integer = da.Fill(ds)
            ' Fill puts the whole temp table into Tables(0). An empty temp table still yields a
            ' table with its columns and zero rows.
            Dim staggingDataTable As DataTable = ds.Tables(0)

            Return staggingDataTable

        Catch ex As Exception
            ' Any failure, including a temp table that does not exist yet, is rethrown as a plain
            ' Exception that carries only the inner message, not the inner exception.
            Throw New Exception(String.Format(CultureInfo.InvariantCulture, "Could not retrieve temp table data from table '{0}'. Error was '{1}'", temporaryTableName, ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns the temporary table name using the FQN and the "#temp_" prefix.
    ''' </summary>
    ''' <example>if TEST_DATA.dbo.my_table is passed you should receive: #temp_my_table</example>
    ''' <param name="tableName"></param>
    ''' <returns>A string with the temporary table name or an empty string if something went wrong.</returns>
    Public Function GetTempTableName(ByVal tableName As String) As String
        ' Generated names drop database and schema, turn spaces and dots into underscores and
        ' append the instance suffix. For example, 'TEST_DATA.dbo.[my table]' gives
        ' '#temp_my_table__' followed by the ten suffix characters. The same input always maps to
        ' the same name within one instance, and that is how the statement builders find the table
        ' CreateTempTable made.
        If String.IsNullOrEmpty(createdTempTableName) Then
            Dim tempTableName As String
            tempTableName = String.Format(CultureInfo.InvariantCulture, "#temp_{0}__{1}", GetTableWithoutSchema(tableName).Replace(" ", "_").Replace(".", "_"), temporaryResourceGuid)
            Return tempTableName
        Else
            Return createdTempTableName
        End If
    End Function

    ''' <summary>
    ''' Gets the delete statement sing the temp table to delete all the records in the live table that match via the upsert keys to the temp table and are not present in the temp delta table.
    ''' It properly builds the join and where conditions to delete the records.
    ''' </summary>
    ''' <param name="selectedTableName">The selected table name to get the temp table and columns to use.</param>
    ''' <param name="columnMappings">The collection of column mappings so that we can see the upsert keys to use in the join.</param>
    ''' <returns>System.String the delete statement to use.</returns>
    Public Function GetTempTableToLiveTableDeleteStatementForUpsert(ByVal selectedTableName As String, ByVal columnMappings As IList(Of ColumnMapping), ByVal deleteMethod As UpsertDeleteMethod, Optional ByVal columnToUpdate As String = "", Optional ByVal columnValue As String = "") As String
        Dim tempTableName = GetTempTableName(selectedTableName)

        ' Get the column keys list
        Dim insertKeysList As New List(Of String)
        For Each currentColumnMapping As ColumnMapping In columnMappings
            If currentColumnMapping.IsKey = True Then
                insertKeysList.Add(currentColumnMapping.DestinationColumn)
            End If
        Next

        ' Create a join statement
        Dim joinStatement As String
        Dim statementFormated As String
        ' Without key mappings there is nothing to join on, so an empty string is returned and no
        ' statement is produced.
        If insertKeysList.Count > 0 Then
            ' Both forms left join the live table b to the temp table a on the keys and keep the
            ' rows where every temp key is null, which are the live rows with no temp partner. For
            ' example, live Ids 1, 2 and 3 against temp Ids 1 and 3 select Id 2, and RemoveRows
            ' deletes it.
            If deleteMethod = UpsertDeleteMethod.RemoveRows Then
                statementFormated = "delete b from {1} b left join [{0}] a on {2} where {3}"
                joinStatement = String.Format(CultureInfo.InvariantCulture, statementFormated + "", GetTableWithoutSchema(tempTableName), GetTableOrView(selectedTableName), GetInsertKeysJoinStatement(insertKeysList), GetDeleteFromUpsertKeysWhereStatement(insertKeysList))
            Else
                ' Any other method marks those rows instead of deleting them: columnToUpdate is
                ' set to columnValue, which is inserted as raw SQL text. A string value must
                ' therefore arrive already quoted, such as 'X', while a number such as 0 is used
                ' as is.
                statementFormated = "update b set b.[{4}] = {5} from {1} b left join [{0}] a on {2} where {3}"
                joinStatement = String.Format(CultureInfo.InvariantCulture, statementFormated + "", GetTableWithoutSchema(tempTableName), GetTableOrView(selectedTableName), GetInsertKeysJoinStatement(insertKeysList), GetDeleteFromUpsertKeysWhereStatement(insertKeysList), columnToUpdate, columnValue)
            End If
        Else
            joinStatement = String.Empty
        End If

        Return joinStatement
    End Function

    ''' <summary>
    ''' Gets the delete statement sing the temp table to delete all the records in the live table that match via the keys to the temp table.
    ''' It properly builds the join and where conditions to delete the records.
    ''' </summary>
    ''' <param name="selectedTableName">The selected table name to get the temp table and columns to use.</param>
    ''' <param name="columnMappings">The collection of column mappings so that we can see the keys to use in the join.</param>
    ''' <returns>System.String the delete statement to use.</returns>
    Public Function GetTempTableToLiveTableDeleteStatement(ByVal selectedTableName As String, ByVal columnMappings As IList(Of ColumnMapping), Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing, Optional ByVal tableHint As String = "") As String
        Dim tempTableName = GetTempTableName(selectedTableName)

        'Get the column keys list
        Dim insertKeysList As New List(Of String)
        For Each currentColumnMapping As ColumnMapping In columnMappings
            If currentColumnMapping.IsKey = True Then
                insertKeysList.Add(currentColumnMapping.DestinationColumn)
            End If
        Next

        'Create a join statement
        Dim joinStatement As String
        If insertKeysList.Count > 0 Then
            ' The inner join deletes every live row whose keys match a temp row. tableHint is
            ' placed verbatim after the alias; the update and insert builders instead wrap it in
            ' WITH (...).
            joinStatement = String.Format(CultureInfo.InvariantCulture, "delete b from [{0}] a inner join {1} b {3} on {2}", GetTableWithoutSchema(tempTableName), GetTableOrView(selectedTableName), GetInsertKeysJoinStatement(insertKeysList), tableHint)
            If rowFlagColumnSettings IsNot Nothing Then
                ' With row flags, only temp rows whose flag equals DeleteValue drive the delete,
                ' for example a.[Op] = 'D'.
                joinStatement += " where " + GetDeleteCondition(rowFlagColumnSettings, rowFlagColumnSettings.DeleteValue)
            End If
        Else
            joinStatement = String.Empty
        End If

        Return joinStatement
    End Function

    ''' <summary>
    ''' Gets the update statement sing the temp table and removes all the records that are already present when compared by column value.
    ''' It properly builds the join, select and update removing any duplicate update to avoid locking when running tasks in parallel that use the same destination and running them in Serializable Isolation level.
    ''' </summary>
    ''' <param name="selectedTableName">The selected table name to get the temp table and columns to use.</param>
    ''' <param name="columnMappings">The collection of column mappings so that we can see the upsert keys to use in the join.</param>
    ''' <returns>System.String the update statement to use.</returns>
    Public Function GetTempTableToLiveTableUpdateStatement(ByVal selectedTableName As String, ByVal columnMappings As IList(Of ColumnMapping), ByVal columnUpdateMappings As List(Of ColumnMapping), ByVal updateMethod As UpsertUpdateMethod, Optional ByVal postUpdateColumn As String = "", Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing, Optional ByVal tableHint As String = "") As String
        Dim updateString As New StringBuilder(100)
        Dim insertKeysList As New List(Of String)
        Dim tempTableName = GetTempTableName(selectedTableName)

        'Get the column sql for the update command.
        If Not String.IsNullOrEmpty(postUpdateColumn) Then
            ' A post-update column is set to the server time first and is skipped in the loop
            ' below, so it is assigned once even when it is also mapped.
            updateString.AppendFormat("b.[{0}] = GetDate()", postUpdateColumn)
        End If

        For Each currentColumnMapping As ColumnMapping In columnMappings
            ' Ignored mappings are dropped, keys only feed the join, identity columns are never
            ' assigned, and every other column becomes a b = a pair. For example, key Id plus Name
            ' and Amount, with post-update column Modified, give b.[Modified] = GetDate(),b.[Name]
            ' = a.[Name],b.[Amount] = a.[Amount].
            If Not currentColumnMapping.DestinationColumn = "<ignore>" Then
                If currentColumnMapping.IsKey Then
                    insertKeysList.Add(currentColumnMapping.DestinationColumn)
                ElseIf Not currentColumnMapping.IsDestinationIdentity AndAlso Not currentColumnMapping.DestinationColumn = postUpdateColumn Then
                    'Dont add a comma if it is the first column added
                    If updateString.Length > 0 Then
                        updateString.Append(",")
                    End If
                    updateString.AppendFormat("b.[{0}] = a.[{0}]", currentColumnMapping.DestinationColumn)
                End If
            End If
        Next

        'Only return an update statement if we have something to update
        If updateString.Length > 0 Then
            ' Reached only when something is to be set. When only keys and identities are mapped
            ' and there is no post-update column, the method returns an empty string instead. A
            ' non-empty tableHint is applied to the live table as WITH (hint).
            Dim joinStatement = String.Format(CultureInfo.InvariantCulture, "update b set {0} from [{1}] a inner join {2} b {4} on {3}", updateString.ToString(), GetTableWithoutSchema(tempTableName), GetTableOrView(selectedTableName), GetInsertKeysJoinStatement(insertKeysList), IIf(String.IsNullOrEmpty(tableHint), "", "WITH (" + tableHint + ")"))
            'Add the where statement comparing the update columns.
            Dim whereStatement As String = String.Empty
            ' When update mappings are given, GetColumnUpdateWhereStatement builds the condition,
            ' including the row flag test except under BulkUpdate, where it returns empty.
            ' Otherwise the flag alone limits the update. With neither, every key-matched row is
            ' updated.
            If columnUpdateMappings IsNot Nothing Then
                whereStatement = GetColumnUpdateWhereStatement(columnUpdateMappings, updateMethod, rowFlagColumnSettings)
            ElseIf rowFlagColumnSettings IsNot Nothing Then
                whereStatement = GetDeleteCondition(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue)
            End If
            If whereStatement.Length > 0 Then
                joinStatement = joinStatement + " where " + whereStatement
            End If
            Return joinStatement
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Builds the flag test on the temp alias a. String-typed flags become quoted literals with
    ''' single quotes doubled, so column Op with value O'K gives a.[Op] = 'O''K'. Other types are
    ''' inserted as raw text, so value 2 gives a.[Op] = 2.
    ''' </summary>
    Private Function GetDeleteCondition(ByVal rowFlagColumnSettings As RowFlagColumnSettings, ByVal value As String) As String
        If rowFlagColumnSettings.ValueType Is GetType(String) Then
            Return String.Format(CultureInfo.InvariantCulture, "a.[{0}] = '{1}'", rowFlagColumnSettings.RowFlagColumn, value.Replace("'", "''"))
        Else
            Return String.Format(CultureInfo.InvariantCulture, "a.[{0}] = {1}", rowFlagColumnSettings.RowFlagColumn, value)
        End If
    End Function

    Friend Overloads Function GetTableOrView(ByVal selectedTableName As String) As String
        ' The pattern takes either a bracketed part, which may itself contain dots, or a run of
        ' characters with no dot or opening bracket. 'TEST_DATA.dbo.[my.table]' therefore splits
        ' into TEST_DATA, dbo and [my.table].
        Dim strs = (From match As Match In Regex.Matches(selectedTableName, "[^\.\[]+|\[([^\]]*)\]")
                    Select match.Value).ToList()
        Dim finalSQLTable = String.Empty
        For Each value In strs
            If finalSQLTable.Length > 0 Then
                finalSQLTable += "."
            End If
            ' Each part is re-bracketed after its own brackets are stripped, giving
            ' [TEST_DATA].[dbo].[my.table] for the example above. An empty input yields an empty
            ' string.
            finalSQLTable += String.Format(CultureInfo.InvariantCulture, "[{0}]", value.Replace("[", "").Replace("]", ""))
        Next

        Return finalSQLTable
    End Function

    ''' <summary>
    ''' Gets the insert statement using the temp table to only insert the keys that do not yet exist on the live table.
    ''' It properly builds the join and where conditions to insert the proper records.
    ''' </summary>
    ''' <param name="tableName">The selected table name to get the temp table and columns to use.</param>
    ''' <param name="columnMappings">The collection of column mappings so that we can see the keys to use in the join.</param>
    ''' <returns>System.String the insert statement to use.</returns>
    Public Function GetTempTableToLiveTableInsertStatement(ByVal tableName As String, ByVal columnMappings As IList(Of ColumnMapping), ByVal enableIdentityInsert As Boolean, Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing, Optional ByVal tableHint As String = "") As String
        'Get the column sql and keys sql for the update command.
        Dim insertColumnsString As New StringBuilder(100)
        Dim selectColumnsString As New StringBuilder(100)
        Dim temptableName = GetTempTableName(tableName)
        Dim keysList = New List(Of String)
        ' The insert list and the select list are built in step, so position n of the select feeds
        ' column n of the insert.
        Dim insertCmd = "insert into " + GetTableOrView(tableName)
        ' Ignored mappings are dropped. Key mappings are both inserted and collected for the
        ' existence test.
        For Each currentColumnMapping As ColumnMapping In columnMappings
            If Not currentColumnMapping.DestinationColumn = "<ignore>" Then
                If insertColumnsString.Length > 0 Then
                    insertColumnsString.Append(",")
                    selectColumnsString.Append(",")
                End If

                ' Mapped identity columns are always inserted. Only with enableIdentityInsert and
                ' no row flags is a null staged value replaced by IDENT_CURRENT plus IDENT_INCR
                ' times its position among the null rows, e.g. current 41 and increment 1 give 42,
                ' 43 and so on. Explicit identity values need
                ' IDENTITY_INSERT on for the table in this session, and nothing here turns it on.
                If currentColumnMapping.IsDestinationIdentity AndAlso enableIdentityInsert AndAlso rowFlagColumnSettings Is Nothing Then
                    selectColumnsString.AppendFormat("isnull(a.[{0}], IDENT_CURRENT('{1}') + IDENT_INCR('{1}') * ROW_NUMBER() OVER (PARTITION BY a.[{0}] ORDER BY (SELECT NULL))) [{0}]", currentColumnMapping.DestinationColumn, tableName)
                Else
                    selectColumnsString.AppendFormat("a.[{0}]", currentColumnMapping.DestinationColumn)
                End If
                insertColumnsString.AppendFormat("[{0}]", currentColumnMapping.DestinationColumn)

                If currentColumnMapping.IsKey Then
                    keysList.Add(currentColumnMapping.DestinationColumn)
                End If
            End If
        Next

        If insertColumnsString.Length > 0 Then
            'Create an insert statement adding the where condition depending on the keys and the rows not existing yet.
            Dim whereStatement As String = String.Empty
            ' With row flags, the key-existence test is replaced by a test on the flag value.
            ' Without them, every key must be null on the live side of the left join.
            If rowFlagColumnSettings IsNot Nothing Then
                If Not String.IsNullOrEmpty(whereStatement) Then
                    whereStatement = whereStatement + " and "
                End If
                whereStatement = whereStatement + GetDeleteCondition(rowFlagColumnSettings, rowFlagColumnSettings.InsertValue)
            Else
                whereStatement = GetInsertKeysWhereStatement(keysList)
            End If

            ' An empty condition means there are no row flags and no keys, so every temp row is
            ' inserted without an existence check. Otherwise, without flags, temp Ids 1 and 2
            ' against live Id 1 insert only Id 2.
            If whereStatement.Length > 0 Then
                If rowFlagColumnSettings Is Nothing Then
                    'using the LEFT join here because we simple filter by including the row on the temp table. If a row is in 'rowflag' table, but not this one, it should be read.
                    Return String.Format(CultureInfo.InvariantCulture, "{0} ({1}) select {2} from [{3}] a left join {4} b {7} on {5} where {6}", insertCmd, insertColumnsString.ToString(), selectColumnsString.ToString(), GetTableWithoutSchema(temptableName), GetTableOrView(tableName), GetInsertKeysJoinStatement(keysList), whereStatement, IIf(String.IsNullOrEmpty(tableHint), "", "WITH (" + tableHint + ")"))
                Else
                    'removing left join when using flags because sometimes some inserts were being duplicated.
                    Return String.Format(CultureInfo.InvariantCulture, "{0} ({1}) select {2} from [{3}] a where {4}", insertCmd, insertColumnsString.ToString(), selectColumnsString.ToString(), GetTableWithoutSchema(temptableName), whereStatement)
                End If

            Else
                Return String.Format(CultureInfo.InvariantCulture, "{0} ({1}) select {2} from [{3}] a", insertCmd, insertColumnsString.ToString(), selectColumnsString.ToString(), GetTableWithoutSchema(temptableName))
            End If
        Else
            Return String.Empty
        End If
    End Function


    ''' <summary>
    ''' Gets the insert statement using the temp table to insert its rows into the live table.
    ''' </summary>
    ''' <param name="tableName">The selected table name to get the temp table and columns to use.</param>
    ''' <param name="columnMappings">The collection of column mappings to insert.</param>
    ''' <returns>System.String the insert statement to use.</returns>
    Public Function GetTempTableToLiveRowByRowTableInsertStatement(ByVal tableName As String, ByVal columnMappings As IList(Of ColumnMapping), ByVal enableIdentityInsert As Boolean, Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        'Get the column sql and keys sql for the update command.
        Dim insertColumnsString As New StringBuilder(100)
        Dim selectColumnsString As New StringBuilder(100)
        Dim temptableName = GetTempTableName(tableName)
        Dim keysList = New List(Of String)
        Dim insertCmd = "insert into " + GetTableOrView(tableName)
        For Each currentColumnMapping As ColumnMapping In columnMappings
            If Not currentColumnMapping.DestinationColumn = "<ignore>" Then
                If insertColumnsString.Length > 0 Then
                    insertColumnsString.Append(",")
                    selectColumnsString.Append(",")
                End If

                ' There is no row numbering here, so every staged row with a null identity gets
                ' the same value: current identity plus one increment, for example 41 and 1 give
                ' 42.
                If currentColumnMapping.IsDestinationIdentity AndAlso enableIdentityInsert AndAlso rowFlagColumnSettings Is Nothing Then
                    selectColumnsString.AppendFormat("isnull(a.[{0}], IDENT_CURRENT('{1}') + IDENT_INCR('{1}')) [{0}]", currentColumnMapping.DestinationColumn, tableName)
                Else
                    selectColumnsString.AppendFormat("a.[{0}]", currentColumnMapping.DestinationColumn)
                End If
                insertColumnsString.AppendFormat("[{0}]", currentColumnMapping.DestinationColumn)

                If currentColumnMapping.IsKey Then
                    keysList.Add(currentColumnMapping.DestinationColumn)
                End If
            End If
        Next

        If insertColumnsString.Length > 0 Then
            'Create an insert statement adding the where condition depending on the row flag.
            Dim whereStatement As String = String.Empty
            ' Unlike the set-based insert, there is no key check. Without row flags every temp row
            ' is inserted, and with them only rows whose flag equals InsertValue.
            If rowFlagColumnSettings IsNot Nothing Then
                If Not String.IsNullOrEmpty(whereStatement) Then
                    whereStatement = whereStatement + " and "
                End If
                whereStatement = whereStatement + GetDeleteCondition(rowFlagColumnSettings, rowFlagColumnSettings.InsertValue)
            End If

            If whereStatement.Length > 0 Then
                If rowFlagColumnSettings Is Nothing Then
                    Return String.Format(CultureInfo.InvariantCulture, "{0} ({1}) select {2} from [{3}] a", insertCmd, insertColumnsString.ToString(), selectColumnsString.ToString(), GetTableWithoutSchema(temptableName))
                Else
                    'removing left join when using flags because sometimes some inserts were being duplicated.
                    Return String.Format(CultureInfo.InvariantCulture, "{0} ({1}) select {2} from [{3}] a where {4}", insertCmd, insertColumnsString.ToString(), selectColumnsString.ToString(), GetTableWithoutSchema(temptableName), whereStatement)
                End If

            Else
                Return String.Format(CultureInfo.InvariantCulture, "{0} ({1}) select {2} from [{3}] a", insertCmd, insertColumnsString.ToString(), selectColumnsString.ToString(), GetTableWithoutSchema(temptableName))
            End If
        Else
            Return String.Empty
        End If
    End Function

    Public Function GetInsertKeysJoinStatement(ByVal keysList As List(Of String)) As String
        ' In order to deal with nulls correctly the join condition needs to be a null = null condition if allowed for columns commonly tied to a prior compatibility level. 
        ' However, for newer columns that are less commonly used the null = null is slow and so should be avoided if possible. To gain this increase in performance we will 
        ' check if the column on both sides is nullable. If it is we must test for nulls otherise we will not. 
        Dim ids As String = String.Empty

        For Each id As String In keysList
            If ids.Length > 0 Then
                ids = ids + " and "
            End If

            ' For example, key Id as a non-null int and Code as a nullable varchar give a.[Id] =
            ' b.[Id] and isnull(a.[Code], '') = isnull(b.[Code], '').
            Dim idcheck As String = GetColumnCheck(id)
            ids += idcheck
        Next

        Return ids
    End Function

    ''' <summary>
    ''' Builds one key equality for the joins and for MERGE. Plain equality, under which null keys
    ''' never match, is used when destinationColumns has not been filled by GetTableColumnsSql, when
    ''' the column is not found there, or when the column is not nullable.
    ''' </summary>
    Private Function GetColumnCheck(ByVal columnName As String) As String
        Dim columnCheck As String = String.Empty
        If Me.destinationColumns IsNot Nothing Then
            Dim rows() As DataRow = Me.destinationColumns.Select("COLUMN_NAME = '" + columnName.Replace("'", "''") + "'")
            If rows IsNot Nothing AndAlso rows.Length > 0 Then

                Dim dr As DataRow = rows(0)
                ' For nullable columns, both sides are wrapped in isnull with a type-matched
                ' replacement so that null keys match each other: 0 for numeric and bit types,
                ' Guid.Empty text for GUIDs, and '' otherwise. As a result, a null key also
                ' matches a real 0 or empty value.
                If Convert.ToBoolean(dr("IS_NULLABLE")) = True Then
                    If IsSizeCheckedNumeric(dr("DATA_TYPE").ToString()) Then
                        columnCheck = String.Format(CultureInfo.InvariantCulture, "isnull(a.[{0}], 0) = isnull(b.[{0}], 0)", columnName)
                    ElseIf IsSizeCheckedGuid(dr("DATA_TYPE").ToString()) Then
                        columnCheck = String.Format(CultureInfo.InvariantCulture, "isnull(a.[{0}], '{1}') = isnull(b.[{0}], '{1}')", columnName, Guid.Empty.ToString())
                    ElseIf IsNotSizeCheckedComparable(dr("DATA_TYPE").ToString()) Then
                        ' Binary and image columns keep plain equality even when they are
                        ' nullable.
                        columnCheck = String.Format(CultureInfo.InvariantCulture, "a.[{0}] = b.[{0}]", columnName)
                    Else
                        columnCheck = String.Format(CultureInfo.InvariantCulture, "isnull(a.[{0}], '') = isnull(b.[{0}], '')", columnName)
                    End If
                End If
            End If
        End If
        If columnCheck.Length() = 0 Then
            columnCheck = String.Format(CultureInfo.InvariantCulture, "a.[{0}] = b.[{0}]", columnName)
        End If

        Return columnCheck
    End Function

    ''' <summary>
    ''' Used after a left join of temp a to live b. Requiring every live key to be null keeps only
    ''' the temp rows with no live match. Keys are ANDed, so Id and Code give b.[Id] is null and
    ''' b.[Code] is null, and no keys give an empty string.
    ''' </summary>
    Public Function GetInsertKeysWhereStatement(ByVal keysList As List(Of String)) As String
        Dim idWhere As String = String.Empty

        For Each id As String In keysList
            If idWhere.Length > 0 Then
                idWhere = idWhere + " and "
            End If

            Dim idcheck As String = String.Format(CultureInfo.InvariantCulture, "b.[{0}] is null", id)
            idWhere += idcheck
        Next

        Return idWhere
    End Function

    ''' <summary>
    ''' Mirror of GetInsertKeysWhereStatement for a left join from live b to temp a: when every temp
    ''' key is null, the live row has no temp partner.
    ''' </summary>
    Public Function GetDeleteFromUpsertKeysWhereStatement(ByVal keysList As List(Of String)) As String
        Dim idWhere As String = String.Empty

        For Each id As String In keysList
            If idWhere.Length > 0 Then
                idWhere += " and "
            End If

            Dim idcheck As String = String.Format(CultureInfo.InvariantCulture, "a.[{0}] is null", id)
            idWhere += idcheck
        Next

        Return idWhere
    End Function

    ''' <summary>
    ''' Returns the change-detection condition for the set-based update: one test per update column,
    ''' ORed together, wrapped in parentheses, then ANDed with the row flag test. BulkUpdate returns
    ''' empty, so all key-matched rows are updated. destinationColumns must already be filled by
    ''' GetTableColumnsSql, or this throws.
    ''' </summary>
    Public Function GetColumnUpdateWhereStatement(ByVal updateColumns As List(Of ColumnMapping), ByVal updateMethod As UpsertUpdateMethod, Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim updateWhere As String = String.Empty


        If updateMethod = UpsertUpdateMethod.BulkUpdate Then
            Return String.Empty
        End If

        For Each updateColumn As ColumnMapping In updateColumns
            If Me.destinationColumns IsNot Nothing Then
                Dim rows() As DataRow = Me.destinationColumns.Select("COLUMN_NAME = '" + updateColumn.DestinationColumn.Replace("'", "''") + "'")
                Dim updateColumnCheck As String = String.Empty

                If rows IsNot Nothing AndAlso rows.Length > 0 Then

                    Dim dr As DataRow = rows(0)
                    ' Nullable columns combine a type-matched isnull comparison with explicit
                    ' null-mismatch terms, so a change between null and 0 or '' still counts. With
                    ' a null and b equal to 0, the isnull parts are equal, but a is null and b is
                    ' not null is true.
                    If Convert.ToBoolean(dr("IS_NULLABLE")) = True Then
                        If IsSizeCheckedNumeric(dr("DATA_TYPE").ToString()) Then
                            updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "isnull(a.[{0}], 0) <> isnull(b.[{0}], 0) or (a.[{0}] is not null and b.[{0}] is null) or (a.[{0}] is null and b.[{0}] is not null)", updateColumn.DestinationColumn)
                        ElseIf IsSizeCheckedGuid(dr("DATA_TYPE").ToString()) Then
                            updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "isnull(a.[{0}], '{1}') <> isnull(b.[{0}], '{1}')  or (a.[{0}] is not null and b.[{0}] is null) or (a.[{0}] is null and b.[{0}] is not null)", updateColumn.DestinationColumn, Guid.Empty.ToString())
                        ElseIf IsNotSizeCheckedComparable(dr("DATA_TYPE").ToString()) Then
                            ' Binary and image values are compared after casting both sides to
                            ' varbinary(max).
                            updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "cast(a.[{0}] as varbinary(max)) <> cast(b.[{0}] as varbinary(max)) or (a.[{0}] is not null and b.[{0}] is null) or (a.[{0}] is null and b.[{0}] is not null)", updateColumn.DestinationColumn)
                        ElseIf IsSizeCheckedDateTime(dr("DATA_TYPE").ToString()) Then
                            ' For date columns, LastUpdateCompare updates only when the temp value
                            ' is later than the live one or the live value is null. A temp value
                            ' earlier than the live value therefore leaves the row untouched even
                            ' though the two differ.
                            If updateMethod = UpsertUpdateMethod.LastUpdateCompare Then
                                updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "a.[{0}] > b.[{0}] or a.[{0}] is not null and b.[{0}] is null", updateColumn.DestinationColumn)
                            Else
                                'need to update if the  values are not the same or the value in the live table is null which the temp table is not null.
                                updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "a.[{0}] <> b.[{0}] or (a.[{0}] is null and b.[{0}] is not null) or (a.[{0}] is not null and b.[{0}] is null)", updateColumn.DestinationColumn)
                            End If
                        Else
                            updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "isnull(a.[{0}], '') <> isnull(b.[{0}], '')  or (a.[{0}] is not null and b.[{0}] is null) or (a.[{0}] is null and b.[{0}] is not null)", updateColumn.DestinationColumn)
                        End If
                    Else
                        ' Non-nullable columns need no null handling, so a plain inequality is
                        ' enough.
                        updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "a.[{0}] <> b.[{1}]", updateColumn.DestinationColumn, updateColumn.DestinationColumn)
                    End If
                End If

                If updateWhere.Length > 0 Then
                    updateWhere += " or "
                End If

                updateWhere += updateColumnCheck
            Else
                ' Missing metadata is an error here rather than a fallback, because the
                ' type-specific test cannot be chosen without it.
                Throw New Exception("Could not retrieve metadata from destination table. GetColumnUpdateWhereStatement")
            End If

        Next

        If updateWhere.Length > 0 Then
            updateWhere = String.Format(CultureInfo.InvariantCulture, "({0})", updateWhere)
            ' For example, Name and Amount with flag Op and UpdateValue U give (Name test or
            ' Amount test) and a.[Op] = 'U'. With no update columns, only the flag test remains.
            If rowFlagColumnSettings IsNot Nothing Then
                updateWhere = updateWhere + " and " + GetDeleteCondition(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue)
            End If

        ElseIf rowFlagColumnSettings IsNot Nothing Then
            updateWhere = updateWhere + GetDeleteCondition(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue)

        End If

        Return updateWhere
    End Function

    ''' <summary>
    ''' Returns the create-table text. Its columns come from GetTableColumnsSql, so this call also
    ''' refreshes destinationColumns. The name is #temp_ plus the bare table name, without the
    ''' instance suffix that GetTempTableName adds.
    ''' </summary>
    Public Function GetTempTableDefinition(ByVal tableName As String, ByVal columnMappings As List(Of ColumnMapping), Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Try
            Dim cols = GetTableColumnsSql(tableName, columnMappings, rowFlagColumnSettings)
            Dim tempTableName As String = String.Format(CultureInfo.InvariantCulture, "#temp_{0}", GetTableWithoutSchema(tableName))
            ' Regex.Unescape turns the literal \n in the template into a real line feed, matching
            ' the line feeds GetTableColumnsSql puts between columns.
            Return Regex.Unescape(String.Format(CultureInfo.InvariantCulture, "create table [{0}] (\n{1})", tempTableName, cols))
        Catch ex As Exception
            Throw New Exception(String.Format(CultureInfo.InvariantCulture, "Could not build temporary table definition. Error was: {0}", ex.Message))
        End Try
    End Function

    Friend Function GetTableFromScript(ByVal script As String) As String
        ' Captures the name that follows 'create table', ignoring case, up to whitespace and an
        ' opening parenthesis. For example, 'create table [#stage] (id int)' gives [#stage].
        ' Without a match the result is empty, and the instance keeps its generated naming.
        Dim rx As New Regex("create\s+table\s+(.*)\s+\(", RegexOptions.IgnoreCase)
        Return rx.Match(script).Groups(1).Value
    End Function

    Public Sub CreateTempTable(ByVal script As String)
        Try
            ' remember the table name of the script, without brackets
            createdTempTableName = GetTableFromScript(script).Replace("[", "").Replace("]", "")

            ' The name is recorded before the script runs, so it stays set even if execution
            ' fails.
            SharedMethods.GetCommand(connectionManager, script, cn, 0).ExecuteNonQuery()
        Catch ex As Exception
            Throw New Exception(String.Format(CultureInfo.InvariantCulture, "Could not create temporary destination table: {0}", ex.Message))
        End Try
    End Sub

    Public Sub CreateTempTable(ByVal tableName As String, ByVal columnMappings As IEnumerable(Of ColumnMapping), Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing)
        Try
            ' Column metadata is read first, which also fills destinationColumns for the later
            ' join and update builders, and only then is the name switched to its temp form.
            Dim cols As String = GetTableColumnsSql(tableName, columnMappings, rowFlagColumnSettings)
            ' tableName now holds the temp name, for example dbo.Orders becomes #temp_Orders__
            ' plus the suffix, and it is bracketed below as a single identifier.
            tableName = GetTempTableName(tableName)
            Dim fullCommand As String = String.Format(CultureInfo.InvariantCulture, "create table [{0}] ({1})", GetTableWithoutSchema(tableName), cols)
            SharedMethods.GetCommand(connectionManager, fullCommand, cn, 0).ExecuteNonQuery()
        Catch ex As Exception
            Throw New Exception(String.Format(CultureInfo.InvariantCulture, "Could not create temporary destination table: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Splits a possibly bracketed multi-part name with the same pattern as GetTableOrView, keeping
    ''' the brackets on bracketed parts.
    ''' </summary>
    Private Function ParseTableName(ByVal selectedTableName As String) As String()
        Dim strs = (From match As Match In Regex.Matches(selectedTableName, "[^\.\[]+|\[([^\]]*)\]")
                    Select match.Value).ToList()

        Return (strs.ToArray())

    End Function

    ''' <summary>
    ''' Takes the last part of a one-, two- or three-part name and strips brackets, so
    ''' 'db.dbo.[Order]' and 'dbo.Order' both give Order. With zero parts or more than three, the
    ''' whole input is returned with its brackets removed.
    ''' </summary>
    Public Function GetTableWithoutSchema(ByVal tableName As String) As String
        Dim parts = ParseTableName(tableName)

        If parts.Count() = 3 Then
            tableName = parts(2)
        End If

        If parts.Count() = 2 Then
            tableName = parts(1)
        End If

        If parts.Count() = 1 Then
            tableName = parts(0)
        End If

        Return tableName.Replace("[", "").Replace("]", "")
    End Function

    ''' <summary>
    ''' Takes the middle of three parts or the first of two, and uses dbo for a bare name; for
    ''' example, 'db.sales.Orders' gives sales. Other part counts return the input with its brackets
    ''' removed.
    ''' </summary>
    Public Function GetTableSchema(ByVal tableName As String) As String
        Dim parts = ParseTableName(tableName)

        If parts.Count() = 3 Then
            tableName = parts(1)
        End If

        If parts.Count() = 2 Then
            tableName = parts(0)
        End If

        If parts.Count() = 1 Then
            tableName = "dbo"
        End If

        Return tableName.Replace("[", "").Replace("]", "")
    End Function

    ''' <summary>
    ''' Returns the destination's column names, looked up by parsed schema and table, so
    ''' 'sales.Orders' queries table Orders in schema sales and a bare name uses dbo. Without a
    ''' connection the list comes back empty. A table with no columns found raises an error, which
    ''' is rewrapped with the table name.
    ''' </summary>
    Public Function GetColumnsFromTable(ByVal tableName As String) As List(Of String)
        Dim columns As List(Of String) = New List(Of String)
        If cn IsNot Nothing Then
            Try

                Dim cmd As DbCommand = SharedMethods.GetCommand(connectionManager, "select COLUMN_NAME from INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @tablename and TABLE_SCHEMA =@schema", cn, 0)
                cmd.CommandType = CommandType.Text

                Dim paramTableName As DbParameter = SharedMethods.GetCommandParameter(connectionManager, "@tablename", GetTableWithoutSchema(tableName))
                cmd.Parameters.Add(paramTableName)

                Dim paramSchemaName As DbParameter = SharedMethods.GetCommandParameter(connectionManager, "@schema", GetTableSchema(tableName))
                cmd.Parameters.Add(paramSchemaName)

                Dim da As DbDataAdapter = SharedMethods.GetDataAdapter(connectionManager, cmd)

                Dim ds As New DataSet()
                Dim rowsReturned As Integer = da.Fill(ds)

                If ds.Tables(0) IsNot Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                    For Each dr As DataRow In ds.Tables(0).Rows
                        columns.Add(dr("COLUMN_NAME").ToString())
                    Next
                Else
                    Throw New Exception("Could not retrieve a the metadata of destination table " + tableName + ".")
                End If

            Catch ex As Exception
                Throw New Exception(String.Format(CultureInfo.InvariantCulture, "An error occurred while trying to retrieve the table columns for the destination table {0}. Error was : {1}", tableName, ex.Message))
            End Try
        End If

        Return columns
    End Function

    ''' <summary>
    ''' Reads the destination's column metadata, caches it in destinationColumns and returns the
    ''' column definitions for the temp copy, separated by a comma and a line feed. The identity
    ''' flag comes from COLUMNPROPERTY, and nullability is returned as 1 or 0 so that
    ''' Convert.ToBoolean can read it later.
    ''' </summary>
    Public Function GetTableColumnsSql(ByVal tableName As String, ByVal columnMappings As IEnumerable(Of ColumnMapping), Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim columnsSql As StringBuilder = New StringBuilder(100)
        If cn IsNot Nothing Then
            Try

                Dim cmd As DbCommand = SharedMethods.GetCommand(connectionManager, "select COLUMN_NAME, Columnproperty(object_id(@schemaandtable), COLUMN_NAME, 'IsIdentity') IS_IDENTITY,  case IS_NULLABLE when 'NO' then 0 else 1 end IS_NULLABLE, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE, DATETIME_PRECISION, COLLATION_NAME from INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @tablename and TABLE_SCHEMA =@schema", cn, 0)
                cmd.CommandType = CommandType.Text

                ' @schemaandtable receives the name as given, for object_id to resolve, while the
                ' INFORMATION_SCHEMA filter uses the parsed table and schema parts.
                Dim paramSchemaAndTableName As DbParameter = SharedMethods.GetCommandParameter(connectionManager, "@schemaandtable", tableName)
                cmd.Parameters.Add(paramSchemaAndTableName)


                Dim paramTableName As DbParameter = SharedMethods.GetCommandParameter(connectionManager, "@tablename", GetTableWithoutSchema(tableName))
                cmd.Parameters.Add(paramTableName)

                Dim paramSchemaName As DbParameter = SharedMethods.GetCommandParameter(connectionManager, "@schema", GetTableSchema(tableName))
                cmd.Parameters.Add(paramSchemaName)

                Dim da As DbDataAdapter = SharedMethods.GetDataAdapter(connectionManager, cmd)

                Dim ds As New DataSet()
                Dim rowsReturned As Integer = da.Fill(ds)

                Dim hasRowFlagColumn As Boolean = False
                If ds.Tables(0) IsNot Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                    Me.destinationColumns = ds.Tables(0)

                    For Each dr As DataRow In ds.Tables(0).Rows
                        'Skip Identities
                        If Not Convert.ToBoolean(dr("IS_IDENTITY")) OrElse IsMappedColumn(dr("COLUMN_NAME").ToString(), columnMappings) Then
                            If columnsSql.Length > 0 Then
                                columnsSql.Append("," + ControlChars.Lf)
                            End If
                            ' Every staged column is declared null whatever the live column
                            ' allows, keeping its type, size and collation. For example, a
                            ' non-null nvarchar column of length 50 with collation X becomes
                            ' [Name] nvarchar (50) COLLATE X null.
                            columnsSql.AppendFormat("[{0}] {1} {2} {3} {4} {5} ", dr("COLUMN_NAME").ToString(), dr("DATA_TYPE").ToString(), GetColumnSize(dr), GetCollation(dr), "null", "")

                            If rowFlagColumnSettings IsNot Nothing Then
                                If Not String.IsNullOrEmpty(rowFlagColumnSettings.RowFlagColumn) Then
                                    If dr("COLUMN_NAME").ToString() = rowFlagColumnSettings.RowFlagColumn Then
                                        hasRowFlagColumn = True
                                    End If
                                End If
                            End If
                        End If
                    Next

                    ' A row flag column that is not among the destination columns written is
                    ' appended so the flag can be staged with the data: varchar (50) for string
                    ' flags, int otherwise.
                    If rowFlagColumnSettings IsNot Nothing Then
                        If Not String.IsNullOrEmpty(rowFlagColumnSettings.RowFlagColumn) Then
                            If Not hasRowFlagColumn Then
                                If columnsSql.Length > 0 Then
                                    columnsSql.Append("," + ControlChars.Lf)
                                End If

                                Dim dataType As String = "int"
                                If rowFlagColumnSettings.ValueType Is GetType(String) Then
                                    dataType = "varchar (50)"
                                End If
                                columnsSql.AppendFormat("[{0}] {1} {2} {3} {4} {5} ", rowFlagColumnSettings.RowFlagColumn, dataType, "", "", "null", "")
                            End If
                        End If
                    End If
                Else
                    Me.destinationColumns = Nothing
                    ' This throw is caught just below and rewrapped, so the caller sees both
                    ' messages nested.
                    Throw New Exception(String.Format(CultureInfo.InvariantCulture, "Could not retrieve a datatable with the rows for the temporary destination table named '{0}'.", tableName))
                End If

            Catch ex As Exception
                Throw New Exception(String.Format(CultureInfo.InvariantCulture, "An error occurred while trying to retrieve the table columns for the temporary destination table: {1}. Error was {0}", ex.Message, tableName))
            End Try
        End If

        Return columnsSql.ToString()
    End Function

    ''' <summary>
    ''' Compares the upper-cased DATA_TYPE text from INFORMATION_SCHEMA. These are the types whose
    ''' nulls are replaced with 0 in comparisons.
    ''' </summary>
    Private Shared Function IsSizeCheckedNumeric(ByVal typeToCheck As String) As Boolean
        Dim upperdb = typeToCheck.ToUpper()
        Select Case upperdb
            Case "NUMERIC", "DECIMAL", "MONEY", "SMALLMONEY"
                Return True
            Case "INT", "TINYINT", "SMALLINT", "BIGINT"
                Return True
            Case "BIT", "FLOAT", "REAL"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Binary-valued types. The key joins compare them with plain equality, and the update builders
    ''' compare them through varbinary(max) casts.
    ''' </summary>
    Private Shared Function IsNotSizeCheckedComparable(ByVal typeToCheck As String) As Boolean
        Dim upperdb = typeToCheck.ToUpper()
        If upperdb = "IMAGE" OrElse upperdb = "BINARY" OrElse upperdb = "VARBINARY" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Date types that get the date-specific update tests. Datetimeoffset and time are not listed,
    ''' so they take the '' branch.
    ''' </summary>
    Private Shared Function IsSizeCheckedDateTime(ByVal typeToCheck As String) As Boolean
        Dim upperdb = typeToCheck.ToUpper()
        If upperdb = "DATE" OrElse upperdb = "DATETIME" OrElse upperdb = "DATETIME2" OrElse upperdb = "SMALLDATETIME" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Types whose nulls are replaced with Guid.Empty text in comparisons.
    ''' </summary>
    Private Shared Function IsSizeCheckedGuid(ByVal typeToCheck As String) As Boolean
        Dim upperdb = typeToCheck.ToUpper()
        If upperdb = "GUID" OrElse upperdb = "UNIQUEIDENTIFIER" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True when a mapping that is not ignored targets the column, compared with the string =
    ''' operator.
    ''' </summary>
    Private Shared Function IsMappedColumn(ByVal columnToCheck As String, ByVal columnMappings As IEnumerable(Of ColumnMapping)) As Boolean
        For Each columnMapping As ColumnMapping In columnMappings
            If columnMapping.DestinationColumn = columnToCheck Then
                If Not columnMapping.DestinationColumn = "<ignore>" Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Builds the size suffix for a temp column type. Character and binary lengths of 0 or below
    ''' become MAX, since INFORMATION_SCHEMA reports -1 for max types, while 50 gives (50). Decimal
    ''' precision 18 with scale 2 gives (18,2), and datetime2 precision 3 gives (3). Unlisted types
    ''' and null sizes get no suffix.
    ''' </summary>
    Private Shared Function GetColumnSize(ByVal dr As DataRow) As String
        Dim format = "({0})"

        Select Case dr("DATA_TYPE").ToString().ToUpper()
            Case "VARCHAR", "VARBINARY", "CHAR", "BINARY", "NCHAR", "NVARCHAR"
                If Not IsDBNull(dr("CHARACTER_MAXIMUM_LENGTH")) Then
                    If Convert.ToInt32(dr("CHARACTER_MAXIMUM_LENGTH")) <= 0 Then
                        Return String.Format(CultureInfo.InvariantCulture, format, "MAX")
                    Else
                        Return String.Format(CultureInfo.InvariantCulture, format, dr("CHARACTER_MAXIMUM_LENGTH"))
                    End If
                End If
            Case "DECIMAL", "NUMERIC"
                If Not IsDBNull(dr("NUMERIC_PRECISION")) Then
                    Return String.Format(CultureInfo.InvariantCulture, format, dr("NUMERIC_PRECISION").ToString() + "," + dr("NUMERIC_SCALE").ToString())
                End If
            Case "DATETIME2", "DATETIMEOFFSET", "TIME"
                If Not IsDBNull(dr("DATETIME_PRECISION")) Then
                    Return String.Format(CultureInfo.InvariantCulture, format, dr("DATETIME_PRECISION"))
                End If
        End Select

        Return String.Empty
    End Function

    ''' <summary>
    ''' Only columns that report a collation, in practice character columns, get a COLLATE clause,
    ''' so the temp copy compares text under the same collation as the live table.
    ''' </summary>
    Private Shared Function GetCollation(ByVal dr As DataRow) As String
        If Not IsDBNull(dr("COLLATION_NAME")) Then
            Return String.Format(CultureInfo.InvariantCulture, "COLLATE {0}", dr("COLLATION_NAME"))
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Assembles one MERGE of the temp table into the live table. The source is
    ''' CreateMergeSelectStatement, the match condition is the null-aware key checks, and the
    ''' update, insert and delete clauses follow when enabled. Each applied action is logged into a
    ''' table variable, and the final select returns one row per action with its count, for example
    ''' INSERT 5 and UPDATE 2.
    ''' </summary>
    Public Function CreateMergeStatement(ByVal tableName As String, ByVal columnMappings As IEnumerable(Of ColumnMapping), ByVal columnUpdateMappings As IEnumerable(Of ColumnMapping), ByVal updateMethod As UpsertUpdateMethod, ByVal enableIdentityInsert As Boolean, Optional ByVal postUpdateColumn As String = "", Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing, Optional ByVal runInserts As Boolean = True, Optional ByVal runUpdates As Boolean = True, Optional ByVal runDeletes As Boolean = False) As String
        ' The semicolon after the output clause terminates the MERGE, which SQL Server requires.
        Dim mergeTemplate = "declare @SummaryOfChanges Table(Change varchar(20));" & vbCrLf & _
        "MERGE {0} as b" & vbCrLf & _
        "USING ({1}) a on ({2})" & vbCrLf & _
        " {3} " & vbCrLf & _
        " {4} {5}" & vbCrLf & _
        "output $action into @SummaryOfChanges;" & vbCrLf & _
        "select change, count(*) counts from @SummaryOfChanges group by change"

        Return String.Format(CultureInfo.InvariantCulture, mergeTemplate, GetTableOrView(tableName), CreateMergeSelectStatement(tableName, columnMappings, rowFlagColumnSettings), CreateMergeOnStatement(columnMappings), If(runUpdates, CreateMergeUpdateStatement(tableName, columnMappings, columnUpdateMappings, updateMethod, postUpdateColumn, rowFlagColumnSettings), String.Empty), If(runInserts, CreateMergeInsertStatement(tableName, columnMappings, enableIdentityInsert, rowFlagColumnSettings), String.Empty), If(runDeletes, CreateMergeDeleteStatement(tableName, rowFlagColumnSettings), String.Empty))
    End Function


    ''' <summary>
    ''' Collects the key mappings that are not ignored and joins their GetColumnCheck tests with
    ''' and, so the MERGE uses the same null handling as the set-based joins.
    ''' </summary>
    Private Function CreateMergeOnStatement(ByVal columnMappings As IEnumerable(Of ColumnMapping)) As String
        Dim insertKeysList = New List(Of String)

        For Each currentColumnMapping As ColumnMapping In columnMappings
            If Not currentColumnMapping.DestinationColumn = "<ignore>" Then
                If currentColumnMapping.IsKey Then
                    insertKeysList.Add(currentColumnMapping.DestinationColumn)
                End If
            End If
        Next

        Dim mergeOnStatement As String = String.Empty
        For Each statement As String In insertKeysList
            If mergeOnStatement.Length > 0 Then
                mergeOnStatement += " and "
            End If

            Dim keycheck As String = GetColumnCheck(statement)
            mergeOnStatement += keycheck
        Next

        Return mergeOnStatement
    End Function

    ''' <summary>
    ''' Merge counterpart of GetColumnUpdateWhereStatement, with the same per-type tests ORed in
    ''' parentheses and ANDed with the flag test. It differs in two ways: BulkUpdate still keeps the
    ''' row flag test, and nullable numeric, GUID, binary and other non-date columns carry no extra
    ''' null-mismatch terms, so a null and a 0 count as unchanged here.
    ''' </summary>
    Public Function CreateMergeUpdateWhereStatement(ByVal tableName As String, ByVal updateColumns As IEnumerable(Of ColumnMapping), ByVal updateMethod As UpsertUpdateMethod, Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim updateWhere As String = String.Empty


        If updateMethod = UpsertUpdateMethod.BulkUpdate Then
            Return If(rowFlagColumnSettings IsNot Nothing, GetDeleteCondition(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue), String.Empty)
        End If

        For Each updateColumn As ColumnMapping In updateColumns
            If Me.destinationColumns IsNot Nothing Then
                Dim rows() As DataRow = Me.destinationColumns.Select("COLUMN_NAME = '" + updateColumn.DestinationColumn.Replace("'", "''") + "'")
                Dim updateColumnCheck As String = String.Empty

                If rows IsNot Nothing AndAlso rows.Length > 0 Then

                    Dim dr As DataRow = rows(0)
                    If Convert.ToBoolean(dr("IS_NULLABLE")) = True Then
                        If IsSizeCheckedNumeric(dr("DATA_TYPE").ToString()) Then
                            updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "isnull(a.[{0}], 0) <> isnull(b.[{0}], 0)", updateColumn.DestinationColumn)
                        ElseIf IsSizeCheckedGuid(dr("DATA_TYPE").ToString()) Then
                            updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "isnull(a.[{0}], '{1}') <> isnull(b.[{0}], '{1}')", updateColumn.DestinationColumn, Guid.Empty.ToString())
                        ElseIf IsNotSizeCheckedComparable(dr("DATA_TYPE").ToString()) Then
                            updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "cast(a.[{0}] as varbinary(max)) <> cast(b.[{1}] as varbinary(max))", updateColumn.DestinationColumn, updateColumn.DestinationColumn)
                        ElseIf IsSizeCheckedDateTime(dr("DATA_TYPE").ToString()) Then
                            If updateMethod = UpsertUpdateMethod.LastUpdateCompare Then
                                ' Date columns keep the LastUpdateCompare rule: update only when
                                ' the source value is later than the target or the target is null.
                                updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "a.[{0}] > b.[{0}] or a.[{0}] is not null and b.[{0}] is null", updateColumn.DestinationColumn, Guid.Empty.ToString())
                            Else
                                updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "a.[{0}] <> b.[{0}] or a.[{0}] is null and b.[{0}] is not null or a.[{0}] is not null and b.[{0}] is null", updateColumn.DestinationColumn, Guid.Empty.ToString())
                            End If
                        Else
                            updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "isnull(a.[{0}], '') <> isnull(b.[{0}], '')", updateColumn.DestinationColumn)
                        End If
                    Else
                        updateColumnCheck = String.Format(CultureInfo.InvariantCulture, "a.[{0}] <> b.[{1}]", updateColumn.DestinationColumn, updateColumn.DestinationColumn)
                    End If
                End If

                If updateWhere.Length > 0 Then
                    updateWhere += " or "
                End If

                updateWhere += updateColumnCheck
            Else
                Throw New Exception("Could not retrieve metadata from destination table. GetColumnUpdateWhereStatement")
            End If

        Next

        If updateWhere.Length > 0 Then
            updateWhere = String.Format(CultureInfo.InvariantCulture, "({0})", updateWhere)
            If rowFlagColumnSettings IsNot Nothing Then
                updateWhere = updateWhere + " and " + GetDeleteCondition(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue)
            End If

        ElseIf rowFlagColumnSettings IsNot Nothing Then
            updateWhere = updateWhere + GetDeleteCondition(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue)

        End If

        Return updateWhere
    End Function

    ''' <summary>
    ''' Builds the WHEN MATCHED clause. Its set list matches the set-based update: the post-update
    ''' column first, then columns that are neither keys nor identities. The change or flag test is
    ''' appended with and, for example WHEN MATCHED and (...) and a.[Op] = 'U' THEN update set
    ''' b.[Name] = a.[Name]. With nothing to set, it returns an empty string and the clause is
    ''' dropped.
    ''' </summary>
    Private Function CreateMergeUpdateStatement(ByVal tableName As String, ByVal columnMappings As IEnumerable(Of ColumnMapping), ByVal columnUpdateMappings As IEnumerable(Of ColumnMapping), ByVal updateMethod As UpsertUpdateMethod, Optional ByVal postUpdateColumn As String = "", Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim updateString As New StringBuilder(100)
        Dim insertKeysList As New List(Of String)
        Dim mergeWhenMatchedCmd = "WHEN MATCHED {0} THEN {1}"
        Dim mergeUpdateCmd = "update set {0} "

        'Get the column sql for the update command.
        If Not String.IsNullOrEmpty(postUpdateColumn) Then
            updateString.AppendFormat("b.[{0}] = GetDate()", postUpdateColumn)
        End If

        For Each currentColumnMapping As ColumnMapping In columnMappings
            If Not currentColumnMapping.DestinationColumn = "<ignore>" Then
                If currentColumnMapping.IsKey Then
                    insertKeysList.Add(currentColumnMapping.DestinationColumn)
                ElseIf Not currentColumnMapping.IsDestinationIdentity Then
                    'Dont add a comma if it is the first column added
                    If Not currentColumnMapping.DestinationColumn = postUpdateColumn Then
                        If updateString.Length > 0 Then
                            updateString.Append(",")
                        End If
                        updateString.AppendFormat("b.[{0}] = a.[{0}]", currentColumnMapping.DestinationColumn)
                    End If
                End If
            End If
        Next

        'Only return an update statement if we have something to update
        If updateString.Length > 0 Then
            Dim setClause As String = String.Format(CultureInfo.InvariantCulture, mergeUpdateCmd, updateString.ToString())
            'Add the where statement comparing the update columns.
            Dim whereStatement As String = String.Empty
            If columnUpdateMappings IsNot Nothing Then
                whereStatement = CreateMergeUpdateWhereStatement(tableName, columnUpdateMappings, updateMethod, rowFlagColumnSettings)
            ElseIf rowFlagColumnSettings IsNot Nothing Then
                whereStatement = GetDeleteCondition(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue)
            End If
            If whereStatement.Length > 0 Then
                whereStatement = " and " + whereStatement
            End If

            Return String.Format(CultureInfo.InvariantCulture, mergeWhenMatchedCmd, whereStatement, setClause)
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Builds the WHEN NOT MATCHED clause from the source row a. A mapped identity with
    ''' enableIdentityInsert and no flags gets isnull with current identity plus one increment, the
    ''' same value for every null row. With flags, only source rows whose flag equals InsertValue
    ''' are inserted.
    ''' </summary>
    Private Function CreateMergeInsertStatement(ByVal tableName As String, ByVal columnMappings As IEnumerable(Of ColumnMapping), ByVal enableIdentityInsert As Boolean, Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        'Get the column sql and keys sql for the update command.
        Dim insertColumnsString As New StringBuilder(100)
        Dim selectColumnsString As New StringBuilder(100)

        'Build the Column list to insert values into
        For Each currentColumnMapping As ColumnMapping In columnMappings
            If Not currentColumnMapping.DestinationColumn = "<ignore>" Then
                If insertColumnsString.Length > 0 Then
                    insertColumnsString.Append(",")
                    selectColumnsString.Append(",")
                End If

                If currentColumnMapping.IsDestinationIdentity AndAlso enableIdentityInsert AndAlso rowFlagColumnSettings Is Nothing Then
                    selectColumnsString.AppendFormat("isnull(a.[{0}], IDENT_CURRENT('{1}') + IDENT_INCR('{1}'))", currentColumnMapping.DestinationColumn, tableName)
                Else
                    selectColumnsString.AppendFormat("a.[{0}]", currentColumnMapping.DestinationColumn)
                End If
                insertColumnsString.AppendFormat("[{0}]", currentColumnMapping.DestinationColumn)
            End If
        Next

        If insertColumnsString.Length > 0 Then
            Dim whereStatement As String = String.Empty
            If rowFlagColumnSettings IsNot Nothing Then
                If Not String.IsNullOrEmpty(whereStatement) Then
                    whereStatement = whereStatement + " and "
                End If
                whereStatement = whereStatement + GetDeleteCondition(rowFlagColumnSettings, rowFlagColumnSettings.InsertValue)
            End If
            If whereStatement.Length > 0 Then
                whereStatement = " and " + whereStatement
            End If
            Dim mergeInsertCmd = String.Format(CultureInfo.InvariantCulture, "insert ({0}) values ({1})", insertColumnsString.ToString(), selectColumnsString.ToString())
            Return String.Format(CultureInfo.InvariantCulture, "WHEN NOT MATCHED {0} THEN {1}", whereStatement, mergeInsertCmd)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Deletes are driven only by row flags: matched rows whose source flag equals DeleteValue are
    ''' removed. Without flags the result is empty, so runDeletes then adds nothing.
    ''' </summary>
    Private Function CreateMergeDeleteStatement(ByVal tableName As String, Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim deleteCmd = "WHEN MATCHED AND {0} THEN DELETE"
        Dim deleteWhereStatement = String.Empty

        If rowFlagColumnSettings IsNot Nothing Then
            If Not String.IsNullOrEmpty(deleteWhereStatement) Then
                deleteWhereStatement += " and "
            End If
            deleteWhereStatement += GetDeleteCondition(rowFlagColumnSettings, rowFlagColumnSettings.DeleteValue)
        End If

        If deleteWhereStatement.Length > 0 Then
            Return String.Format(CultureInfo.InvariantCulture, deleteCmd, deleteWhereStatement)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Builds the MERGE source from the temp table with every mapped column that is not ignored,
    ''' adding the row flag column when it is not mapped. The flag column exists in the temp table
    ''' because GetTableColumnsSql includes it, either as a destination column or as an appended
    ''' one. For example, Id and Name with flag Op give select [Id],[Name],[Op] from the temp table.
    ''' </summary>
    Private Function CreateMergeSelectStatement(ByVal tableName As String, ByVal columnMappings As IEnumerable(Of ColumnMapping), Optional ByVal rowFlagColumnSettings As RowFlagColumnSettings = Nothing) As String
        Dim selectColumnsString As New StringBuilder(100)
        Dim temptableName = GetTempTableName(tableName)
        Dim hasRowFlag As Boolean = False

        For Each currentColumnMapping As ColumnMapping In columnMappings
            If Not currentColumnMapping.DestinationColumn = "<ignore>" Then
                If selectColumnsString.Length > 0 Then
                    selectColumnsString.Append(",")
                End If
                selectColumnsString.AppendFormat("[{0}]", currentColumnMapping.DestinationColumn)

                If rowFlagColumnSettings IsNot Nothing Then
                    If rowFlagColumnSettings.RowFlagColumn = currentColumnMapping.DestinationColumn Then
                        hasRowFlag = True
                    End If
                End If

            End If
        Next

        If Not hasRowFlag AndAlso rowFlagColumnSettings IsNot Nothing Then
            selectColumnsString.AppendFormat(",[{0}]", rowFlagColumnSettings.RowFlagColumn)
        End If

        If selectColumnsString.Length > 0 Then
            Dim mergeSelectCmd = "select {0} from [{1}]"
            Return String.Format(CultureInfo.InvariantCulture, mergeSelectCmd, selectColumnsString.ToString(), GetTableWithoutSchema(temptableName))
        Else
            Return String.Empty
        End If
    End Function

End Class
