' Builds and validates mappings between a data flow component's input columns and the columns of a
' destination SQL Server table, for editor forms that derive from this one. A connection manager
' picked in a combo box gives an ADO.NET connection, and a schema-only query on the chosen table
' yields the destination column metadata, either as a schema DataTable or as a list of
' ExternalMetadataColumnCopy. Input columns come from the virtual input of the component's first
' input. Mappings are matched by name, shown in a list view, DevExpress combo or lookup editor,
' then read back, validated and stored as custom properties on the input columns, from which they
' can later be rebuilt. The field mCurrentDestinationColumn passes the current destination name to
' FindDestinationColumn, so it must be set before that predicate runs.
Imports System.Xml
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraTreeList.Nodes
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.Data.OleDb
Imports ZENMEFEN.TaskFactory.SharedMethods
Imports System.Data.SqlClient
Imports Microsoft.DataWarehouse.Design
Imports System.Data.Common
Imports Microsoft.SqlServer.Dts.Design
Imports ZENMEFEN.TaskFactory.UI.ErrorHandling
''' <summary>
''' Every helper is Protected or Private, so derived editor forms call them. The only instance state
''' is mCurrentDestinationColumn.
''' </summary>
Public Class MappedColumnsBaseForm
    Inherits BaseForm

    ''' <summary>
    ''' Holds the destination column name that the DataTable-based RepositoryItemComboBox loader is
    ''' examining. FindDestinationColumn reads it because List.Find hands that predicate only the
    ''' mapping. It stays empty until one of the repository combo loaders runs.
    ''' </summary>
    Private mCurrentDestinationColumn As String = String.Empty

    Sub New()
        ' The base constructor runs first, then InitializeComponent creates this form's designer
        ' controls.
        MyBase.New()
        InitializeComponent()
    End Sub

#Region "Methods Destination Mapping Form"

    ''' <summary>
    ''' Loads a combobox with the connection mangers that have an ADO.NET:SQL or ADO.NET:System.Data.SqlClient connection manager
    ''' </summary>
    ''' <param name="comboBox">Combobox to load</param>
    ''' <param name="connections">Connections collection</param>
    ''' <param name="selectedConnectionManagerId">The ID of the connection manager to select if available</param>
    ''' <remarks></remarks>
    Protected Overloads Sub LoadADOConnectionsList(ByVal comboBox As System.Windows.Forms.ComboBox, ByVal connections As Connections, _
                                                   Optional ByVal selectedConnectionManagerId As String = "")
        ' Defaults to index 0, the prompt item. When no manager's ID equals
        ' selectedConnectionManagerId, including the default empty ID, the prompt stays selected.
        Dim SelectedIndex As Int32 = 0

        'Clear connection managers
        comboBox.Items.Clear()

        ' The two fixed entries always sit at indexes 0 and 1. GetSelectedConnectionManager
        ' recognises these exact texts and returns Nothing for them, so any change to either text
        ' must be made in both places.
        comboBox.Items.Add(SelectConnectionManager) 'Adding Dummy Text
        comboBox.Items.Add("<Create New ADO.net Connection>")

        ' A Nothing collection leaves only the two fixed entries in the list.
        If connections IsNot Nothing Then
            Dim enumerator As ConnectionEnumerator = connections.GetEnumerator()
            Do While enumerator.MoveNext()
                Dim manager As ConnectionManager = enumerator.Current

                ' This is a substring test on CreationName, so only ADO.NET managers for SQL
                ' Server are listed and OLE DB or other manager kinds are skipped.
                ' GetSqlConnectionFromConnectionManager applies the same test.
                If manager.CreationName.Contains("ADO.NET:SQL") OrElse _
                   manager.CreationName.Contains("ADO.NET:System.Data.SqlClient") Then
                    ' Items.Add returns the new item's index. The first listed manager therefore
                    ' gets index 2, after the two fixed entries.
                    Dim itemIndex As Int32 = comboBox.Items.Add(manager.Name)

                    ' The item shows the manager's Name but is chosen by ID. If several managers
                    ' matched the ID, the last one listed would end up selected.
                    If manager.ID = selectedConnectionManagerId Then
                        SelectedIndex = itemIndex
                    End If
                End If
            Loop
        End If

        ' Applies the chosen index once, after the list is complete, rather than while items are
        ' still being added.
        comboBox.SelectedIndex = SelectedIndex
    End Sub

    ''' <summary>
    ''' Loads a combobox with the enum values from the enum type specified
    ''' </summary>
    ''' <param name="comboBox">Combobox to load with enums</param>
    ''' <param name="enumType">The type of the enum</param>
    ''' <remarks></remarks>
    Protected Sub LoadEnumIntoComboBox(ByVal comboBox As System.Windows.Forms.ComboBox, ByVal enumType As Type) 'Type is destination type enum
        ' Delegates completely to the shared helper in CommonMethods.
        CommonMethods.LoadComboBoxWithEnum(comboBox, enumType)
    End Sub

    ''' <summary>
    ''' Sets up the column listview
    ''' </summary>
    ''' <param name="lvwColumnMappings">The listview to set up</param>
    ''' <remarks></remarks>
    Protected Sub SetupColumnMappingsListView(ByVal lvwColumnMappings As System.Windows.Forms.ListView)
        ' CheckBoxes puts each row's check box in this first column. A checked row marks a key
        ' column, which GetColumnMappings later reads from item.Checked.
        lvwColumnMappings.Columns.Add("Key", 100)
        ' The two name columns each get half the view's width minus 100, using integer division.
        ' For a 600-pixel view that is 600 \ 2 - 100 = 200, so the columns are 100 + 200 + 200
        ' pixels wide.
        lvwColumnMappings.Columns.Add("Input Column", _
                                      lvwColumnMappings.Width \ 2 - 100)
        ' The destination column is sub-item 2 and the input column is sub-item 1.
        ' AddColumnToColumnMappingsListView writes them in this order and the mapping readers
        ' index into them the same way.
        lvwColumnMappings.Columns.Add("Destination Column", _
                                      lvwColumnMappings.Width \ 2 - 100)
        lvwColumnMappings.FullRowSelect = True
        lvwColumnMappings.CheckBoxes = True
        lvwColumnMappings.View = View.Details
    End Sub

    ''' <summary>
    ''' Gets the selected connection manager from the component
    ''' </summary>
    ''' <param name="connectionManagerName">The name of the connection manager to get</param>
    ''' <param name="connections">The connections collection</param>
    ''' <returns>The connection manager requested</returns>
    ''' <remarks></remarks>
    Protected Function GetSelectedConnectionManager(ByVal connectionManagerName As String, ByVal connections As Connections) As ConnectionManager
        ' Both fixed combo entries mean that no real manager is selected, so callers receive
        ' Nothing and must handle it.
        If connectionManagerName = "<Create New ADO.net Connection>" OrElse connectionManagerName = SelectConnectionManager Then
            Return Nothing
        ElseIf connectionManagerName.Length > 0 Then
            ' Looks the manager up by its display name, which is the text LoadADOConnectionsList
            ' put in the combo box.
            Return connections.Item(connectionManagerName)
        Else
            ' An empty name also yields Nothing.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Gets the ADO.net connection from the ConnectionManager
    ''' </summary>
    ''' <param name="manager">The connection manager to retrieve the connection from</param>
    ''' <returns>The database connection</returns>
    ''' <remarks></remarks>
    Protected Function GetSqlConnectionFromConnectionManager(ByVal manager As ConnectionManager) As DbConnection
        ' Only ADO.NET managers for SQL Server are handled. Any other manager skips the block and
        ' gets Nothing at the end.
        If manager.CreationName.Contains("ADO.NET:SQL") OrElse _
           manager.CreationName.Contains("ADO.NET:System.Data.SqlClient") Then
            ' InnerObject exposes the ADO.NET-specific manager, which is what provides
            ' AcquireConnection.
            Dim sqlMngr As ConnectionManagerAdoNet = TryCast(manager.InnerObject, ConnectionManagerAdoNet)

            Try
                ' AcquireConnection is called with Nothing as its argument and returns an Object,
                ' cast here to DbConnection. Callers such as GetSchemaTableFromQuery close the
                ' connection in their own Finally blocks when its State is Open.
                Dim sqlConnection As DbConnection = TryCast(sqlMngr.AcquireConnection(Nothing), DbConnection)

                ' A connection that is missing or is not a DbConnection becomes an exception
                ' naming the manager, so the user can tell which manager failed.
                If sqlConnection Is Nothing Then
                    Throw New Exception(String.Format("Could not open ADO.NET connection using the {0} connection manager", manager.Name))
                End If

                Return sqlConnection
            Catch ex As Exception
                ' An exception whose message contains this code is rethrown as a login
                ' failure. Every other exception, including the one thrown just above, is
                ' rethrown as it is.
                If ex.Message.Contains("0x80131904") Then
                    Throw New Exception(String.Format("Failed to login into connection using the {0} connection manager", manager.Name))
                End If
                ' A bare Throw rethrows the caught exception with its original stack trace intact.
                Throw
            End Try
        End If

        ' Reached for managers that fail the CreationName test. Callers receive Nothing in that
        ' case.
        Return Nothing
    End Function

    ''' <summary>
    ''' Gets the destination columns schema table
    ''' </summary>
    ''' <param name="tableName">The table to retrieve the columns for.</param>
    ''' <param name="connectionManagerName">The connection manager to use to get the columns.</param>
    ''' <param name="connections">The connections.</param>
    ''' <returns>The schema table of columns</returns>
    ''' <remarks></remarks>
    Protected Function GetDestinationSchemaTable(ByVal tableName As String, ByVal connectionManagerName As String, ByVal connections As Connections) As DataTable
        ' The manager is Nothing when a fixed combo entry is selected or the name is empty.
        Dim manager As ConnectionManager = GetSelectedConnectionManager(connectionManagerName, _
                                                                        connections)
        ' The always-false condition returns no rows while still exposing the result set's shape.
        ' The table name first passes through FixTableName.
        Dim sql As String = String.Format("select * from {0} where 1=0", _
                                          FixTableName(tableName))

        'Execute the query
        Dim destinationMetadata As DataTable = GetSchemaTableFromQuery(manager, sql)

        'Return the destination schema table
        Return destinationMetadata
    End Function

    ''' <summary>
    ''' Runs sql on the manager's connection and returns the reader's schema table, which holds one
    ''' row per result column. Other methods read its ColumnName, IsReadOnly, IsKey and
    ''' identity-flag columns. SchemaOnly means no data rows are read, and KeyInfo asks the provider
    ''' to fill the key and identity information.
    ''' </summary>
    Private Function GetSchemaTableFromQuery(ByVal manager As ConnectionManager, ByVal sql As String) As DataTable
        Dim sqlConnection As DbConnection = GetSqlConnectionFromConnectionManager(manager)
        Try
            ' The Using blocks dispose the reader and then the command before the Finally block
            ' closes the connection, including when ExecuteReader throws.
            Using command As IDbCommand = GetCommand(manager, sql, sqlConnection, 0)
                Using reader As IDataReader = command.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                    Return reader.GetSchemaTable()
                End Using
            End Using
        Finally
            ' The connection is Nothing when the manager is not an ADO.NET SQL manager, so it is
            ' checked before State is read. Only an open connection is closed.
            If sqlConnection IsNot Nothing AndAlso sqlConnection.State = ConnectionState.Open Then
                sqlConnection.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Converts a list of IDTSExternalMetadataColumn into an ExternalMetadataColumnCopy
    ''' </summary>
    ''' <param name="columns">The collection of columns to convert</param>
    ''' <returns>A list of ExternalMetadataColumnCopy</returns>
    ''' <remarks></remarks>
    Protected Function GetExternalMetadataCopyFromExternalColumns(ByVal columns As IDTSExternalMetadataColumnCollection100) As List(Of ExternalMetadataColumnCopy)
        ' Copies each external metadata column of the component, keeping name, data type, length,
        ' precision, scale and code page. The read-only slot is always False here, and the key
        ' slot comes from the column's "IsKeyColumn" custom property.
        Dim returnColumns As New List(Of ExternalMetadataColumnCopy)
        For Each itm As IDTSExternalMetadataColumn100 In columns
            Dim isPrimaryKey As Boolean = False

            ' Reading a custom property that is missing, or whose value does not convert, lands in
            ' the empty Catch, so such columns are simply treated as non-key.
            Try
                isPrimaryKey = Convert.ToBoolean(itm.CustomPropertyCollection("IsKeyColumn").Value)
            Catch
            End Try

            ' The two Boolean arguments go into the same slots that
            ' GetDestinationSchemaTableColumns fills from the schema's IsReadOnly and IsKey
            ' columns.
            Dim extColumn As New ExternalMetadataColumnCopy(itm.Name, itm.DataType, itm.Length, itm.Precision, itm.Scale, itm.CodePage, False, isPrimaryKey)

            returnColumns.Add(extColumn)
        Next

        Return returnColumns
    End Function

    ''' <summary>
    ''' Gets the destination schema table columns
    ''' </summary>
    ''' <param name="tableName">The table to get the columns from</param>
    ''' <param name="connectionManagerName">The connection manager to use</param>
    ''' <param name="connections">The list of connections</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetDestinationSchemaTableColumns(ByVal tableName As String, ByVal connectionManagerName As String, ByVal connections As Connections) As List(Of ExternalMetadataColumnCopy)
        ' Runs the same schema-only query as GetDestinationSchemaTable, then flattens each schema
        ' row into an ExternalMetadataColumnCopy so that callers no longer depend on the
        ' DataTable.
        Dim manager As ConnectionManager = GetSelectedConnectionManager(connectionManagerName, connections)
        Dim returnColumns As New List(Of ExternalMetadataColumnCopy)

        Dim sql As String = String.Format("select * from {0} where 1=0", FixTableName(tableName))
        Dim destinationMetadata As DataTable = GetSchemaTableFromQuery(manager, sql)
        ' The identity flag's column name depends on the provider's schema table. It is resolved
        ' once here and reused for every row.
        Dim IdentityColumn As String = GetIdentityColumnName(destinationMetadata)

        'Loop through all of the columns in the schema row
        If destinationMetadata IsNot Nothing Then
            For Each schemaRow As DataRow In destinationMetadata.Rows
                ' Fresh locals for each row are passed with the schema row to
                ' GetDtsTypeFromDataRecord. Their values after that call build the copy below, so
                ' no value carries over from an earlier row.
                Dim type As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType = Nothing
                Dim length As Int32 = 0
                Dim precision As Int32 = 0
                Dim scale As Int32 = 0
                Dim codePage As Int32 = 0
                Dim extColumn As ExternalMetadataColumnCopy

                GetDtsTypeFromDataRecord(schemaRow, False, _
                                             type, length, _
                                             precision, scale, codePage)

                ' ColumnName, IsReadOnly and IsKey are standard columns of a reader schema table.
                ' IsReadOnly later decides whether the column is offered or auto-mapped.
                extColumn = New ExternalMetadataColumnCopy(schemaRow("ColumnName").ToString, _
                                                           type, _
                                                           length, _
                                                           precision, scale, _
                                                           codePage, _
                                                           CBool(schemaRow("IsReadOnly")), _
                                                           CBool(schemaRow("IsKey")))

                ' The identity flag is kept separately because identity columns are read-only, yet
                ' the combo loaders and mapping builders still offer and map them.
                extColumn.IsIdentity = Convert.ToBoolean(schemaRow(IdentityColumn))

                returnColumns.Add(extColumn)
            Next
        End If

        Return returnColumns
    End Function

    ''' <summary>
    ''' Gets the tables from the database
    ''' </summary>
    ''' <param name="SqlConnection">The sql connection to pull the tables from</param>
    ''' <returns>A DataRow array of the table results</returns>
    ''' <remarks></remarks>
    Overloads Protected Function GetTablesFromDatabase(ByVal SqlConnection As OleDbConnection) As DataRow()
        ' The restriction array for the OLE DB Tables schema is catalog, schema, table name and
        ' table type. Only the type is restricted, to "TABLE".
        Dim schemaTable As DataTable = SqlConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, _
                                                                         New Object() {Nothing, Nothing, Nothing, "TABLE"})
        ' Filters to plain tables again and sorts by schema and then by name, so the combo box
        ' lists tables grouped by schema.
        Dim returnValue As DataRow() = schemaTable.Select("table_type='TABLE'", "table_schema, table_name")

        ' An empty result is returned as Nothing rather than as an empty array, so callers test
        ' for Nothing.
        If returnValue.Length > 0 Then
            Return returnValue
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' For a DbConnection, GetSchema("Tables") marks user tables with the type "BASE TABLE". The
    ''' lower-case names in the filter and sort still match the provider's upper-case schema columns
    ''' because DataTable resolves column names case-insensitively.
    ''' </summary>
    Overloads Protected Function GetTablesFromDatabase(ByVal SqlConnection As DbConnection) As DataRow()

        Dim returnValue As DataRow() = SqlConnection.GetSchema("Tables").Select("table_type='BASE TABLE'", "table_schema, table_name")

        If returnValue.Length > 0 Then
            Return returnValue
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Loads the table names from the connection manager and into the combobox
    ''' </summary>
    ''' <param name="manager">The connection manager to use</param>
    ''' <param name="comboBox">The combobox to load with tables</param>
    ''' <remarks></remarks>
    Protected Overloads Sub LoadTablesFromConnectionManagerIntoCombobox(ByVal manager As ConnectionManager, ByVal comboBox As System.Windows.Forms.ComboBox, _
                                                                        Optional ByVal includeNewTableOption As Boolean = False)
        ' A Nothing manager, as when a fixed entry is selected, leaves the combo box untouched,
        ' not even cleared.
        If Not manager Is Nothing Then
            ' The connection is acquired outside the Try block, so a failure here reaches the
            ' caller instead of the message box below.
            Dim sqlConnection As DbConnection = GetSqlConnectionFromConnectionManager(manager)

            Try
                'Clear the combobox and load the tables
                comboBox.Items.Clear()

                'Add create new table... option
                If includeNewTableOption = True Then
                    ' The optional entry is always first, ahead of every table name.
                    comboBox.Items.Add("<Create New Table...>")
                End If

                ' The overload is chosen at run time. An OLE DB connection needs
                ' GetOleDbSchemaTable, and any other DbConnection uses GetSchema.
                Dim OleDbSqlConnection As OleDbConnection = TryCast(sqlConnection, OleDbConnection)

                Dim tables() As DataRow
                If OleDbSqlConnection IsNot Nothing Then
                    tables = GetTablesFromDatabase(OleDbSqlConnection)
                Else
                    ' If no connection was obtained, this call fails and the Catch block reports
                    ' the error in a message box.
                    tables = GetTablesFromDatabase(sqlConnection)
                End If


                If Not tables Is Nothing Then
                    If tables.Length > 0 Then
                        For i As Int32 = 0 To tables.Length - 1
                            Dim row As DataRow = tables(i)
                            ' Each table is shown as bracketed schema and name. For example,
                            ' schema dbo and table Orders appear as "[dbo].[Orders]".
                            comboBox.Items.Add(String.Format("[{0}].[{1}]", row("table_schema"), row("table_name")))
                        Next
                    End If
                End If
            Catch ex As Exception
                ' Errors are shown to the user and not rethrown. The combo box keeps whatever
                ' items were added before the failure.
                MessageHandler.ShowMessage(String.Format("Error occurred in LoadTablesFromConnectionManager: {0}", ex.ToString), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Finally
                ' The connection is closed whether loading succeeded or failed, provided it is
                ' open.
                If sqlConnection IsNot Nothing AndAlso sqlConnection.State = ConnectionState.Open Then
                    sqlConnection.Close()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the input columns that match the datatypes specified
    ''' </summary>
    ''' <param name="metaData">The metadata to pull input columns from</param>
    ''' <param name="typeArray">The requested datatypes</param>
    ''' <returns>A list of input columns</returns>
    ''' <remarks></remarks>
    Protected Function GetInputColumnsOfType(ByVal metaData As IDTSComponentMetaData100, ByVal typeArray As List(Of DataType)) As List(Of IDTSVirtualInputColumn100)
        ' Always reads the first input. The virtual input lists every upstream column, whether or
        ' not it is selected as an input column.
        Dim inputColumnCollection As IDTSVirtualInputColumnCollection100 = metaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection
        Dim returnColumns As New List(Of IDTSVirtualInputColumn100)

        If Not inputColumnCollection Is Nothing Then
            For Each inputColumn As IDTSVirtualInputColumn100 In inputColumnCollection
                ' Keeps only columns whose SSIS data type appears in typeArray. An empty typeArray
                ' gives an empty list.
                If typeArray.Contains(inputColumn.DataType) Then
                    returnColumns.Add(inputColumn)
                End If
            Next

            Return returnColumns
        Else
            ' A missing virtual column collection is reported as an exception instead of an empty
            ' list.
            Throw New Exception("Could not retrieve the input columns")
        End If
    End Function

    ''' <summary>
    ''' Returns a list of the duplicated input column names
    ''' </summary>
    ''' <param name="metadata">The component metadata</param>
    ''' <returns>A list of the duplicated column names</returns>
    ''' <remarks></remarks>
    Protected Function GetDuplicateColumnNames(ByVal metadata As IDTSComponentMetaData100) As List(Of String)
        ' Names seen so far. A name is added to the result only the second time it appears, so
        ' each duplicate is reported once. For example, the names A, B, A, A give the single
        ' result A.
        Dim allNames As New List(Of String)
        Dim duplicateNames As New List(Of String)

        For Each item As IDTSVirtualInputColumn100 In metadata.InputCollection(0). _
                                                        GetVirtualInput.VirtualInputColumnCollection
            ' List.Contains compares strings exactly, so names that differ only in case are not
            ' treated as duplicates here.
            If allNames.Contains(item.Name) AndAlso Not duplicateNames.Contains(item.Name) Then
                duplicateNames.Add(item.Name)
            End If

            allNames.Add(item.Name)
        Next

        Return duplicateNames
    End Function

    ''' <summary>
    ''' Gets the input schema table complete with upstream component name
    ''' </summary>
    ''' <param name="metaData">The meta data</param>
    ''' <returns>A datatable representing the schema table</returns>
    ''' <remarks></remarks>
    Protected Function GetInputSchemaTable(ByVal metaData As IDTSComponentMetaData100) As DataTable
        'Get inputSchemaTable manually
        Dim duplicateColumns As List(Of String) = GetDuplicateColumnNames(metaData)
        ' Uses the same first input and virtual column collection as GetDuplicateColumnNames.
        Dim inputMetaData As IDTSVirtualInputColumnCollection100 = metaData.InputCollection(0). _
                                                                 GetVirtualInput. _
                                                                 VirtualInputColumnCollection

        If Not inputMetaData Is Nothing Then
            ' The table is used only for its column names and never receives rows.
            ' CheckAndRemoveColumnMappings and the DataTable mapping overloads read these names.
            Dim inputSchemaTable As DataTable = New DataTable
            For Each item As IDTSVirtualInputColumn100 In inputMetaData
                Dim col As DataColumn
                ' A DataTable rejects duplicate column names, so repeated names are prefixed with
                ' their upstream component. For example, two "Id" columns from "Source" and
                ' "Lookup" become "Source.Id" and "Lookup.Id". GetListOfVirtualColumns applies the
                ' same rule, so the names agree.
                If Not duplicateColumns.Contains(item.Name) Then
                    col = New DataColumn(item.Name, item.DataType.GetType)
                Else
                    col = New DataColumn(String.Format("{0}.{1}", item.UpstreamComponentName, item.Name), item.DataType.GetType)
                End If

                inputSchemaTable.Columns.Add(col)
            Next
            Return inputSchemaTable
        Else
            ' As in GetInputColumnsOfType, a missing collection raises an exception.
            Throw New Exception("Could not retrieve the input columns")
        End If
    End Function

    ''' <summary>
    ''' Gets the column mappings from the two metadata tables
    ''' </summary>
    ''' <param name="inputMetaData">The input metadata table</param>
    ''' <param name="destinationMetaData">The destination metadata table</param>
    ''' <returns>A collection of column mappings</returns>
    ''' <remarks></remarks>
    Protected Overloads Function GetColumnMappingsFromMetaDataTables(ByVal metaData As IDTSComponentMetaData100, ByVal inputMetaData As DataTable, ByVal destinationMetaData As List(Of ExternalMetadataColumnCopy)) As List(Of ColumnMapping)
        ' Produces one mapping per destination column. Each one takes the virtual input column
        ' with the same name, or "<ignore>" as the input when there is no match or the destination
        ' is read-only.
        Dim columnMappings As New List(Of ColumnMapping)

        Dim virtualInputColumnCollection = metaData.InputCollection(0). _
                                           GetVirtualInput. _
                                           VirtualInputColumnCollection.OfType(Of IDTSVirtualInputColumn100)()
        ' A lookup returns an empty sequence for a missing key instead of throwing, and it
        ' tolerates duplicate input names. When a name is duplicated, the first column with that
        ' name is used.
        Dim inputColumnsDictionary As ILookup(Of String, IDTSVirtualInputColumn100) = virtualInputColumnCollection.ToLookup(Function(v) v.Name, _
                                                                                                                       Function(v) v)

        For Each thing As ExternalMetadataColumnCopy In destinationMetaData
            Dim sourceColumn As IEnumerable(Of IDTSVirtualInputColumn100) = inputColumnsDictionary(thing.Name)

            Dim inputColumn As IDTSVirtualInputColumn100 = Nothing
            If sourceColumn.Count > 0 Then
                inputColumn = sourceColumn(0)
            End If

            If Not inputColumn Is Nothing AndAlso Not thing.IsReadOnly Then
                Dim columnMapping As New ColumnMapping
                ' The input column is identified by its LineageID stored as text. Ignored mappings
                ' use an empty ID.
                columnMapping.InputColumnID = Convert.ToString(inputColumn.LineageID)
                columnMapping.InputColumn = inputColumn.Name
                columnMapping.DestinationColumn = thing.Name
                ' Key status is copied from the destination column, so a name-matched key column
                ' is pre-checked as a key.
                columnMapping.IsKey = Convert.ToBoolean(thing.IsKey)
                columnMappings.Add(columnMapping)
            Else
                ' For example, a read-only destination column "CreatedOn" yields input "<ignore>",
                ' destination "CreatedOn", not a key.
                Dim columnMapping As New ColumnMapping
                columnMapping.InputColumnID = ""
                columnMapping.InputColumn = "<ignore>"
                columnMapping.DestinationColumn = thing.Name
                columnMapping.IsKey = False
                columnMappings.Add(columnMapping)
            End If
        Next

        Return columnMappings
    End Function

    ''' <summary>
    ''' Works in the opposite direction to the first overload: one mapping per input column, matched
    ''' against the destination schema rows by ColumnName, with "&lt;ignore&gt;" as the destination
    ''' when nothing suitable matches.
    ''' </summary>
    Protected Overloads Function GetColumnMappingsFromMetaDataTables(ByVal inputMetaData As DataTable, ByVal destinationMetaData As DataTable) As List(Of ColumnMapping)
        Dim columnMappings As New List(Of ColumnMapping)

        For index As Int32 = 0 To inputMetaData.Columns.Count - 1
            ' Single quotes are doubled so the name is a valid literal in the Select filter. For
            ' example, O'Brien becomes 'O''Brien'.
            Dim destinationRows As DataRow() = destinationMetaData.Select("ColumnName = '" & inputMetaData.Columns(index).ColumnName.Replace("'", "''") & "'")
            ' Resolves which identity flag column this schema table uses. The result is the same
            ' on every pass.
            Dim IdentityColumn As String = GetIdentityColumnName(destinationMetaData)

            ' AndAlso binds tighter than OrElse, so a match counts when it is writable or when it
            ' is an identity column. For example, an identity "Id" is read-only yet still mapped,
            ' while a read-only computed column gets "<ignore>".
            If destinationRows.Length > 0 AndAlso Not Convert.ToBoolean(destinationRows(0)("IsReadOnly")) OrElse _
               destinationRows.Length > 0 AndAlso Convert.ToBoolean(destinationRows(0)(IdentityColumn)) Then
                Dim columnMapping As New ColumnMapping
                columnMapping.InputColumn = inputMetaData.Columns(index).ColumnName
                ' The destination takes the schema's own spelling of the name, not the input's.
                columnMapping.DestinationColumn = destinationRows(0)("ColumnName").ToString()
                columnMapping.IsKey = Convert.ToBoolean(destinationRows(0)("IsKey"))
                columnMappings.Add(columnMapping)
            Else
                Dim columnMapping As New ColumnMapping
                columnMapping.InputColumn = inputMetaData.Columns(index).ColumnName
                columnMapping.DestinationColumn = "<ignore>"
                columnMapping.IsKey = False
                columnMappings.Add(columnMapping)
            End If
        Next

        Return columnMappings
    End Function

    ''' <summary>
    ''' The same input-driven matching as the DataTable overload, run against
    ''' ExternalMetadataColumnCopy items and using their IsReadOnly, IsIdentity and IsKey
    ''' properties.
    ''' </summary>
    Protected Overloads Function GetColumnMappingsFromMetaDataTables(ByVal inputMetaData As DataTable, ByVal destinationMetaData As List(Of ExternalMetadataColumnCopy)) As List(Of ColumnMapping)
        Dim columnMappings As New List(Of ColumnMapping)

        For index As Int32 = 0 To inputMetaData.Columns.Count - 1
            Dim destinationRows = From col In destinationMetaData Where col.Name = inputMetaData.Columns(index).ColumnName _
                                  Select col
            ' FirstOrDefault gives Nothing when no destination column has this name, which sends
            ' the input to the "<ignore>" branch.
            Dim firstRow As ExternalMetadataColumnCopy = destinationRows.FirstOrDefault

            ' As in the DataTable overload, writable columns and identity columns are mapped. Each
            ' clause tests for Nothing first so that the properties are never read on Nothing.
            If Not firstRow Is Nothing AndAlso Not firstRow.IsReadOnly OrElse _
               Not firstRow Is Nothing AndAlso firstRow.IsIdentity Then
                Dim columnMapping As New ColumnMapping
                columnMapping.InputColumn = inputMetaData.Columns(index).ColumnName
                columnMapping.DestinationColumn = firstRow.Name
                columnMapping.IsKey = firstRow.IsKey
                columnMappings.Add(columnMapping)
            Else
                Dim columnMapping As New ColumnMapping
                columnMapping.InputColumn = inputMetaData.Columns(index).ColumnName
                columnMapping.DestinationColumn = "<ignore>"
                columnMapping.IsKey = False
                columnMappings.Add(columnMapping)
            End If
        Next

        Return columnMappings
    End Function

    ''' <summary>
    ''' Collects the destination schema rows whose identity flag is set. GetColumnMappings passes
    ''' them to IsDestinationColumnIdentity for each list-view row.
    ''' </summary>
    Protected Function GetIdentityColumnsFromSchema(ByVal destinationMetaDataTable As DataTable) As DataRow()
        Dim IdentityColumn As String = GetIdentityColumnName(destinationMetaDataTable)
        ' Returns the rows whose identity flag is set, or an empty array when there are none.
        Return destinationMetaDataTable.Rows.Cast(Of DataRow)().Where(Function(r) Not IsDBNull(r(IdentityColumn)) AndAlso Convert.ToBoolean(r(IdentityColumn))).ToArray()
    End Function
    ''' <summary>
    ''' A Nothing array counts as no identity columns. Otherwise the name must equal a row's
    ''' ColumnName exactly.
    ''' </summary>
    Protected Function IsDestinationColumnIdentity(ByVal identityRows As DataRow(), ByVal columnName As String) As Boolean
        If identityRows Is Nothing Then
            Return False
        Else
            For Each row As DataRow In identityRows
                If row("ColumnName").ToString = columnName Then
                    Return True
                End If
            Next

            Return False
        End If
    End Function

    ''' <summary>
    ''' Stores the chosen destination name in the input column's "DestinationColumn" custom
    ''' property. CreateColumnMappingsFromMetadata reads this property back, and
    ''' RemoveMappingPropertyIfExists deletes it.
    ''' </summary>
    Protected Sub AddOrUpdateMappingProperty(ByVal destinationColumnName As String,
                                             ByVal inputColumn As IDTSInputColumn100)
        AddOrUpdateColumnProperty(destinationColumnName, inputColumn, "DestinationColumn", "Mapped Column for Destination")
    End Sub
    ''' <summary>
    ''' Creates the named custom property if needed and then sets its value. The description is
    ''' written only when the property is created.
    ''' </summary>
    Protected Sub AddOrUpdateColumnProperty(ByVal propertyValue As Object,
                                             ByVal inputColumn As IDTSInputColumn100,
                                            ByVal propertyName As String,
                                            ByVal description As String)
        Dim customProperty As IDTSCustomProperty100
        Try
            ' The name indexer throws when the property does not exist, and the Catch then creates
            ' it. Any other failure here would also end in a new property being created.
            customProperty = inputColumn.CustomPropertyCollection(propertyName)
        Catch : customProperty = inputColumn.CustomPropertyCollection.New() : customProperty.Name = propertyName
            customProperty.Description = description
        End Try
        ' The value is set in both paths, so calling again with a new value overwrites the old
        ' one.
        customProperty.Value = propertyValue
    End Sub
    ''' <summary>
    ''' When the column has no "DestinationColumn" property, the indexer throws and the empty Catch
    ''' ignores it, so the call is harmless for columns that were never mapped.
    ''' </summary>
    Protected Sub RemoveMappingPropertyIfExists(ByVal inputColumn As IDTSInputColumn100)
        Try
            inputColumn.CustomPropertyCollection.RemoveObjectByID(inputColumn.CustomPropertyCollection("DestinationColumn").ID)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Deletes external metadata columns that no input column points to through
    ''' ExternalMetadataColumnID. For example, with external IDs 10, 11 and 12 and input columns
    ''' linked to 10 and 12, only 11 is removed.
    ''' </summary>
    Protected Sub RemoveExternalColumnsNotInUse(ByVal input As IDTSInput100)
        Try
            ' IDs are gathered first and removed in a second loop, so the collection is not
            ' changed while it is being enumerated.
            Dim extColumnsToRemove As New List(Of Int32)

            For Each extColumn As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                Dim foundColumn As Boolean = False
                For Each inColumn As IDTSInputColumn100 In input.InputColumnCollection
                    If inColumn.ExternalMetadataColumnID = extColumn.ID Then
                        foundColumn = True
                        Exit For
                    End If
                Next

                If Not foundColumn Then
                    extColumnsToRemove.Add(extColumn.ID)
                End If
            Next

            ' Any failure ends silently in the Catch below, and removals already done are kept.
            For Each extColumnID As Int32 In extColumnsToRemove
                input.ExternalMetadataColumnCollection.RemoveObjectByID(extColumnID)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Checks and removes column mappings
    ''' </summary>
    ''' <param name="columnMappings">The current column mappings</param>
    ''' <param name="inputMetaDataTable">the input metadata table</param>
    ''' <remarks>This code allows for a more graceful way to handle a disconnected component from its source.</remarks>
    Protected Sub CheckAndRemoveColumnMappings(ByVal columnMappings As List(Of ColumnMapping), ByVal inputMetaDataTable As DataTable)
        ' The list passed in is changed in place. A Nothing list is left alone, while a Nothing
        ' table would fail on the first loop.
        If Not columnMappings Is Nothing Then
            'Find any columns that are currently in the table but aren't mapped.
            ' This will happen if the table is deleted and then recreated
            For Each column As DataColumn In inputMetaDataTable.Columns
                ' Input columns that have no mapping yet are appended as ignored. For example, a
                ' new input "Phone" gets destination "<ignore>".
                If Not DoesInputColumnExistInColumnMappings(columnMappings, column.ColumnName) Then
                    Dim columnMapping As New ColumnMapping
                    columnMapping.InputColumn = column.ColumnName
                    columnMapping.DestinationColumn = "<ignore>"
                    columnMappings.Add(columnMapping)
                End If
            Next

            'Find any columns that aren't in the data source anymore and remove the mappings for them
            Dim columnMappingsToRemove As New List(Of ColumnMapping)

            ' Mappings whose input name is no longer a column of the input table are collected
            ' here and removed afterwards. Removing inside this indexed loop would shift the
            ' indexes being walked.
            For index As Int32 = 0 To columnMappings.Count - 1
                If Not inputMetaDataTable.Columns.Contains(columnMappings(index).InputColumn) Then
                    columnMappingsToRemove.Add(columnMappings(index))
                End If
            Next

            'Remove any mappings that are invalid
            For Each columnMapping As ColumnMapping In columnMappingsToRemove
                columnMappings.Remove(columnMapping)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A linear scan that compares the input name exactly against each mapping's InputColumn.
    ''' </summary>
    Protected Function DoesInputColumnExistInColumnMappings(ByVal columnMappings As List(Of ColumnMapping), ByVal column As String) As Boolean
        For Each columnMapping As ColumnMapping In columnMappings
            If column = columnMapping.InputColumn Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Adds a column item to the column mappings listview
    ''' </summary>
    ''' <param name="lvwColumnMappings">The listview to add the item to</param>
    ''' <param name="inputColumn">The name of the input column</param>
    ''' <param name="destinationColumn">The name of the destination column</param>
    ''' <param name="isKey">True if the column is part of the index key</param>
    ''' <remarks></remarks>
    Protected Sub AddColumnToColumnMappingsListView(ByVal lvwColumnMappings As System.Windows.Forms.ListView, _
                                                    ByVal inputColumn As String, _
                                                    ByVal destinationColumn As String, _
                                                    ByVal isKey As Boolean)
        ' Column 0 stays blank because it only shows the check box. The key flag lives in
        ' item.Checked.
        Dim item As ListViewItem = lvwColumnMappings.Items.Add(String.Empty)
        ' If lvwColumnMappings_ItemChecked is attached to this view, setting Checked here also
        ' colours the row.
        item.Checked = isKey

        ' The sub-items must be added in this order, input then destination, because readers take
        ' sub-item 1 as the input and sub-item 2 as the destination.
        Dim subItem As New ListViewItem.ListViewSubItem(item, inputColumn)

        item.SubItems.Add(subItem)

        subItem = New ListViewItem.ListViewSubItem(item, destinationColumn)
        item.SubItems.Add(subItem)
    End Sub

    ''' <summary>
    ''' Adds an always-false condition so that running the query returns its schema but no rows. For
    ''' example, "select * from T" becomes "select * from T where 1=0", and "select a from T where
    ''' b=1" becomes "select a from T where b=1 and 1=0".
    ''' </summary>
    Protected Function CreateSqlStatementFromQueryText(ByVal query As String) As String
        'This makes it so that no data gets returned, but we can still see the schema
        If query.Contains(" where ") Then
            Return query & " and 1=0"
        Else
            Return query & " where 1=0"
        End If
    End Function

    Protected Sub LoadDestinationColumnsIntoComboBox(ByVal comboBox As System.Windows.Forms.ComboBox, _
                                                     ByVal destinationMetaData As DataTable, _
                                                     Optional ByVal addIgnoreItem As Boolean = True, _
                                                     Optional ByVal includeReadOnlyColumns As Boolean = True)
        ' Rebuilds the list from scratch. The optional "<ignore>" entry is always first.
        comboBox.Items.Clear()

        If addIgnoreItem Then comboBox.Items.Add("<ignore>")
        Dim IdentityColumn As String = GetIdentityColumnName(destinationMetaData)

        For Each destinationRow As DataRow In destinationMetaData.Rows
            'If the readonly columns are to be excluded 
            If includeReadOnlyColumns _
                    OrElse Not (Convert.ToBoolean(destinationRow("IsReadOnly")) And Not Convert.ToBoolean(destinationRow(IdentityColumn))) Then

                comboBox.Items.Add(destinationRow("ColumnName").ToString())

            End If
        Next


    End Sub
    Protected Sub LoadDestinationColumnsIntoComboBox(ByVal comboBox As System.Windows.Forms.ComboBox, _
                                                     ByVal destinationMetaData As List(Of ExternalMetadataColumnCopy), _
                                                     Optional ByVal addIgnoreItem As Boolean = True, _
                                                     Optional ByVal includeReadOnlyColumns As Boolean = True)
        ' The same rules as the DataTable overload, using the flags already stored on each
        ' ExternalMetadataColumnCopy.
        comboBox.Items.Clear()

        If addIgnoreItem Then comboBox.Items.Add("<ignore>")

        For Each destinationRow As ExternalMetadataColumnCopy In destinationMetaData
            'If the readonly columns are to be excluded 
            If includeReadOnlyColumns _
                    OrElse Not (destinationRow.IsReadOnly And Not destinationRow.IsIdentity) Then

                comboBox.Items.Add(destinationRow.Name)

            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the name of the schema column that flags identity columns: "IsAutoIncrement" when
    ''' the schema table has it, otherwise "IsIdentity". Every identity check in this form goes
    ''' through this method.
    ''' </summary>
    Private Function GetIdentityColumnName(ByVal destinationMetaData As DataTable) As String
        Dim returnValue As String = "IsIdentity"
        If destinationMetaData.Columns.Contains("IsAutoIncrement") Then returnValue = "IsAutoIncrement"
        Return returnValue
    End Function

    ''' <summary>
    ''' A DevExpress grid editor variant. When mappedColumns is given, it also leaves out
    ''' destination columns that some mapping already targets, so each destination can be chosen
    ''' only once.
    ''' </summary>
    Protected Sub LoadDestinationColumnsIntoComboBox(ByVal comboBox As RepositoryItemComboBox, _
                                                     ByVal destinationMetaData As List(Of ExternalMetadataColumnCopy), _
                                                     Optional ByVal addIgnoreItem As Boolean = True, _
                                                     Optional ByVal includeReadOnlyColumns As Boolean = True, _
                                                     Optional ByVal mappedColumns As List(Of ColumnMapping) = Nothing)
        comboBox.Items.Clear()

        If addIgnoreItem Then comboBox.Items.Add("<ignore>")

        For Each destinationRow As ExternalMetadataColumnCopy In destinationMetaData

            ' The field is updated on each pass, although this overload matches with a lambda and
            ' does not read it.
            mCurrentDestinationColumn = destinationRow.Name
            'If the readonly columns are to be excluded 
            If includeReadOnlyColumns _
                OrElse Not (destinationRow.IsReadOnly And Not destinationRow.IsIdentity) Then
                'If not including columns that are mapped or if mapped column isn't found
                If Not mappedColumns Is Nothing Then
                    ' Finds the first mapping aimed at this destination. For example, if
                    ' mappedColumns already targets "Name", then "Name" is left out and an
                    ' unmapped "Email" is added.
                    Dim mappedColumn As ColumnMapping = mappedColumns.
                                        Where(Function(columnMapping) _
                                                columnMapping.DestinationColumn = _
                                                    destinationRow.Name).
                                        Select(Function(a) a).
                                        FirstOrDefault

                    If mappedColumn Is Nothing Then
                        comboBox.Items.Add(destinationRow.Name)
                    End If
                Else
                    comboBox.Items.Add(destinationRow.Name)
                End If
            End If
        Next
    End Sub

    Protected Sub LoadDestinationColumnsIntoComboBox(ByVal comboBox As RepositoryItemComboBox, _
                                                     ByVal destinationMetaData As DataTable, _
                                                     Optional ByVal addIgnoreItem As Boolean = True, _
                                                     Optional ByVal includeReadOnlyColumns As Boolean = True, _
                                                     Optional ByVal mappedColumns As List(Of ColumnMapping) = Nothing)
        ' Same filtering as the list-based overload, reading the flags from schema DataTable rows
        ' instead.
        comboBox.Items.Clear()

        If addIgnoreItem Then comboBox.Items.Add("<ignore>")

        Dim IdentityColumn As String = GetIdentityColumnName(destinationMetaData)

        For Each destinationRow As DataRow In destinationMetaData.Rows
            ' This field must be set before Find runs below, because FindDestinationColumn
            ' compares against it rather than against a parameter.
            mCurrentDestinationColumn = destinationRow("ColumnName").ToString
            'If the readonly columns are to be excluded 
            If includeReadOnlyColumns _
                OrElse Not (Convert.ToBoolean(destinationRow("IsReadOnly")) And Not Convert.ToBoolean(destinationRow(IdentityColumn))) Then
                'If not including columns that are mapped or if mapped column isn't found
                If Not mappedColumns Is Nothing Then
                    ' Find calls FindDestinationColumn for each mapping and returns the first
                    ' whose destination equals the current row's name, or Nothing.
                    Dim mappedColumn As ColumnMapping = mappedColumns.Find(AddressOf FindDestinationColumn)
                    If mappedColumn Is Nothing Then
                        comboBox.Items.Add(destinationRow("ColumnName").ToString())
                    End If
                Else
                    comboBox.Items.Add(destinationRow("ColumnName").ToString())
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The Predicate used by List.Find. It matches when the mapping's destination equals
    ''' mCurrentDestinationColumn.
    ''' </summary>
    Private Function FindDestinationColumn(ByVal mapping As ColumnMapping) As Boolean
        If mCurrentDestinationColumn = mapping.DestinationColumn Then
            Return True
        End If

        Return False
    End Function


    ''' <summary>
    ''' Gets the current column mappings and validates any inputs
    ''' </summary>
    ''' <param name="metaData">The metadata</param>
    ''' <param name="lvwColumnMappings">The listview containing the column mappings</param>
    ''' <param name="destinationMetaDataTAble">A datatable that represents the destination column metadata</param>
    ''' <returns>ListS of column mappings</returns>
    ''' <remarks></remarks>
    Protected Function GetCurrentColumnMappings(ByVal metaData As IDTSComponentMetaData100, _
                                                ByVal lvwColumnMappings As System.Windows.Forms.ListView, _
                                                ByVal destinationMetaDataTAble As DataTable) As List(Of ColumnMapping)
        'Get current column mappings from the listview
        Dim columnMappings As New List(Of ColumnMapping)
        ' Upper-cased destination names already accepted, used for a case-insensitive duplicate
        ' check. Only accepted rows are recorded, so "<ignore>" can appear on many rows and key
        ' rows never count as duplicates.
        Dim destinationColumns As New ArrayList

        If lvwColumnMappings.Items.Count > 0 Then
            ' Returns only rows that are neither ignored nor marked as key. Unlike
            ' GetColumnMappings, it writes nothing to the input columns.
            For Each item As ListViewItem In lvwColumnMappings.Items
                Dim destinationColumnName As String = item.SubItems(2).Text

                If Not destinationColumns.Contains(destinationColumnName.ToUpper) Then 'Check for duplicate column mapping - only allow a column to be mapped once
                    Dim columnMapping As New ColumnMapping
                    columnMapping.InputColumn = item.SubItems(1).Text
                    columnMapping.DestinationColumn = destinationColumnName
                    columnMapping.IsKey = item.Checked

                    'Check so that an error will not be thrown for a nonexistant column
                    If destinationColumnName <> "<ignore>" AndAlso Not columnMapping.IsKey Then
                        columnMappings.Add(columnMapping)
                        destinationColumns.Add(destinationColumnName.ToUpper)
                    End If
                Else
                    ' A repeated destination among accepted rows aborts the whole read. For
                    ' example, two rows both aimed at "name" and "NAME" raise this error.
                    Throw New Exception(String.Format("The destination column '{0}' is mapped more than once. An destination column can only be mapped to one input column.", destinationColumnName))
                End If
            Next

            'If no columns are mapped, throw an error
            If columnMappings.Count > 0 Then
                Return columnMappings
            Else
                ' If every row is a key row or ignored, the result would be empty, which is
                ' reported as an error.
                Throw New Exception("You must map at least one column in the Column Mappings section (not including primary key).")
            End If
        Else
            ' An empty list view means the mappings were never loaded.
            Throw New Exception("The mappings need to be set before saving. Please click the Mappings tab.")
        End If

    End Function

    ''' <summary>
    ''' Gets the column mappings and and converts into xml to save
    ''' </summary>
    ''' <param name="metaData">The metadata to get column mappings</param>
    ''' <param name="lvwColumnMappings">The mappings</param>
    ''' <param name="destinationMetaDataTAble">the destination metadata table</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetColumnMappingsXMLToSave(ByVal metaData As IDTSComponentMetaData100, _
                                                  ByVal lvwColumnMappings As System.Windows.Forms.ListView, _
                                                  ByVal destinationMetaDataTAble As DataTable) As String
        ' Validates the list view through GetColumnMappings with a key required, which also
        ' updates each input column's "DestinationColumn" property, and then converts the result
        ' to XML.
        Return ConvertMappingsIntoXML(GetColumnMappings(metaData, _
                                                        lvwColumnMappings, _
                                                        destinationMetaDataTAble, _
                                                        True))
    End Function

    Protected Sub RemovePropertiesFromInputColumns(ByVal metaData As IDTSComponentMetaData100)
        ' RemoveAll clears every custom property on each column of the first input. That includes
        ' "DestinationColumn" and the "IsKeyColumn" and "IsIdentityColumn" values that
        ' CreateColumnMappingsFromMetadata reads.
        For Each inputColumn As IDTSInputColumn100 In metaData.InputCollection(0).InputColumnCollection
            inputColumn.CustomPropertyCollection.RemoveAll()
        Next
    End Sub

    ''' <summary>
    ''' Gets the column mappings and validates any inputs
    ''' </summary>
    ''' <param name="metaData">The metadata</param>
    ''' <param name="lvwColumnMappings">The listview containing the column mappings</param>
    ''' <param name="destinationMetaDataTAble">A datatable that represents the destination column metadata</param>
    ''' <returns>ListS of column mappings</returns>
    ''' <remarks></remarks>
    Protected Function GetColumnMappings(ByVal metaData As IDTSComponentMetaData100, _
                                         ByVal lvwColumnMappings As System.Windows.Forms.ListView, _
                                         ByVal destinationMetaDataTAble As DataTable, _
                                         Optional ByVal isUsingUpdate As Boolean = True) As List(Of ColumnMapping)
        'Get current column mappings from the listview 
        Dim columnMappings As New List(Of ColumnMapping)
        ' Accepted destination names in upper case. It detects duplicates case-insensitively and,
        ' at the end, counts the non-ignored mappings.
        Dim destinationColumns As New ArrayList
        ' Set when any non-ignored row is checked as key. It is required only when isUsingUpdate
        ' is True.
        Dim keyColumnFound As Boolean = False

        If lvwColumnMappings.Items.Count > 0 Then
            'Get the identity columns from the schema collection
            Dim identityRows As DataRow() = GetIdentityColumnsFromSchema(destinationMetaDataTAble)

            ' Every row is returned, ignored ones included. As a side effect, the input column
            ' properties are made to match the list view.
            For Each item As ListViewItem In lvwColumnMappings.Items
                Dim destinationColumnName As String = item.SubItems(2).Text

                If Not destinationColumns.Contains(destinationColumnName.ToUpper) Then 'Check for duplicate column mapping - only allow a column to be mapped once
                    Dim columnMapping As New ColumnMapping
                    columnMapping.InputColumn = item.SubItems(1).Text
                    columnMapping.DestinationColumn = destinationColumnName
                    columnMapping.IsKey = item.Checked
                    ' The identity flag comes from the destination schema, not from the list view.
                    columnMapping.IsDestinationIdentity = IsDestinationColumnIdentity(identityRows, destinationColumnName)

                    ' The mapping is added before validation. If a later row throws, no list is
                    ' returned, but properties already written for earlier rows remain on the
                    ' input columns.
                    columnMappings.Add(columnMapping)

                    If destinationColumnName <> "<ignore>" Then
                        ' The input column is found from the list view's input text, and the
                        ' destination is recorded on it as a custom property.
                        AddOrUpdateMappingProperty(columnMapping.DestinationColumn,
                                                                       GetInputColumnByName(metaData, columnMapping.InputColumn))

                        'Check so that an error will not be thrown for a nonexistant column
                        destinationColumns.Add(destinationColumnName.ToUpper)

                        'Check to make sure that the destination key column selected isn't 
                        'something other than ignore
                        If columnMapping.IsKey Then
                            keyColumnFound = True
                        End If
                    Else
                        If columnMapping.IsKey Then
                            ' A key column needs a real destination, so a checked row with
                            ' "<ignore>" stops the read.
                            Throw New Exception("The selected key column '" & columnMapping.InputColumn & "' cannot have its destination set to <ignore>")
                        End If
                        ' An ignored row has any earlier destination property removed, so a stale
                        ' mapping is not reloaded later.
                        RemoveMappingPropertyIfExists(GetInputColumnByName(metaData, columnMapping.InputColumn))
                    End If
                Else
                    Throw New Exception(String.Format("The destination column '{0}' is mapped more than once. An destination column can only be mapped to one input column.", destinationColumnName))
                End If
            Next

            'Throw an error if the destination key column isn't mapped to something
            If Not keyColumnFound And isUsingUpdate Then
                ' For example, the rows Id→Id (checked), Name→Name and Notes→<ignore> pass because
                ' Id supplies the key. Without the check, they pass only when isUsingUpdate is
                ' False.
                Throw New Exception("The mappings do not have a key selected for the destination table. A key must be selected.")
            End If

            'If no columns are mapped, throw an error
            If destinationColumns.Count > 0 Then
                ' At least one non-ignored destination must exist. The returned list still
                ' includes the ignored rows.
                Return columnMappings
            Else
                Throw New Exception("You must map at least one column before saving.")
            End If
        Else
            Throw New Exception("The mappings need to be set before saving. Please click the Mappings tab.")
        End If
    End Function

    ''' <summary>
    ''' Rebuilds mappings from what is stored on the component: one mapping per external metadata
    ''' column. Each is linked to an input column through ExternalMetadataColumnID, and the
    ''' destination, identity and key values come from that input column's custom properties.
    ''' </summary>
    Protected Function CreateColumnMappingsFromMetadata(ByVal metaData As IDTSComponentMetaData100) As List(Of ColumnMapping)
        Dim columnMappings As New List(Of ColumnMapping)

        Try
            Dim inputColumns = metaData.InputCollection(0).InputColumnCollection.OfType(Of IDTSInputColumn100)()

            ' A lookup keyed by ExternalMetadataColumnID. An external column with no linked input
            ' column gets an empty sequence instead of an exception.
            Dim inputColumnsDictionary As ILookup(Of Int32, IDTSInputColumn100) = inputColumns.ToLookup(Function(v) v.ExternalMetadataColumnID,
                                                                                           Function(v) v)

            For Each extColumn As IDTSExternalMetadataColumn100 In metaData.InputCollection(0).ExternalMetadataColumnCollection
                Dim inputColumn As IDTSInputColumn100 = Nothing

                Dim inputColumnResult = inputColumnsDictionary(extColumn.ID)
                If inputColumnResult.Count > 0 Then
                    inputColumn = inputColumnResult(0)
                End If

                Dim columnMapping As New ColumnMapping

                If Not inputColumn Is Nothing Then
                    columnMapping.InputColumn = inputColumn.Name
                    columnMapping.InputColumnID = inputColumn.LineageID.ToString()
                    ' Reads the properties written by AddOrUpdateMappingProperty and
                    ' AddOrUpdateColumnProperty, with "<ignore>" or False given as the third
                    ' argument.
                    columnMapping.DestinationColumn = GetCustomPropertyValueInCollection(inputColumn.CustomPropertyCollection, "DestinationColumn", "<ignore>").ToString()
                    columnMapping.IsDestinationIdentity = CBool(GetCustomPropertyValueInCollection(inputColumn.CustomPropertyCollection, "IsIdentityColumn", False))
                    columnMapping.IsKey = CBool(GetCustomPropertyValueInCollection(inputColumn.CustomPropertyCollection, "IsKeyColumn", False))
                Else
                    ' An external column without an input column keeps its own name as the
                    ' destination and has an empty input name and ID.
                    columnMapping.InputColumn = ""
                    columnMapping.InputColumnID = ""
                    columnMapping.DestinationColumn = extColumn.Name
                End If

                columnMappings.Add(columnMapping)
            Next
        Catch

        End Try

        ' An empty result becomes Nothing, so callers must test for Nothing rather than for a
        ' count of zero.
        If columnMappings.Count = 0 Then columnMappings = Nothing
        Return columnMappings
    End Function

    ''' <summary>
    ''' Refreshes a list of column mappings from the metadata while keeping the mapping but updating the ID
    ''' </summary>
    ''' <param name="metaData">The component metadata</param>
    ''' <param name="currentMappings">The current column mappings</param>
    ''' <param name="destinationMetaData">the destination metadata</param>
    ''' <returns>Column mappings with just updated IDs</returns>
    ''' <remarks></remarks>
    Protected Function RefreshColumnMappingsFromMetadata(ByVal metaData As IDTSComponentMetaData100, _
                                                         ByVal currentMappings As List(Of ColumnMapping), _
                                                         ByVal destinationMetaData As List(Of ExternalMetadataColumnCopy)) As List(Of ColumnMapping)
        ' Rebuilds the mapping list for the current destination columns while keeping choices from
        ' currentMappings. Destinations that no longer exist are dropped, and new ones receive
        ' name-matched defaults.
        Dim columnMappings As New List(Of ColumnMapping)

        Try
            Dim virtualInputColumnCollection = metaData.InputCollection(0). _
                                               GetVirtualInput. _
                                               VirtualInputColumnCollection.OfType(Of IDTSVirtualInputColumn100)()
            Dim inputColumnsDictionary As ILookup(Of String, IDTSVirtualInputColumn100) = virtualInputColumnCollection.ToLookup(Function(v) v.Name, _
                                                                                                                           Function(v) v)


            ' First pass: the same name matching as the first GetColumnMappingsFromMetaDataTables
            ' overload, so read-only or unmatched destinations start as "<ignore>".
            For Each thing As ExternalMetadataColumnCopy In destinationMetaData
                Dim sourceColumn As IEnumerable(Of IDTSVirtualInputColumn100) = inputColumnsDictionary(thing.Name)

                Dim inputColumn As IDTSVirtualInputColumn100 = Nothing
                If sourceColumn.Count > 0 Then
                    inputColumn = sourceColumn(0)
                End If

                Dim columnMapping As New ColumnMapping
                If Not inputColumn Is Nothing AndAlso Not thing.IsReadOnly Then
                    columnMapping = New ColumnMapping
                    columnMapping.InputColumnID = Convert.ToString(inputColumn.LineageID)
                    columnMapping.InputColumn = inputColumn.Name
                    columnMapping.DestinationColumn = thing.Name
                    columnMapping.IsKey = Convert.ToBoolean(thing.IsKey)
                Else
                    columnMapping = New ColumnMapping
                    columnMapping.InputColumnID = ""
                    columnMapping.InputColumn = "<ignore>"
                    columnMapping.DestinationColumn = thing.Name
                    columnMapping.IsKey = False
                End If

                columnMappings.Add(columnMapping)
            Next

            ' Second pass: each destination found in currentMappings takes the old input, ID,
            ' identity and key values. Only destinations missing from currentMappings keep the
            ' LineageID computed above.
            For Each columnMapping As ColumnMapping In columnMappings
                ' For example, if the old mappings had Email←ContactEmail and the table now has
                ' Email and Phone, the result is Email←ContactEmail and Phone←Phone when an input
                ' named Phone exists.
                Dim currentMapping As ColumnMapping = currentMappings.FirstOrDefault(Function(x) x.DestinationColumn = columnMapping.DestinationColumn)

                If Not currentMapping Is Nothing Then
                    columnMapping.InputColumn = currentMapping.InputColumn
                    columnMapping.InputColumnID = currentMapping.InputColumnID
                    columnMapping.IsDestinationIdentity = currentMapping.IsDestinationIdentity
                    columnMapping.IsKey = currentMapping.IsKey
                End If
            Next
        Catch

        End Try

        ' As in CreateColumnMappingsFromMetadata, an empty list is returned as Nothing.
        If columnMappings.Count = 0 Then columnMappings = Nothing
        Return columnMappings
    End Function

    ''' <summary>
    ''' Collects the update-match columns: each input column whose "UseAsUpdateMatchColumn" property
    ''' has a non-empty value yields one mapping. Its destination comes from
    ''' "UpdateMethodDestinationColumn" when that is set.
    ''' </summary>
    Protected Function CreateUpdateMappingsFromMetadata(ByVal metaData As IDTSComponentMetaData100) As List(Of ColumnMapping)
        Dim columnMappings As New List(Of ColumnMapping)

        Try
            ' ToList takes a snapshot of the first input's columns before the loop.
            Dim inputColumns = metaData.InputCollection(0).InputColumnCollection.OfType(Of IDTSInputColumn100)().ToList

            For Each inputColumn As IDTSInputColumn100 In inputColumns
                Dim useAsUpdateMatchColumnProperty As IDTSCustomProperty100 = GetCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "UseAsUpdateMatchColumn")
                Dim updateMethodDestinationColumn As IDTSCustomProperty100

                ' A missing property is checked for Nothing before its value's text is tested.
                If Not useAsUpdateMatchColumnProperty Is Nothing AndAlso _
                   Not String.IsNullOrEmpty(useAsUpdateMatchColumnProperty.Value.ToString) Then
                    Dim columnMapping As New ColumnMapping
                    columnMapping.InputColumn = inputColumn.Name
                    updateMethodDestinationColumn = GetCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "UpdateMethodDestinationColumn")
                    If Not updateMethodDestinationColumn Is Nothing AndAlso _
                       Not String.IsNullOrEmpty(updateMethodDestinationColumn.Value.ToString) Then
                        ' When the destination property is absent or empty, DestinationColumn
                        ' keeps the value a new ColumnMapping starts with.
                        columnMapping.DestinationColumn = updateMethodDestinationColumn.Value.ToString
                    End If

                    columnMappings.Add(columnMapping)
                End If
            Next
        Catch

        End Try

        ' An empty result is returned as Nothing.
        If columnMappings.Count = 0 Then columnMappings = Nothing
        Return columnMappings

    End Function

#End Region

#Region " Column Mappings Methods "

    ''' <summary>
    ''' Colours key rows light green and other rows white. It has no Handles clause, so it runs only
    ''' where a derived form attaches it to a list view's ItemChecked event.
    ''' </summary>
    Protected Sub lvwColumnMappings_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs)
        If e.Item.Checked Then
            e.Item.BackColor = Color.LightGreen
        Else
            e.Item.BackColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' Gets the list of virtual input columns from the metadata virtual input columns
    ''' </summary>
    ''' <param name="metadata">The metadata to retrieve the columns from</param>
    ''' <returns>A list of virtual input columns represented as list items with lineageID, column name</returns>
    ''' <remarks></remarks>
    Protected Function GetListOfVirtualColumns(ByVal metadata As IDTSComponentMetaData100) As List(Of ListItem)
        ' The same duplicate rule as GetInputSchemaTable, so the displayed names match that
        ' table's column names.
        Dim duplicateColumns As List(Of String) = GetDuplicateColumnNames(metadata)
        Dim returnList As New List(Of ListItem)

        For Each col As IDTSVirtualInputColumn100 In metadata.InputCollection(0). _
                                                        GetVirtualInput. _
                                                        VirtualInputColumnCollection

            Dim inputName As String = col.Name
            If duplicateColumns.Contains(col.Name) Then
                inputName = String.Format("{0}.{1}", col.UpstreamComponentName, col.Name)
            End If

            ' Each item carries the LineageID as its Value, the form ColumnMapping.InputColumnID
            ' uses, and the display name as its Text.
            returnList.Add(New ListItem() With {.Value = col.LineageID.ToString, .Text = inputName})
        Next

        Return returnList
    End Function

    ''' <summary>
    ''' Loads virtual columns into the lookup edit repository item
    ''' </summary>
    ''' <param name="columns">The list of list items with lineageID, column name</param>
    ''' <param name="lookupEdit">The lookupedit control to load with the values</param>
    ''' <remarks></remarks>
    Protected Sub LoadVirtualColumnsIntoLookupEdit(ByVal columns As List(Of ListItem), ByVal lookupEdit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit)
        ' Clears existing columns first, so the method can be called again without piling up
        ' duplicates.
        lookupEdit.Columns.Clear()

        'Add Input Columns
        Dim inputColumns As New List(Of ListItem)
        ' Works on a copy, so the sort below does not reorder the caller's list.
        inputColumns.AddRange(columns.ToArray)
        ' Sorts alphabetically by display text with String.Compare, which is culture-aware.
        inputColumns.Sort(Function(x, y) String.Compare(x.Text, y.Text))
        ' The "<ignore>" entry goes at the top after sorting. Its empty Value matches the empty
        ' InputColumnID that ignored mappings use.
        inputColumns.Insert(0, New ListItem() With {.Value = "", .Text = "<ignore>"})

        With lookupEdit
            ' The LineageID column is registered but hidden. It exists so that ValueMember can
            ' return the ID while users see only the names.
            .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            .Columns(0).Visible = False
            .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Select Column"
            ' DisplayMember and ValueMember must match the property names of ListItem, "Text" and
            ' "Value", for the binding to the list to work.
            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = inputColumns
        End With
    End Sub

#End Region

End Class
