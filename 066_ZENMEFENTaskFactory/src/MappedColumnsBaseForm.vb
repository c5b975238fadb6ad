' Supports the editor forms of a data-flow destination that maps input columns onto columns of a
' SQL Server table reached through an ADO.NET connection manager. Helpers fill WinForms combo
' boxes, a checkbox ListView and DevExpress editors with connection managers, tables, destination
' columns and virtual input columns. They read the destination schema by running a query that
' returns no rows, and build ColumnMapping lists by matching input names to destination names.
' GetColumnMappings turns the ListView rows back into mappings, validates duplicates and keys, and
' writes each choice into the input column's DestinationColumn custom property.
' CreateColumnMappingsFromMetadata and RefreshColumnMappingsFromMetadata later rebuild mappings
' from those stored properties. The ListView layout built here (key checkbox, input, destination)
' is the one the reader methods index into.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Common
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Globalization

Public Class MappedColumnsBaseForm

    ''' <summary>
    ''' Holds the destination column name being examined by the DataTable overload of
    ''' LoadDestinationColumnsIntoComboBox, so the predicate CurrentItemIsTheSelectedColumn, handed
    ''' to List.Find, can compare against it. The value is only meaningful while that loop runs.
    ''' </summary>
    Private _currentRepositoryItemValue As String = String.Empty

    ''' <summary>
    ''' Fills the combo with two fixed entries followed by the names of SQL Server ADO.NET
    ''' connection managers, and selects the one whose ID equals selectedConnectionManagerId. With
    ''' no match, or the default empty ID, index 0 (the SelectConnectionManager entry) stays
    ''' selected. GetSelectedConnectionManager recognises the two fixed entries by the same text, so
    ''' their wording must stay in step.
    ''' </summary>
    Protected Sub LoadADOConnectionsList(ByVal comboBox As System.Windows.Forms.ComboBox, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, Optional ByVal selectedConnectionManagerId As String = "")
        ' 0 points to the placeholder entry added first.
        Dim selectedIndex As Integer = 0
        comboBox.Items.Clear()
        comboBox.Items.Add(SelectConnectionManager)
        comboBox.Items.Add("<Create New ADO.net Connection>")
        
        If (Not connections Is Nothing) Then
            Dim e As Microsoft.SqlServer.Dts.Runtime.ConnectionEnumerator = connections.GetEnumerator
            While e.MoveNext
                Dim connection As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = e.Current
                ' Only managers whose creation name carries either SqlClient marker are listed.
                ' GetSqlConnectionFromConnectionManager applies the same test, so a listed manager
                ' passes it there as well.
                If connection.CreationName.Contains("ADO.NET:SQL") OrElse connection.CreationName.Contains("ADO.NET:System.Data.SqlClient") Then
                    ' Items.Add returns the new position, so the first listed connection lands at
                    ' index 2, after the two fixed entries.
                    Dim newItemIndex As Integer = comboBox.Items.Add(connection.Name)
                    If connection.ID = selectedConnectionManagerId Then
                        selectedIndex = newItemIndex
                    End If
                End If
            End While
        End If
        ' Set once after the loop, so the combo shows either the matched manager or the
        ' placeholder.
        comboBox.SelectedIndex = selectedIndex
    End Sub

    Protected Sub LoadEnumIntoComboBox(ByVal comboBox As System.Windows.Forms.ComboBox, ByVal enumType As System.Type)
        ZENMEFEN.TaskFactory.CommonMethods.LoadComboBoxWithEnum(comboBox, enumType)
    End Sub

    ''' <summary>
    ''' Builds the three-column layout that AddColumnToColumnMappingsListView fills and
    ''' GetColumnMappings reads back: column 0 holds the key checkbox, SubItems(1) the input column
    ''' and SubItems(2) the destination. The two name columns each get half the width minus 100. For
    ''' a 600-pixel list view, (600 / 2) - 100 gives 200 each, so the three columns total 500.
    ''' </summary>
    Protected Sub SetupColumnMappingsListView(ByVal lvwColumnMappings As System.Windows.Forms.ListView)
        Dim keyColumn As System.Windows.Forms.ColumnHeader = lvwColumnMappings.Columns.Add("Key", 100)
        Dim fromColumn As System.Windows.Forms.ColumnHeader = lvwColumnMappings.Columns.Add("Input Column", CInt((lvwColumnMappings.Width / 2) - 100))
        lvwColumnMappings.Columns.Add("Destination Column", CInt((lvwColumnMappings.Width / 2) - 100))
        lvwColumnMappings.FullRowSelect = True
        ' Checkboxes mark key columns; item.Checked becomes ColumnMapping.IsKey when the rows are
        ' read back.
        lvwColumnMappings.CheckBoxes = True
        lvwColumnMappings.View = System.Windows.Forms.View.Details
    End Sub

    ''' <summary>
    ''' Get a ConnectionManager from the connection manager selected in the form.
    ''' Returns nothing if 'Create New ADO.net Connection' is selected from the dropdown, or
    ''' if no connection manager can be found with the name provided or
    ''' if the connections collection is nothing.
    ''' </summary>
    ''' <param name="connectionManagerName">The name of the connection manager selected in the dropdown list.</param>
    ''' <param name="connections">The list of connection managers from the package.</param>
    ''' <returns>A ConnectionManager object</returns>
    Protected Function GetSelectedConnectionManager(ByVal connectionManagerName As String, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections) As Microsoft.SqlServer.Dts.Runtime.ConnectionManager
        ' Both fixed entries added by LoadADOConnectionsList resolve to no manager; the comparison
        ' is on exact text.
        If connectionManagerName = "<Create New ADO.net Connection>" _
            OrElse connectionManagerName = SelectConnectionManager Then
            Return Nothing
        Else
            ' An empty name also gives Nothing without touching the collection. Any other name is
            ' looked up through the Connections indexer.
            If connectionManagerName.Length > 0 Then
                Return connections(connectionManagerName)
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing for managers that are not SQL Server ADO.NET ones. A failure to acquire is
    ''' thrown to the caller. The caller owns the returned connection;
    ''' LoadTablesFromConnectionManagerIntoCombobox closes it in its Finally block.
    ''' </summary>
    Protected Function GetSqlConnectionFromConnectionManager(ByVal manager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager) As System.Data.Common.DbConnection
        ' Uses the same two creation-name markers as LoadADOConnectionsList, so every manager
        ' offered in that combo qualifies here.
        If manager.CreationName.Contains("ADO.NET:SQL") OrElse manager.CreationName.Contains("ADO.NET:System.Data.SqlClient") Then
            ' InnerObject is the runtime-wrapper ADO.NET manager. TryCast leaves adoMgr as Nothing
            ' for any other kind, and the call below then fails inside the Try.
            Dim adoMgr As Microsoft.SqlServer.Dts.Runtime.Wrapper.ConnectionManagerAdoNet = TryCast(manager.InnerObject, Microsoft.SqlServer.Dts.Runtime.Wrapper.ConnectionManagerAdoNet)
            Try
                ' Nothing is passed as the transaction argument. The result is cast to the common
                ' DbConnection base, so callers can use GetSchema, commands and State without
                ' knowing the provider.
                Dim sqlConnection As System.Data.Common.DbConnection = TryCast(adoMgr.AcquireConnection(Nothing), System.Data.Common.DbConnection)
                If sqlConnection Is Nothing Then
                    ' An acquired object that is not a DbConnection is reported with the manager
                    ' name. This exception also passes through the Catch below and is rethrown
                    ' unchanged, because its message lacks the code.
                    Throw New Exception(String.Format(CultureInfo.InvariantCulture, "Could not open ADO.NET connection using the {0} connection manager", manager.Name))
                Else
                    Return sqlConnection
                End If
            Catch ex As Exception
                ' Failures whose message carries this code are reworded as a login failure naming
                ' the manager. Every other failure is rethrown as it is.
                If ex.Message.Contains("0x80131904") Then
                    Throw New Exception(String.Format(CultureInfo.InvariantCulture, "Failed to login into connection using the {0} connection manager", manager.Name))
                End If
                ' A bare Throw rethrows the original exception with its stack trace intact.
                Throw
            End Try

        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the schema table of tableName as seen through the manager named
    ''' connectionManagerName. It has one row per column, with fields such as ColumnName,
    ''' IsReadOnly, IsKey and the identity flag that GetIdentityField picks; no data rows are read.
    ''' </summary>
    Protected Function GetDestinationSchemaTable(ByVal tableName As String, ByVal connectionManagerName As String, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections) As System.Data.DataTable


        Dim manager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = GetSelectedConnectionManager(connectionManagerName, connections)
        ' "where 1=0" matches no rows, so the server returns only the shape of the result set.
        Dim sql As String = String.Format(CultureInfo.InvariantCulture, "select * from {0} where 1=0", SharedMethods.FixTableName(tableName))


        Dim connection As DbConnection = GetSqlConnectionFromConnectionManager(manager)
        Try
            Dim command As DbCommand = SharedMethods.GetCommand(manager, sql, connection, 0)
            ' SchemaOnly asks the provider for column metadata without fetching rows, and KeyInfo
            ' adds the key information that fills IsKey.
            Using reader As DbDataReader = command.ExecuteReader(CommandBehavior.KeyInfo Or CommandBehavior.SchemaOnly)
                ' Returning from inside Using disposes the reader first; the Finally then closes
                ' the connection.
                Return reader.GetSchemaTable
            End Using
        Finally
            ' The connection is closed only when it is open, so one the provider left closed is
            ' not touched again.
            If connection IsNot Nothing AndAlso connection.State = ConnectionState.Open Then
                connection.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Copies each external metadata column of an input into an ExternalMetadataColumnCopy,
    ''' carrying type, length, precision, scale and code page. IsReadOnly is always False here, and
    ''' IsKey comes from the column's IsKeyColumn custom property.
    ''' </summary>
    Protected Function GetExternalMetadataCopyFromExternalColumns(ByVal columns As IDTSExternalMetadataColumnCollection100) As List(Of ExternalMetadataColumnCopy)
        Dim columnsList As New List(Of ExternalMetadataColumnCopy)
        For Each column As IDTSExternalMetadataColumn100 In columns
            Dim isKey As Boolean = False
            Try
                ' The property indexer throws when IsKeyColumn is absent. The Catch then leaves
                ' isKey False, as it also does for a value Convert.ToBoolean cannot read.
                isKey = Convert.ToBoolean(column.CustomPropertyCollection("IsKeyColumn").Value)
            Catch ex As Exception
                'may not be a key column
            End Try
            Dim columnCopy As New ExternalMetadataColumnCopy(column.Name, column.DataType, column.Length, column.Precision, column.Scale, column.CodePage, False, isKey)
            columnsList.Add(columnCopy)
        Next
        Return columnsList
    End Function

    ''' <summary>
    ''' Builds the same kind of list as GetExternalMetadataCopyFromExternalColumns, but from the
    ''' live table. The schema is read with a query that returns no rows, then each schema row
    ''' becomes a copy with its SSIS data type and its read-only, key and identity flags.
    ''' </summary>
    Protected Function GetDestinationSchemaTableColumns(ByVal tableName As String, ByVal connectionManagerName As String, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections) As System.Collections.Generic.List(Of ExternalMetadataColumnCopy)
        Dim manager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = GetSelectedConnectionManager(connectionManagerName, connections)
        Dim columnsList As New List(Of ExternalMetadataColumnCopy)

        Dim sql As String = String.Format(CultureInfo.InvariantCulture, "select * from {0} where 1=0", SharedMethods.FixTableName(tableName))

        ' The connection is acquired before the Try, so a failure to acquire goes straight to the
        ' caller without reaching the Finally.
        Dim connection As DbConnection = GetSqlConnectionFromConnectionManager(manager)
        Dim schemaTable As DataTable = Nothing
        Try
            Dim command As DbCommand = SharedMethods.GetCommand(manager, sql, connection, 0)
            Using reader As DbDataReader = command.ExecuteReader(CommandBehavior.KeyInfo Or CommandBehavior.SchemaOnly)
                schemaTable = reader.GetSchemaTable
            End Using
        Finally
            If connection IsNot Nothing AndAlso connection.State = ConnectionState.Open Then
                connection.Close()
            End If
        End Try
        ' Chosen once from the schema table's columns (IsAutoIncrement or IsIdentity) and used for
        ' every row below.
        Dim identityField As String = GetIdentityField(schemaTable)

        If Not (schemaTable Is Nothing) Then
            For Each row As DataRow In schemaTable.Rows
                Dim dataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType = Nothing
                Dim length As Integer = 0
                Dim precision As Integer = 0
                Dim scale As Integer = 0
                Dim codePage As Integer = 0
                Try
                    ' Fills dataType, length, precision, scale and codePage by reference from the
                    ' schema row. It raises UnexpectedColumnTypeException for a column type it
                    ' cannot translate.
                    SharedMethods.GetDtsTypeFromDataRecord(row, False, dataType, length, precision, scale, codePage)
                    Dim columnCopy As New ExternalMetadataColumnCopy(row.Item("ColumnName").ToString, dataType, length, precision, scale, codePage, CType(row.Item("IsReadOnly"), Boolean), CType(row.Item("IsKey"), Boolean))
                    ' Identity is set after construction because the constructor takes no argument
                    ' for it.
                    columnCopy.IsIdentity = Convert.ToBoolean(row.Item(identityField))
                    columnsList.Add(columnCopy)
                Catch ex As ZENMEFEN.TaskFactory.UnexpectedColumnTypeException
                    Dim addNote As String = String.Empty
                    If schemaTable.Columns.Contains("DataTypeName") Then
                        ' The server type name is added to the note only when the provider's
                        ' schema table has a DataTypeName column.
                        addNote = String.Format(System.Globalization.CultureInfo.InvariantCulture, "Server data type: {0}", row.Item("DataTypeName"))
                    End If
                    MessageHandler.ShowMessage(String.Format(CultureInfo.InvariantCulture, "Could not add the column '{0}'. Error was '{1}'. {2}", row.Item("ColumnName").ToString, ex.Message, IIf(String.IsNullOrEmpty(addNote), String.Empty, addNote)), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                End Try
            Next
        End If
        Return columnsList
    End Function

    ''' <summary>
    ''' The restrictions array is catalog, schema, table name and table type, so only the type is
    ''' restricted, to TABLE. The Select repeats that filter and sorts by schema, then name. An
    ''' empty result gives Nothing rather than an empty array, and the caller tests for both.
    ''' </summary>
    Protected Function GetTablesFromDatabase(ByVal SqlConnection As OleDbConnection) As DataRow()

        'Grab the list of tables.
        'This will be returned in order by their schema and name.
        'This statement selects 4 restrictions, specifically we're saying select ONLY the TABLE restriction, everything else should be NULL
        Dim tables As DataRow() = SqlConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"}).Select("table_type='TABLE'", "table_schema, table_name")
        If tables.Length > 0 Then
            Return tables
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Same as the OLE DB overload, but through DbConnection.GetSchema("Tables"), where ordinary
    ''' tables carry the type BASE TABLE, so views drop out. Nothing again stands for no tables.
    ''' </summary>
    Protected Function GetTablesFromDatabase(ByVal SqlConnection As System.Data.Common.DbConnection) As DataRow()

        Dim tables As DataRow() = SqlConnection.GetSchema("Tables").Select("table_type='BASE TABLE'", "table_schema, table_name")
        If tables.Length > 0 Then
            Return tables
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Does nothing when manager is Nothing, and the combo keeps its old items. A failure to acquire
    ''' the connection is thrown; later errors are shown in a message box, not thrown. The
    ''' connection is closed only if it is open.
    ''' </summary>
    Protected Sub LoadTablesFromConnectionManagerIntoCombobox(ByVal manager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal comboBox As System.Windows.Forms.ComboBox, Optional ByVal includeNewTableOption As Boolean = False)
        ' Items are cleared only after the connection has been acquired, so if acquiring throws,
        ' the combo still holds its previous list.
        If manager IsNot Nothing Then
            Dim sqlConnection As System.Data.Common.DbConnection = GetSqlConnectionFromConnectionManager(manager)

            Try
                comboBox.Items.Clear()
                If includeNewTableOption = True Then
                    ' The create-new entry goes first, at index 0, ahead of every table.
                    Dim itemNumber As Integer = comboBox.Items.Add("<Create New Table...>")
                End If
                Dim tables As System.Data.DataRow()

                ' The overload is chosen at run time with TryCast, since the connection comes back
                ' typed as DbConnection. An OLE DB connection takes the OleDbSchemaGuid path;
                ' anything else uses GetSchema.
                Dim theOleDBConnection As System.Data.OleDb.OleDbConnection = TryCast(sqlConnection, System.Data.OleDb.OleDbConnection)
                If Not theOleDBConnection Is Nothing Then
                    'An OLE DB connection has been passed in.
                    tables = GetTablesFromDatabase(theOleDBConnection)
                Else
                    'Not an OLE.DB connection, pull the tables schema.
                    tables = GetTablesFromDatabase(sqlConnection)
                End If

                If Not tables Is Nothing AndAlso tables.Length > 0 Then
                    Dim tableIndex As Integer
                    For tableIndex = 0 To tables.Length - 1
                        Dim row As DataRow = tables(tableIndex)
                        ' Each entry is bracketed as schema and name; for example, schema dbo and
                        ' table Orders give "[dbo].[Orders]".
                        comboBox.Items.Add(String.Format(CultureInfo.InvariantCulture, "[{0}].[{1}]", row.Item("table_schema"), row.Item("table_name")))
                    Next
                End If

            Catch ex As Exception
                ' The full exception text, stack trace included, is shown. The method then returns
                ' normally, keeping whatever items were added before the failure.
                MessageHandler.ShowMessage(String.Format(CultureInfo.InvariantCulture, "Error occurred in LoadTablesFromConnectionManager: {0}", ex.ToString), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Finally
                If sqlConnection IsNot Nothing AndAlso sqlConnection.State = ConnectionState.Open Then
                    sqlConnection.Close()
                End If
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns the virtual input columns of the first input whose SSIS data type appears in
    ''' typeArray, in collection order. No matches give an empty list; a Nothing collection raises
    ''' an exception instead.
    ''' </summary>
    Protected Function GetInputColumnsOfType(ByVal metaData As IDTSComponentMetaData100, ByVal typeArray As List(Of Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType)) As List(Of IDTSVirtualInputColumn100)
        Dim inputCol As IDTSVirtualInputColumnCollection100 = metaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection
        Dim colList As New List(Of IDTSVirtualInputColumn100)
        If Not (inputCol Is Nothing) Then
            For Each theColumn As IDTSVirtualInputColumn100 In inputCol
                If typeArray.Contains(theColumn.DataType) Then colList.Add(theColumn)
            Next
            Return colList
        End If
        Throw New Exception("Could not retrieve the input columns")
    End Function

    ''' <summary>
    ''' Lists the names that occur more than once among the first input's virtual columns, each
    ''' once, in the order their second occurrence is met. For ID, Name, ID, ID the result is just
    ''' ID. The comparison is exact and case-sensitive, as List.Contains is for strings.
    ''' </summary>
    Protected Function GetDuplicateColumnNames(ByVal metaData As IDTSComponentMetaData100) As List(Of String)
        Dim compareList As New List(Of String)
        Dim duplicateList As New List(Of String)
        For Each inputCol As IDTSVirtualInputColumn100 In metaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection
            If compareList.Contains(inputCol.Name) Then
                If Not duplicateList.Contains(inputCol.Name) Then
                    duplicateList.Add(inputCol.Name)
                End If
            End If
            compareList.Add(inputCol.Name)
        Next
        Return duplicateList
    End Function

    ''' <summary>
    ''' Builds an empty DataTable whose columns mirror the first input's virtual columns; the
    ''' mapping and clean-up methods here read only its column names. A name shared by several
    ''' inputs is prefixed with its upstream component, so two ID columns from Source1 and Source2
    ''' become Source1.ID and Source2.ID, giving distinct names.
    ''' </summary>
    Protected Function GetInputSchemaTable(ByVal metaData As IDTSComponentMetaData100) As DataTable
        Dim duplicateColumnNames As List(Of String) = GetDuplicateColumnNames(metaData)
        Dim inputCol As IDTSVirtualInputColumnCollection100 = metaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection

        If Not (inputCol Is Nothing) Then
            Dim dtSchema As New DataTable
            For Each theColumn As IDTSVirtualInputColumn100 In inputCol
                Dim dc As DataColumn
                If Not duplicateColumnNames.Contains(theColumn.Name) Then
                    ' The column type is the type of the DataType enum value itself, the same for
                    ' every column.
                    dc = New DataColumn(theColumn.Name, theColumn.DataType.GetType())
                Else
                    dc = New DataColumn(String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}.{1}", theColumn.UpstreamComponentName, theColumn.Name), theColumn.DataType.GetType())
                End If
                dtSchema.Columns.Add(dc)
            Next
            Return dtSchema
        End If
        Throw New Exception("Could not retrieve the input columns")
    End Function

    ''' <summary>
    ''' Builds one mapping per destination column, pairing it with a virtual input column of the
    ''' same name regardless of case; for example, destination CustomerId pairs with input
    ''' customerid. A match on a writable column records the input's lineage ID, name and the
    ''' destination's IsKey. No match, or a read-only destination, gives an "&lt;ignore&gt;" input
    ''' with an empty ID and no key.
    ''' </summary>
    Protected Function GetColumnMappingsFromMetaDataTables(ByVal metaData As IDTSComponentMetaData100, ByVal inputMetaData As DataTable, ByVal destinationMetaData As List(Of ExternalMetadataColumnCopy)) As List(Of ColumnMapping)
        Dim columnMappingList As New List(Of ColumnMapping)
        'Get the actual input columns from the component:  use this to get the lineage id
        Dim inputColumns As ILookup(Of String, IDTSVirtualInputColumn100) = metaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection.OfType(Of IDTSVirtualInputColumn100).ToLookup(Function(x As IDTSVirtualInputColumn100) x.Name.ToLower, Function(x) x)

        For Each column As ExternalMetadataColumnCopy In destinationMetaData
            ' The lookup returns an empty sequence for an absent key instead of throwing, so Count
            ' guards the first-element read. When several inputs share the name, the first in
            ' collection order wins.
            Dim colCount As IEnumerable(Of IDTSVirtualInputColumn100) = inputColumns(column.Name.ToLower)
            Dim metaDataColumn As IDTSVirtualInputColumn100 = Nothing
            If colCount.Count > 0 Then
                metaDataColumn = colCount(0)
            End If

            If Not metaDataColumn Is Nothing AndAlso Not column.IsReadOnly Then
                Dim tColumnMapping As New ColumnMapping
                tColumnMapping.InputColumnID = Convert.ToString(metaDataColumn.LineageID)
                tColumnMapping.InputColumn = metaDataColumn.Name
                tColumnMapping.DestinationColumn = column.Name
                tColumnMapping.IsKey = Convert.ToBoolean(column.IsKey)
                columnMappingList.Add(tColumnMapping)
            Else
                Dim tColumnMapping As New ColumnMapping
                tColumnMapping.InputColumnID = ""
                tColumnMapping.InputColumn = "<ignore>"
                tColumnMapping.DestinationColumn = column.Name
                tColumnMapping.IsKey = False
                columnMappingList.Add(tColumnMapping)
            End If
        Next
        Return columnMappingList
    End Function
    ''' <summary>
    ''' Works the opposite way from the lookup overload: one mapping per input column, found in the
    ''' destination schema table by ColumnName. The input is mapped when that row exists and is
    ''' writable, or exists and is an identity column; otherwise the destination is
    ''' "&lt;ignore&gt;".
    ''' </summary>
    Protected Function GetColumnMappingsFromMetaDataTables(ByVal inputMetaData As DataTable, ByVal destinationMetaData As DataTable) As List(Of ColumnMapping)
        Dim columnMappingList As New List(Of ColumnMapping)
        For counter As Integer = 0 To inputMetaData.Columns.Count - 1
            ' Single quotes are doubled for the filter expression, so a column named O'Brien is
            ' searched for as 'O''Brien'.
            Dim row As DataRow() = destinationMetaData.Select("ColumnName = '" & inputMetaData.Columns(counter).ColumnName.Replace("'", "''") & "'")
            Dim identityField As String = GetIdentityField(destinationMetaData)
            ' AndAlso binds tighter than OrElse, so this reads as (found and not read-only) or
            ' (found and identity). Both arms check row.Length > 0 before row(0) is touched.
            If row.Length > 0 AndAlso Convert.ToBoolean(row(0).Item("IsReadOnly")) = False OrElse (row.Length > 0 AndAlso Convert.ToBoolean(row(0).Item(identityField))) Then
                Dim columnMapping As New ColumnMapping
                columnMapping.InputColumn = inputMetaData.Columns(counter).ColumnName
                columnMapping.DestinationColumn = row(0).Item("ColumnName").ToString
                columnMapping.IsKey = Convert.ToBoolean(row(0).Item("IsKey"))
                columnMappingList.Add(columnMapping)
            Else
                Dim columnMapping As New ColumnMapping
                columnMapping.InputColumn = inputMetaData.Columns(counter).ColumnName
                columnMapping.DestinationColumn = "<ignore>"
                columnMapping.IsKey = False
                columnMappingList.Add(columnMapping)
            End If
        Next
        Return columnMappingList
    End Function

    ''' <summary>
    ''' Applies the same rule as the DataTable overload, but against ExternalMetadataColumnCopy
    ''' items, matching Name case-sensitively and taking the first match.
    ''' </summary>
    Protected Function GetColumnMappingsFromMetaDataTables(ByVal inputMetaData As DataTable, ByVal destinationMetaData As List(Of ExternalMetadataColumnCopy)) As List(Of ColumnMapping)
        Dim columnMappingList As New List(Of ColumnMapping)
        For counter As Integer = 0 To inputMetaData.Columns.Count - 1
            ' Copies of the parameter and the loop variable are used in the query, so the lambda
            ' does not capture the iteration variable itself.
            Dim _inputMetaData As DataTable = inputMetaData
            Dim _counter As Integer = counter
            Dim column As ExternalMetadataColumnCopy = (From col As ExternalMetadataColumnCopy In destinationMetaData
                                                       Where col.Name = _inputMetaData.Columns(_counter).ColumnName
                                                       Select col).FirstOrDefault
            ' An identity column is mapped even when it is read-only, matching the identity test
            ' in the DataTable overload.
            If (Not column Is Nothing AndAlso column.IsReadOnly = False) OrElse (Not column Is Nothing AndAlso column.IsIdentity = True) Then
                Dim columnMapping As New ColumnMapping
                columnMapping.InputColumn = inputMetaData.Columns(counter).ColumnName
                columnMapping.DestinationColumn = column.Name
                columnMapping.IsKey = column.IsKey
                columnMappingList.Add(columnMapping)
            Else
                Dim columnMapping As New ColumnMapping
                columnMapping.InputColumn = inputMetaData.Columns(counter).ColumnName
                columnMapping.DestinationColumn = "<ignore>"
                columnMapping.IsKey = False
                columnMappingList.Add(columnMapping)
            End If
        Next
        Return columnMappingList
    End Function

    ''' <summary>
    ''' Returns the schema rows whose identity flag (IsAutoIncrement or IsIdentity, as
    ''' GetIdentityField decides) equals 1 in the filter. GetColumnMappings passes the result to
    ''' IsDestinationColumnIdentity.
    ''' </summary>
    Protected Function GetIdentityColumnsFromSchema(ByVal destinationMetaDataTable As System.Data.DataTable) As DataRow()

        Dim identityField As String = GetIdentityField(destinationMetaDataTable)
        Return destinationMetaDataTable.Select(String.Format(CultureInfo.InvariantCulture, "{0}=1", identityField))

    End Function


    ''' <summary>
    ''' Returns true if the given column name in the values table is an identity in SQL
    ''' </summary>
    ''' <param name="identityRows">Data rows from the values table with IDENTITY column info</param>
    ''' <param name="columnName">Name of the column to check identity status for</param>
    ''' <returns>True if columnName is identity in identityRows. False otherwise.</returns>
    Protected Function IsDestinationColumnIdentity(ByVal identityRows As DataRow(), ByVal columnName As String) As Boolean
        ' Nothing is treated like an empty array.
        If identityRows Is Nothing Then
            Return False
        End If
        For Each row As DataRow In identityRows
            ' The ColumnName comparison is exact and case-sensitive.
            If row.Item("ColumnName").ToString = columnName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Stores the chosen destination in the input column's DestinationColumn custom property, which
    ''' CreateColumnMappingsFromMetadata reads back later.
    ''' </summary>
    Protected Sub AddOrUpdateMappingProperty(ByVal destinationColumnName As String, ByVal inputColumn As IDTSInputColumn100)
        AddOrUpdateColumnProperty(destinationColumnName, inputColumn, "DestinationColumn", "Mapped Column for Destination")
    End Sub

    ''' <summary>
    ''' Adds or updates a custom property. The collection indexer throws for an unknown name, and
    ''' that exception is the signal to create the property with the given name and description. The
    ''' value is set in both cases, so a repeated call simply overwrites it.
    ''' </summary>
    Protected Sub AddOrUpdateColumnProperty(ByVal propertyValue As Object, ByVal inputColumn As IDTSInputColumn100, ByVal propertyName As String, ByVal description As String)
        Dim prop As IDTSCustomProperty100
        Try
            prop = inputColumn.CustomPropertyCollection(propertyName)
        Catch ex As Exception
            prop = inputColumn.CustomPropertyCollection.New
            prop.Name = propertyName
            prop.Description = description
        End Try
        prop.Value = propertyValue
    End Sub

    Protected Sub RemoveMappingPropertyIfExists(ByVal inputColumn As IDTSInputColumn100)
        Try
            ' The property is found by name and removed by its ID. When it is absent, the lookup
            ' throws and the Catch turns the call into a no-op.
            inputColumn.CustomPropertyCollection.RemoveObjectByID(inputColumn.CustomPropertyCollection("DestinationColumn").ID)
        Catch ex As Exception
            'the property may not exist
        End Try
    End Sub

    ''' <summary>
    ''' External columns that don't have any relationship with an input column should be removed.  
    ''' This is for the destination only and is all the input columns have been reset.
    ''' </summary>
    ''' <param name="input"></param>
    Protected Sub RemoveExternalColumnsNotInUse(ByVal input As IDTSInput100)
        ' Each external column is checked against every input column's ExternalMetadataColumnID,
        ' and those that no input column points to are removed. Any exception is swallowed,
        ' keeping whatever removals already happened.
        Try
            ' IDs are gathered first and removed in a second loop, so the collection is not
            ' changed while it is being enumerated.
            Dim removeColumnIDs As New List(Of Integer)
            For Each extColumn As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                Dim columnInUse As Boolean = False
                For Each inputColumn As IDTSInputColumn100 In input.InputColumnCollection
                    If inputColumn.ExternalMetadataColumnID = extColumn.ID Then
                        columnInUse = True
                        Exit For
                    End If
                Next
                If Not columnInUse Then
                    removeColumnIDs.Add(extColumn.ID)
                End If
            Next
            For Each id As Integer In removeColumnIDs
                input.ExternalMetadataColumnCollection.RemoveObjectByID(id)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Remove mapped columns that don't exist in the dataflow source anymore
    ''' </summary>
    ''' <param name="columnMappings">List of mappings</param>
    ''' <param name="inputMetaDataTable">Input schema</param>
    Protected Sub CheckAndRemoveColumnMappings(ByVal columnMappings As List(Of ColumnMapping), ByVal inputMetaDataTable As System.Data.DataTable)

        ' Works in place on the caller's list, and a Nothing list leaves everything unchanged. For
        ' mappings A and B and input columns B and C, C is appended as "<ignore>" and A is
        ' removed, leaving B, then C.
        If Not columnMappings Is Nothing Then

            'Make sure the new columns that aren't in the mapping get added in (ignored)
            For Each column As DataColumn In inputMetaDataTable.Columns
                'does this column exist in the mapping list?
                If Not DoesInputColumnExistInColumnMappings(columnMappings, column.ColumnName) Then
                    'this is the one.  Set it to ignore for now
                    Dim columnMapping As New ColumnMapping
                    columnMapping.InputColumn = column.ColumnName
                    columnMapping.DestinationColumn = "<ignore>"
                    ' New entries go at the end of the list, with IsKey left at its default.
                    columnMappings.Add(columnMapping)
                End If
            Next

            'Now make sure any mapped columns that don't exist anymore get removed
            Dim itemsToRemove As New List(Of ColumnMapping)
            ' Removals are collected here and applied after the loop, since removing inside an
            ' index loop would shift later entries and skip some.
            For columnIndex As Integer = 0 To columnMappings.Count - 1
                If Not inputMetaDataTable.Columns.Contains(columnMappings(columnIndex).InputColumn) Then
                    'not found in columns, so remove it
                    itemsToRemove.Add(columnMappings(columnIndex))
                End If
            Next

            For Each mapping As ColumnMapping In itemsToRemove
                columnMappings.Remove(mapping)
            Next

        End If

    End Sub

    ''' <summary>
    ''' A linear, case-sensitive search on InputColumn.
    ''' </summary>
    Protected Function DoesInputColumnExistInColumnMappings(ByVal columnMappings As List(Of ColumnMapping), ByVal column As String) As Boolean
        For Each mapping As ColumnMapping In columnMappings
            If column = mapping.InputColumn Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Adds one row in the layout set up by SetupColumnMappingsListView: empty text under Key with
    ''' the checkbox set from isKey, then the input and destination names as SubItems(1) and
    ''' SubItems(2).
    ''' </summary>
    Protected Sub AddColumnToColumnMappingsListView(ByVal lvwColumnMappings As System.Windows.Forms.ListView, ByVal inputColumn As String, ByVal destinationColumn As String, ByVal isKey As Boolean)
        Dim newMapping As ListViewItem = lvwColumnMappings.Items.Add(String.Empty)
        newMapping.Checked = isKey
        ' The ListViewSubItem constructor only sets the owner; the sub-item becomes part of the
        ' row when it is added to SubItems.
        Dim subItem As New ListViewItem.ListViewSubItem(newMapping, inputColumn)
        Dim newSubItem As ListViewItem.ListViewSubItem = newMapping.SubItems.Add(subItem)
        subItem = New ListViewItem.ListViewSubItem(newMapping, destinationColumn)
        newSubItem = newMapping.SubItems.Add(subItem)
    End Sub

    ''' <summary>
    ''' Makes a query return no rows, so only its shape is read, as the schema readers above do.
    ''' "select * from T where x=1" becomes "select * from T where x=1 and 1=0", and "select * from
    ''' T" becomes "select * from T where 1=0". The test looks for the lowercase word with a space
    ''' on each side.
    ''' </summary>
    Protected Function CreateSqlStatementFromQueryText(ByVal query As String) As String
        If query.Contains(" where ") Then
            Return query & " and 1=0"
        Else
            Return query & " where 1=0"
        End If
    End Function

    ''' <summary>
    ''' Fills a WinForms combo from a schema table, with "&lt;ignore&gt;" first when addIgnoreItem
    ''' is True. When includeReadOnlyColumns is False, a read-only column is skipped unless its
    ''' identity field is set, so identity columns stay selectable.
    ''' </summary>
    Protected Sub LoadDestinationColumnsIntoComboBox(ByVal comboBox As System.Windows.Forms.ComboBox, ByVal destinationMetaData As DataTable, Optional ByVal addIgnoreItem As Boolean = True, _
                                                     Optional ByVal includeReadOnlyColumns As Boolean = True)
        comboBox.Items.Clear()
        If addIgnoreItem = True Then
            Dim item As Integer = comboBox.Items.Add("<ignore>")
        End If
        Dim identityField As String = GetIdentityField(destinationMetaData)
        For Each row As DataRow In destinationMetaData.Rows
            'If include read-only, then just add it.
            If Not includeReadOnlyColumns Then
                'If not includeReadOnlyColumns then only add it if it's not readonly.
                'If it's readonly, only add it if it is an auto-increment/identity
                If Convert.ToBoolean(row.Item("IsReadOnly")) And Not Convert.ToBoolean(row.Item(identityField)) Then Continue For
            End If
            comboBox.Items.Add(row.Item("ColumnName").ToString)
        Next
    End Sub

    ''' <summary>
    ''' Applies the same filter as the DataTable version, using the IsReadOnly and IsIdentity flags
    ''' of each copy.
    ''' </summary>
    Protected Sub LoadDestinationColumnsIntoComboBox(ByVal comboBox As System.Windows.Forms.ComboBox, ByVal destinationMetaData As List(Of ExternalMetadataColumnCopy), Optional ByVal addIgnoreItem As Boolean = True, _
                                                     Optional ByVal includeReadOnlyColumns As Boolean = True)
        comboBox.Items.Clear()
        If addIgnoreItem = True Then
            Dim item As Integer = comboBox.Items.Add("<ignore>")
        End If
        For Each column As ExternalMetadataColumnCopy In destinationMetaData
            'If include read-only, then just add it.
            If Not includeReadOnlyColumns Then
                'If not includeReadOnlyColumns then only add it if it's not readonly.
                'If it's readonly, only add it if it is an auto-increment/identity
                If column.IsReadOnly And Not column.IsIdentity Then Continue For
            End If
            comboBox.Items.Add(column.Name)
        Next
    End Sub

    ''' <summary>
    ''' SqlClient schema tables expose IsAutoIncrement; a table without that column is assumed to
    ''' carry IsIdentity instead. Every identity check in this class reads the flag through the name
    ''' returned here.
    ''' </summary>
    Private Function GetIdentityField(ByVal destinationMetaDataTable As DataTable) As String
        Const defaultValue As String = "IsIdentity"
        If destinationMetaDataTable.Columns.Contains("IsAutoIncrement") Then
            Return "IsAutoIncrement"
        Else
            Return defaultValue
        End If
    End Function

    ''' <summary>
    ''' DevExpress repository version that can also hide destinations already in use. When
    ''' mappedColumns is given, a column is added only if no mapping names it as DestinationColumn,
    ''' so each destination is offered once. With mappedColumns as Nothing, every column that passes
    ''' the read-only filter is listed.
    ''' </summary>
    Protected Sub LoadDestinationColumnsIntoComboBox(ByVal comboBox As RepositoryItemComboBox, ByVal destinationMetaData As List(Of ExternalMetadataColumnCopy), Optional ByVal addIgnoreItem As Boolean = True, _
                                                        Optional ByVal includeReadOnlyColumns As Boolean = True, Optional ByVal mappedColumns As List(Of ColumnMapping) = Nothing)
        comboBox.Items.Clear()
        If addIgnoreItem = True Then
            Dim item As Integer = comboBox.Items.Add("<ignore>")
        End If
        For Each column As ExternalMetadataColumnCopy In destinationMetaData
            ' The field is set as in the DataTable overload; the query below compares column.Name
            ' directly, so the field does not affect the result here.
            _currentRepositoryItemValue = column.Name
            'If include read-only, then just add it.
            If Not includeReadOnlyColumns Then
                'If not includeReadOnlyColumns then only add it if it's not readonly.
                'If it's readonly, only add it if it is an auto-increment/identity
                If column.IsReadOnly And Not column.IsIdentity Then Continue For
            End If
            If Not mappedColumns Is Nothing Then
                Dim result = (From r As ColumnMapping In mappedColumns Where r.DestinationColumn = column.Name Select r).FirstOrDefault()
                If result Is Nothing Then
                    Dim item As Integer = comboBox.Items.Add(column.Name)
                End If
            Else
                comboBox.Items.Add(column.Name)
            End If

        Next
    End Sub

    ''' <summary>
    ''' DataTable counterpart of the repository overload, with the same read-only and identity
    ''' filter and the same exclusion of destinations already named in mappedColumns.
    ''' </summary>
    Protected Sub LoadDestinationColumnsIntoComboBox(ByVal comboBox As RepositoryItemComboBox, ByVal destinationMetaData As DataTable, Optional ByVal addIgnoreItem As Boolean = True, _
                                                   Optional ByVal includeReadOnlyColumns As Boolean = True, Optional ByVal mappedColumns As List(Of ColumnMapping) = Nothing)
        comboBox.Items.Clear()
        If addIgnoreItem = True Then
            Dim item As Integer = comboBox.Items.Add("<ignore>")
        End If
        Dim identityField As String = GetIdentityField(destinationMetaData)
        For Each row As DataRow In destinationMetaData.Rows
            'Is the current column
            _currentRepositoryItemValue = row.Item("ColumnName").ToString

            'If include read-only, then just add it.
            'If not includeReadOnlyColumns then only add it if it's not readonly.
            'If it's readonly, only add it if it is an auto-increment/identity
            If Not includeReadOnlyColumns AndAlso (Convert.ToBoolean(row.Item("IsReadOnly")) And Not Convert.ToBoolean(row.Item(identityField))) Then
                Continue For
            End If

            If Not mappedColumns Is Nothing Then
                ' List.Find takes a predicate with a single parameter, so the current name is
                ' handed over through _currentRepositoryItemValue, which is set at the top of each
                ' pass.
                Dim result = mappedColumns.Find(AddressOf CurrentItemIsTheSelectedColumn)
                If result Is Nothing Then
                    Dim item As Integer = comboBox.Items.Add(row.Item("ColumnName").ToString)
                End If
            Else
                comboBox.Items.Add(row.Item("ColumnName").ToString)
            End If
        Next

    End Sub

    ''' <summary>
    ''' The match is exact and case-sensitive, and only meaningful while the loop above has set the
    ''' field.
    ''' </summary>
    Private Function CurrentItemIsTheSelectedColumn(ByVal item As ColumnMapping) As Boolean
        Return (_currentRepositoryItemValue = item.DestinationColumn)
    End Function

    ''' <summary>
    ''' Reads the ListView rows into mappings, keeping only rows whose destination is not
    ''' "&lt;ignore&gt;" and whose key box is unchecked. Destinations are compared upper-cased, so
    ''' Name and NAME count as the same column and raise the duplicate exception. An empty list view
    ''' and a result with no kept rows both throw, with messages meant for the user.
    ''' </summary>
    Protected Function GetCurrentColumnMappings(ByVal metaData As IDTSComponentMetaData100, ByVal lvwColumnMappings As System.Windows.Forms.ListView, ByVal destinationMetaDataTAble As DataTable) As List(Of ColumnMapping)
        Dim columnMappingList As New List(Of ColumnMapping)

        Dim mappingsExist As New ArrayList 'Check for duplicate mappings

        If lvwColumnMappings.Items.Count > 0 Then
            For Each item As ListViewItem In lvwColumnMappings.Items
                Dim destinationColumn As String = item.SubItems(2).Text
                ' Only destinations of kept rows enter mappingsExist, so "<ignore>" rows and key
                ' rows never trigger the duplicate message.
                If Not mappingsExist.Contains(destinationColumn.ToUpper) Then
                    Dim columnMapping As New ColumnMapping
                    columnMapping.InputColumn = item.SubItems(1).Text
                    columnMapping.DestinationColumn = destinationColumn
                    columnMapping.IsKey = item.Checked

                    If Not destinationColumn = "<ignore>" AndAlso Not columnMapping.IsKey Then
                        columnMappingList.Add(columnMapping) 'if set to ignore, no need to save
                        mappingsExist.Add(destinationColumn.ToUpper)
                    End If
                Else
                    Throw New Exception(String.Format(CultureInfo.InvariantCulture, "The destination column '{0}' is mapped more than once. An destination column can only be mapped to one input column.", destinationColumn))
                End If
            Next
            If columnMappingList.Count > 0 Then
                Return columnMappingList
            Else
                Throw New Exception("You must map at least one column in the Column Mappings section (not including primary key).")
            End If
        Else
            Throw New Exception("The mappings need to be set before saving. Please click the Mappings tab.")
        End If

    End Function

    ''' <summary>
    ''' Runs GetColumnMappings with isUsingUpdate at its default of True, so a key is required, then
    ''' serialises the result with SharedMethods.ConvertMappingsIntoXML. Validation failures arrive
    ''' as exceptions before any XML is made. The input-column property changes made by that call
    ''' remain even when it throws.
    ''' </summary>
    Protected Function GetColumnMappingsXMLToSave(ByVal metaData As IDTSComponentMetaData100, ByVal lvwColumnMappings As System.Windows.Forms.ListView, ByVal destinationMetaDataTAble As DataTable) As String
        Dim xml As String
        Dim mappings As List(Of ColumnMapping) = GetColumnMappings(metaData, lvwColumnMappings, destinationMetaDataTAble)
        xml = SharedMethods.ConvertMappingsIntoXML(mappings)
        Return xml
    End Function

    ''' <summary>
    ''' Removes every custom property from each input column of the first input, not only
    ''' DestinationColumn.
    ''' </summary>
    Protected Sub RemovePropertiesFromInputColumns(ByVal metaData As IDTSComponentMetaData100)

        For Each inputColumns As IDTSInputColumn100 In metaData.InputCollection(0).InputColumnCollection
            inputColumns.CustomPropertyCollection.RemoveAll()
        Next

    End Sub

    ''' <summary>
    ''' Reads every ListView row into a mapping, "&lt;ignore&gt;" rows included, and records each
    ''' choice on the matching input column. A real destination is stored with
    ''' AddOrUpdateMappingProperty; an "&lt;ignore&gt;" one has its property removed. Each of these
    ''' throws: duplicate destinations (case-insensitive), a key row set to "&lt;ignore&gt;", no key
    ''' when isUsingUpdate is True, and no real destination at all. Properties written before a
    ''' later row throws stay written.
    ''' </summary>
    Protected Function GetColumnMappings(ByVal metaData As IDTSComponentMetaData100, ByVal lvwColumnMappings As System.Windows.Forms.ListView, ByVal destinationMetaDataTAble As DataTable, Optional ByVal isUsingUpdate As Boolean = True) As List(Of ColumnMapping)
        Dim columnMappingList As New List(Of ColumnMapping)

        Dim mappingsExist As New ArrayList 'Check for duplicate mappings
        Dim hasKey As Boolean = False

        If lvwColumnMappings.Items.Count > 0 Then

            ' Identity rows are looked up once here and reused for every row's
            ' IsDestinationIdentity.
            Dim rows As DataRow() = GetIdentityColumnsFromSchema(destinationMetaDataTAble)

            For Each item As ListViewItem In lvwColumnMappings.Items
                Dim destinationColumn As String = item.SubItems(2).Text
                If Not mappingsExist.Contains(destinationColumn.ToUpper) Then
                    Dim columnMapping As New ColumnMapping
                    columnMapping.InputColumn = item.SubItems(1).Text
                    columnMapping.DestinationColumn = destinationColumn
                    columnMapping.IsKey = item.Checked
                    columnMapping.IsDestinationIdentity = IsDestinationColumnIdentity(rows, destinationColumn)
                    columnMappingList.Add(columnMapping)

                    ' Only real destinations enter mappingsExist, so several "<ignore>" rows are
                    ' allowed and the count below measures real mappings only.
                    If Not destinationColumn = "<ignore>" Then
                        AddOrUpdateMappingProperty(columnMapping.DestinationColumn, SharedMethods.GetInputColumnByName(metaData, columnMapping.InputColumn))
                        mappingsExist.Add(destinationColumn.ToUpper)
                        If columnMapping.IsKey = True Then
                            hasKey = True
                        End If
                    Else
                        If columnMapping.IsKey Then
                            ' A key must point at a real destination column. This check runs
                            ' before that row's property is removed, so the property stays in
                            ' place when it fails.
                            Throw New Exception("The selected key column '" & columnMapping.InputColumn & "' cannot have its destination set to <ignore>")
                        End If
                        'This needs to remove the property so it can be removed from the ComboBox
                        RemoveMappingPropertyIfExists(SharedMethods.GetInputColumnByName(metaData, columnMapping.InputColumn))
                    End If
                Else
                    Throw New Exception(String.Format(CultureInfo.InvariantCulture, "The destination column '{0}' is mapped more than once. An destination column can only be mapped to one input column.", destinationColumn))
                End If
            Next

            If Not hasKey And isUsingUpdate Then
                Throw New Exception("The mappings do not have a key selected for the destination table. A key must be selected.")
            End If

            ' This counts real destinations, so a list holding only "<ignore>" rows fails here
            ' even though columnMappingList is not empty.
            If mappingsExist.Count > 0 Then
                Return columnMappingList
            Else
                Throw New Exception("You must map at least one column before saving.")
            End If
        Else
            Throw New Exception("The mappings need to be set before saving. Please click the Mappings tab.")
        End If

    End Function


    ''' <summary>
    ''' Create the list of column mappings from the values already saved in the metadata
    ''' </summary>
    ''' <param name="metaData">The metadata the form is working with</param>
    ''' <returns>A list of mappings represented in the metadata, but with none of the newer columns from the input source included</returns>
    Protected Function CreateColumnMappingsFromMetadata(ByVal metaData As IDTSComponentMetaData100) As List(Of ColumnMapping)
        Dim mappings As New List(Of ColumnMapping)
        Dim inputCol As ILookup(Of Integer, IDTSInputColumn100)
        Try
            ' Input columns are indexed by the external column they point to, so each external
            ' column finds its input with one lookup. An ID that no input points to gives an empty
            ' sequence.
            inputCol = metaData.InputCollection(0).InputColumnCollection _
                .OfType(Of IDTSInputColumn100).ToLookup(Function(x As IDTSInputColumn100) x.ExternalMetadataColumnID, Function(x) x)
            For Each ec As IDTSExternalMetadataColumn100 In metaData.InputCollection(0).ExternalMetadataColumnCollection
                Dim icc As IEnumerable(Of IDTSInputColumn100) = inputCol(ec.ID)
                Dim inputColumn As IDTSInputColumn100 = Nothing
                If icc.Count > 0 Then
                    inputColumn = icc(0)
                End If
                Dim newMapping As New ColumnMapping
                If Not inputColumn Is Nothing Then
                    newMapping.InputColumn = inputColumn.Name
                    newMapping.InputColumnID = inputColumn.LineageID.ToString
                    ' Missing properties fall back to the defaults passed here: "<ignore>" for the
                    ' destination and False for identity and key.
                    newMapping.DestinationColumn = SharedMethods.GetCustomPropertyValueInCollection(inputColumn.CustomPropertyCollection, "DestinationColumn", "<ignore>").ToString
                    newMapping.IsDestinationIdentity = CType(SharedMethods.GetCustomPropertyValueInCollection(inputColumn.CustomPropertyCollection, "IsIdentityColumn", False), Boolean)
                    newMapping.IsKey = CType(SharedMethods.GetCustomPropertyValueInCollection(inputColumn.CustomPropertyCollection, "IsKeyColumn", False), Boolean)
                Else
                    ' An external column with no input keeps its own name as the destination, with
                    ' an empty input name and ID and both flags at their defaults.
                    newMapping.InputColumn = ""
                    newMapping.InputColumnID = ""
                    newMapping.DestinationColumn = ec.Name
                End If
                mappings.Add(newMapping)
            Next
        Catch ex As Exception

        End Try
        ' Any exception ends the loop quietly and keeps the mappings built so far. An empty result
        ' is returned as Nothing, so callers must test for Nothing rather than a zero Count.
        If mappings.Count = 0 Then
            Return Nothing
        Else
            Return mappings
        End If
    End Function

    ''' <summary>
    ''' Create a list of new mappings from the input source, but honor values from the metadata where possible
    ''' </summary>
    ''' <param name="metaData">The metadata the form is working with</param>
    ''' <param name="currentMappings">The current mappings represented in the metadata for this form</param>
    ''' <param name="destinationMetaData">Metadata from the destination table</param>
    ''' <returns>A list of mappings that reflects the current state of the metadata, with newly discovered input columns appropriately in place</returns>
    Protected Function RefreshColumnMappingsFromMetadata(ByVal metaData As IDTSComponentMetaData100, ByVal currentMappings As List(Of ColumnMapping), ByVal destinationMetaData As List(Of ExternalMetadataColumnCopy)) As List(Of ColumnMapping)
        Dim mappings As New List(Of ColumnMapping)
        Try
            'Get the actual input columns from the component:  use this to get the lineage id
            Dim inputColumns As ILookup(Of String, IDTSVirtualInputColumn100) = metaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection.OfType(Of IDTSVirtualInputColumn100).ToLookup(Function(x As IDTSVirtualInputColumn100) x.Name, Function(x) x)

            For Each column As ExternalMetadataColumnCopy In destinationMetaData
                ' Unlike the lookup-based GetColumnMappingsFromMetaDataTables overload, these
                ' names are used as they are, so matching is case-sensitive. An absent name gives
                ' an empty sequence.
                Dim colCount As IEnumerable(Of IDTSVirtualInputColumn100) = inputColumns(column.Name)
                Dim metaDataColumn As IDTSVirtualInputColumn100 = Nothing
                If colCount.Count > 0 Then
                    metaDataColumn = colCount(0)
                End If

                Dim columnMapping As New ColumnMapping
                'Build the initial set of column mappings.
                If Not metaDataColumn Is Nothing AndAlso Not column.IsReadOnly Then
                    ' Follows the same rule as that overload: a writable destination with a
                    ' same-named input is paired with it; otherwise the input is "<ignore>".
                    columnMapping = New ColumnMapping
                    columnMapping.InputColumnID = Convert.ToString(metaDataColumn.LineageID)
                    columnMapping.InputColumn = metaDataColumn.Name
                    columnMapping.DestinationColumn = column.Name
                    columnMapping.IsKey = Convert.ToBoolean(column.IsKey)
                Else
                    columnMapping = New ColumnMapping
                    columnMapping.InputColumnID = ""
                    columnMapping.InputColumn = "<ignore>"
                    columnMapping.DestinationColumn = column.Name
                    columnMapping.IsKey = False
                End If

                'Add the intial column mapping.
                mappings.Add(columnMapping)
            Next
            'With the initial column mappings created above, we need to update the column mappings with any from the metadata
            'The metadata is the source of truth.
            For Each map As ColumnMapping In mappings
                ' A stored mapping for the same destination overrides the input, lineage ID,
                ' identity and key, so a saved choice survives even when the name match would
                ' differ. Destinations with no stored mapping keep their name-based values. If
                ' currentMappings is Nothing, this call throws and the Catch returns the
                ' name-based list.
                Dim m As ColumnMapping = currentMappings.FirstOrDefault(Function(x As ColumnMapping) x.DestinationColumn = map.DestinationColumn)
                If Not m Is Nothing Then
                    map.InputColumn = m.InputColumn
                    map.InputColumnID = m.InputColumnID
                    map.IsDestinationIdentity = m.IsDestinationIdentity
                    map.IsKey = m.IsKey
                End If
            Next
        Catch ex As Exception

        End Try
        ' Uses the same convention as CreateColumnMappingsFromMetadata: an empty result comes back
        ' as Nothing.
        If mappings.Count = 0 Then
            Return Nothing
        Else
            Return mappings
        End If
    End Function

    ''' <summary>
    ''' Collects the input columns marked for update matching. A column is taken when its
    ''' UseAsUpdateMatchColumn property holds a non-empty string. Its destination comes from
    ''' UpdateMethodDestinationColumn when that is non-empty, and otherwise stays at the
    ''' ColumnMapping default. Exceptions are swallowed, and an empty result is Nothing.
    ''' </summary>
    Protected Function CreateUpdateMappingsFromMetadata(ByVal metaData As IDTSComponentMetaData100) As List(Of ColumnMapping)
        Dim mappings As New List(Of ColumnMapping)
        Dim inputCol As List(Of IDTSInputColumn100)
        Try
            inputCol = metaData.InputCollection(0).InputColumnCollection _
                .OfType(Of IDTSInputColumn100).ToList()
            For Each column As IDTSInputColumn100 In inputCol
                Dim prop As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(column.CustomPropertyCollection, "UseAsUpdateMatchColumn")
                If Not prop Is Nothing Then
                    If Not String.IsNullOrEmpty(CType(prop.Value, String)) Then
                        Dim newMapping As New ColumnMapping
                        newMapping.InputColumn = column.Name
                        Dim destVal As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(column.CustomPropertyCollection, "UpdateMethodDestinationColumn")
                        If Not destVal Is Nothing Then
                            If Not String.IsNullOrEmpty(CType(destVal.Value, String)) Then
                                newMapping.DestinationColumn = CType(destVal.Value, String)
                            End If
                        End If
                        mappings.Add(newMapping)
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        If mappings.Count = 0 Then
            Return Nothing
        Else
            Return mappings
        End If
    End Function

    ''' <summary>
    ''' Paints checked (key) rows light green and unchecked rows white, once attached to a
    ''' ListView's ItemChecked event.
    ''' </summary>
    Protected Sub lvwColumnMappings_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs)
        If e.Item.Checked Then
            e.Item.BackColor = Color.LightGreen
        Else
            e.Item.BackColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' Builds ListItem pairs for the lookup editor. Value is the lineage ID as text; Text is the
    ''' column name, prefixed with the upstream component when GetDuplicateColumnNames reports the
    ''' name as shared, for example Source1.ID.
    ''' </summary>
    Protected Function GetListOfVirtualColumns(ByVal metadata As IDTSComponentMetaData100) As List(Of ListItem)
        Dim duplicateColumnNames As List(Of String) = GetDuplicateColumnNames(metadata)
        Dim items As New List(Of ListItem)
        For Each item As IDTSVirtualInputColumn100 In metadata.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection
            Dim displayName As String = item.Name
            If duplicateColumnNames.Contains(item.Name) Then
                displayName = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}.{1}", item.UpstreamComponentName, item.Name)
            End If
            items.Add(New ListItem With {.Value = item.LineageID.ToString, .Text = displayName})
        Next
        Return items
    End Function

    ''' <summary>
    ''' Binds the list to a DevExpress lookup editor with a hidden Value column and a visible Text
    ''' column captioned "Select Column", so the editor stores the lineage ID and shows the name.
    ''' </summary>
    Protected Sub LoadVirtualColumnsIntoLookupEdit(ByVal columns As List(Of ListItem), ByVal lookupEdit As RepositoryItemLookUpEdit)

        lookupEdit.Columns.Clear()

        ' A copy is sorted, so the caller's list keeps its order.
        Dim sortedColumns As New List(Of ListItem)
        sortedColumns.AddRange(columns.ToArray)

        ' String.Compare with no options compares using the current culture.
        sortedColumns.Sort(Function(x, y) (String.Compare(x.Text, y.Text)))
        ' Inserted after sorting, so "<ignore>" stays first. Its empty Value matches the empty
        ' InputColumnID the mapping builders give ignored inputs.
        sortedColumns.Insert(0, New ListItem With {.Value = "", .Text = "<ignore>"})

        With lookupEdit
            .Columns.Add(New LookUpColumnInfo("Value"))
            .Columns(0).Visible = False
            .Columns.Add(New LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Select Column"

            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = sortedColumns
        End With
    End Sub

End Class
