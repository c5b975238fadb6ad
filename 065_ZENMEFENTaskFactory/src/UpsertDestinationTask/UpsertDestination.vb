' Upserts pipeline rows into a SQL Server table as an Integration Services data flow destination.
' At design time it creates and upgrades its custom properties, checks the column mappings against
' the destination schema and keeps the external metadata columns in step with the table. At run
' time, PreExecute reads the settings, builds a temp table and the statements that move its rows
' into the live table, and can open an internal transaction. Each data buffer passed to
' ProcessInput is bulk written into the temp table; the insert, update, delete or merge statements
' then run, and the temp table is truncated. When a batch fails under RedirectRow, the buffer is
' replayed one row at a time so that failing rows reach the error output, and PostExecute commits
' the internal transaction only when the last data buffer succeeded.
#Region "Imports"

Imports System.ComponentModel
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Globalization

Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports GarbeNix.Common.Helper
Imports GarbeNix.TaskFactory
Imports ZENMEFEN.TaskFactory.Shared
Imports ZENMEFEN.TaskFactory.Shared.BasePipelineComponent


#End Region

Namespace UpsertDestinationTask

  ''' <summary>
  ''' PerformUpgrade reads CurrentVersion back through reflection and stamps it onto the metadata,
  ''' so raising it goes together with a matching version-guarded step there.
  ''' </summary>
  <DtsPipelineComponent(UITypeName:="ZENMEFEN.TaskFactory.UpsertDestinationTask.UI.UpsertDestinationUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47a" & _
                                      "cf905d0337c39", CurrentVersion:=13, DisplayName:="TF Upsert Destination", Description:="The upsert destination will take data from the source pipeline and conditionally insert or update into the destination.", ComponentType:=ComponentType.DestinationAdapter, IconResource:="ZENMEFEN.TaskFactory.Upsert.ico")>
  <EditorBrowsable(EditorBrowsableState.Never)>
  Public Class UpsertDestination
    Inherits BasePipelineComponent
    Implements IExtendedPipelineComponent

#Region "Private Variables"

    ''' <summary>
    ''' Obtained in AcquireConnections and shared by every command, the temp table helper and both
    ''' writers; ReleaseConnections closes it and sets it back to Nothing.
    ''' </summary>
    Private m_dbConnection As DbConnection = Nothing
    ''' <summary>
    ''' Internal transaction begun in SetRowCountPropertiesAndTransaction, or in
    ''' ProcessBufferInEachRowMode when none is open. It stays Nothing when an external transaction
    ''' is passed in or the internal one is turned off, and the Execute methods enlist their
    ''' commands in it only in the internal case.
    ''' </summary>
    Private m_Transaction As DbTransaction = Nothing
    ''' <summary>
    ''' Rebuilt from the input column properties in ReadCustomProperties; these mappings drive the
    ''' temp table layout and every generated statement.
    ''' </summary>
    Private m_ColumnMappings As IList(Of ColumnMapping) = Nothing
    ''' <summary>
    ''' Update-only mappings, passed with m_ColumnMappings to the update and merge statement
    ''' builders.
    ''' </summary>
    Private m_UpdateMappings As List(Of ColumnMapping) = Nothing
    ''' <summary>
    ''' Read from UPDATE_METHOD and passed to the update and merge statement builders.
    ''' </summary>
    Private m_UpsertUpdateMethod As Enums.UpsertUpdateMethod = Enums.UpsertUpdateMethod.BulkUpdate
    ''' <summary>
    ''' Set in ReadCustomProperties from the table property or the variable, depending on
    ''' AccessMode; the helper also derives the temp table name from it.
    ''' </summary>
    Private m_DestinationTableName As String = String.Empty
    ''' <summary>
    ''' Created in InitTempTable; it names the temp table and generates the insert, update, delete
    ''' and merge statements.
    ''' </summary>
    Private m_tempTableHelper As TempTableHelper
    ''' <summary>
    ''' In row flag mode ReadCustomProperties forces these switches on, and Upsert_ProcessBuffer can
    ''' then turn updates off again when no key column is mapped.
    ''' </summary>
    Private m_EnableInserts As Boolean = True
    Private m_EnableUpdates As Boolean = True
    ''' <summary>
    ''' Enables the delete statement; it is set only in row flag mode and follows the key check in
    ''' Upsert_ProcessBuffer.
    ''' </summary>
    Private m_hasDeleteStatement As Boolean = False
    ''' <summary>
    ''' Read from POST_UPDATE_COLUMN and passed to the update and merge builders.
    ''' </summary>
    Private m_PostUpdateColumn As String = String.Empty
    ''' <summary>
    ''' Writes whole buffers into the temp table; InitBulkWriter re-initialises the same instance,
    ''' and PostExecute disposes it.
    ''' </summary>
    Private ReadOnly m_BulkWriter As New BulkWriter()
    ''' <summary>
    ''' Writes one DataRow at a time; ProcessBufferInEachRowMode replaces it with a new instance
    ''' before each row-by-row pass.
    ''' </summary>
    Private m_RowByRowWriter As New RowByRowWriter()
    Private m_componentFireDebugStatements As Boolean = False 'This can be used for fire information statements during postexecute
    ''' <summary>
    ''' Reflects only the most recent data buffer: False while it runs and when it fails the
    ''' component. PostExecute reads it to decide whether to commit.
    ''' </summary>
    Private m_AllBufferProcessedSuccessfully As Boolean = False
    ''' <summary>
    ''' Running totals over all buffers of one execution, reset in ReadCustomProperties; the row
    ''' count variables receive these totals, not per-buffer counts.
    ''' </summary>
    Private m_RowsInsertedCount As Long = 0
    Private m_RowsUpdatedCount As Long = 0
    ''' <summary>
    ''' True when AcquireConnections receives a non-null transaction object. In that case no
    ''' internal transaction, savepoint, rollback or commit is used, and XACT_ABORT is switched on
    ''' instead.
    ''' </summary>
    Private m_UsingExternalTransaction As Boolean = False
    ''' <summary>
    ''' From TURN_OFF_INTERNAL_TRANSACTION; when True and no external transaction exists, statements
    ''' run on the bare connection with no savepoint, rollback or commit.
    ''' </summary>
    Private m_TurnOffInternalTransaction As Boolean = False
    ''' <summary>
    ''' Created only in row flag mode by ValidateRowFlagProperties; whether it is Nothing selects
    ''' the output id handed to the bulk writer in ProcessInput.
    ''' </summary>
    Private m_rowFlagColumnSettings As RowFlagColumnSettings = Nothing
    ''' <summary>
    ''' Standard or RowFlagCompare; RowFlagCompare forces insert, update and delete on and makes
    ''' ReadCustomProperties build the row flag settings.
    ''' </summary>
    Private m_UpsertMethod As Enums.UpsertMethod = Enums.UpsertMethod.Standard
    ''' <summary>
    ''' When True, one merge statement replaces the separate update, insert and delete statements in
    ''' Upsert_ProcessBuffer.
    ''' </summary>
    Private m_UseMergeStatement As Boolean = False
    ''' <summary>
    ''' Built in PreExecute with one entry per input column and its buffer index; used to copy
    ''' buffer rows into m_InputOutputDataTable for row-by-row writes.
    ''' </summary>
    Private m_InputOutputBufferLayout() As ColumnInfo
    Private m_InputOutputDataTable As DataTable
    ''' <summary>
    ''' Stays -1 until InitBulkWriter finds the ErrorDescription column in the input buffer; at -1
    ''' the row-by-row paths redirect rows without writing a message.
    ''' </summary>
    Private m_ErrorDescriptionColumnBufferIndex As Int32 = -1
    ''' <summary>
    ''' Id of the first output, read in PreExecute; rows that fail in row-by-row mode are directed
    ''' to it.
    ''' </summary>
    Private m_ErrorOutputID As Int32 = 0
    ''' <summary>
    ''' Scripts run through ExecuteSingleLineCommand before and after each data buffer; an empty
    ''' text runs nothing.
    ''' </summary>
    Private m_BeforeScriptText As String = String.Empty
    Private m_AfterScriptText As String = String.Empty
    ''' <summary>
    ''' Decide whether a SqlException from a script fails the component or only posts a warning.
    ''' </summary>
    Private m_FailComponentIfBeforeScriptThrowsException As Boolean = False
    Private m_FailComponentIfAfterScriptThrowsException As Boolean = False
    ''' <summary>
    ''' Table hint text passed to the insert, update and delete statement builders in InitTempTable.
    ''' </summary>
    Private m_TableHints As String
    ''' <summary>
    ''' Holds the normal insert statement while the insert-only row-by-row pass uses a per-row
    ''' statement; ChangeInserts puts it back.
    ''' </summary>
    Private m_InsertOnlyInsertStatementBackup As String = String.Empty
    ''' <summary>
    ''' The same savepoint name is reused for every buffer: ProcessInput saves it before writing and
    ''' Upsert_ProcessBuffer rolls back to it, so only the current buffer's work is undone.
    ''' </summary>
    Private Const BufferSavepointName As String = "UpsertBuffer"

#End Region

#Region "Properties"

    ''' <summary>
    '''   Gets the transaction.
    ''' </summary>
    Public ReadOnly Property Transaction() As DbTransaction Implements IExtendedPipelineComponent.Transaction
      Get
        Return m_Transaction
      End Get
    End Property

    ''' <summary>
    '''   Gets a value indicating whether [using external transaction].
    ''' </summary>
    ''' <value><c>true</c> if [using external transaction]; otherwise, <c>false</c>.</value>
    Public ReadOnly Property UsingExternalTransaction() As Boolean Implements IExtendedPipelineComponent.UsingExternalTransaction
      Get
        Return m_UsingExternalTransaction
      End Get
    End Property

    ''' <summary>
    '''   Gets db connection.
    ''' </summary>
    Public ReadOnly Property Connection() As DbConnection Implements IExtendedPipelineComponent.Connection
      Get
        Return m_dbConnection
      End Get
    End Property

    ''' <summary>
    '''   Gets the name of the temp table.
    ''' </summary>
    ''' <value>The name of the temp table.</value>
    Public ReadOnly Property TempTableName() As String Implements IExtendedPipelineComponent.TempTableName
      Get
        ' The helper derives the temp table name from the destination table name, and it is
        ' wrapped in square brackets here. m_tempTableHelper exists only after InitTempTable has
        ' run in PreExecute.
        Return String.Format(CultureInfo.InvariantCulture, "[{0}]", m_tempTableHelper.GetTempTableName(m_DestinationTableName))
      End Get
    End Property


#End Region

    ''' <summary>
    ''' These two methods expose the pipeline's static type mappings through the interface, so
    ''' objects that receive this component as an IExtendedPipelineComponent can convert buffer
    ''' types.
    ''' </summary>
    Friend Function BufferTypeToDataRecordType(ByVal type As DataType) As System.Type Implements IExtendedPipelineComponent.BufferTypeToDataRecordType
      Return PipelineComponent.BufferTypeToDataRecordType(type)
    End Function

    Friend Function ConvertBufferDataTypeToFitManaged(ByVal dt As DataType, ByRef isLong As Boolean) As DataType Implements IExtendedPipelineComponent.ConvertBufferDataTypeToFitManaged
      Return PipelineComponent.ConvertBufferDataTypeToFitManaged(dt, isLong)
    End Function

    ''' <summary>
    ''' Builds an empty DataTable with one nullable column per layout entry, named after the input
    ''' column. Each buffer type is first narrowed to one that managed code can hold and then mapped
    ''' to the .NET type a data record uses, so values read from the buffer fit the column; the
    ''' isLong result is not used.
    ''' </summary>
    Private Function GetInputOutputDataTable(ByVal colinfo As ColumnInfo()) As DataTable
      Dim dt As New DataTable()

      For Each ci As ColumnInfo In colinfo
        Dim isLong As Boolean = False
        dt.Columns.Add(ci.Name, BufferTypeToDataRecordType(ConvertBufferDataTypeToFitManaged(ci.DataType, isLong))).AllowDBNull = True
      Next

      Return dt
    End Function

    ''' <summary>
    ''' Maps each input column to its position in the input buffer through its lineage id, and a
    ''' negative lineage id gets buffer index -1. The array keeps the order of
    ''' InputColumnCollection, and FillErrorOutputTable copies values in that order.
    ''' </summary>
    Private Function GetInputOutputBufferLayout() As ColumnInfo()
      Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)
      Dim inputOutputBufferLayout As New List(Of ColumnInfo)()

      For Each inpcol As IDTSInputColumn100 In input.InputColumnCollection
        Dim ci As New ColumnInfo()

        Dim columnIndex As Int32 = inpcol.LineageID

        If columnIndex > -1 Then
          'get buffer index
          ci.BufferIndex = BufferManager.FindColumnByLineageID(input.Buffer, columnIndex)

        Else

          ci.BufferIndex = -1

        End If

        ci.Name = inpcol.Name
        ci.DataType = inpcol.DataType
        ci.Length = inpcol.Length
        ci.Precision = inpcol.Precision
        ci.Scale = inpcol.Scale
        ci.Length = inpcol.Length
        ci.CodePage = inpcol.CodePage


        inputOutputBufferLayout.Add(ci)
      Next

      Return inputOutputBufferLayout.ToArray()
    End Function

    ''' <summary>
    ''' A non-null trans means the package supplies the transaction, which switches off the
    ''' component's own transaction handling for the whole run.
    ''' </summary>
    Public Overrides Sub AcquireConnections(ByVal trans As Object)
      ' If the name of the component ends with '--DEBUG', turn on the debug information messages.
      If (Me.ComponentMetaData.Name.EndsWith("--DEBUG", StringComparison.Ordinal)) Then
        m_componentFireDebugStatements = True
        DebugMode = True
      End If

      m_UsingExternalTransaction = trans IsNot Nothing
      ' The connection returned for the DestinationConnection runtime connection is used by every
      ' later call until ReleaseConnections.
      m_dbConnection = GetConnection(trans, "DestinationConnection", False)
    End Sub


    ''' <summary>
    '''   This method called when a component is upgraded to a new version.
    ''' </summary>
    ''' <param name = "pipelineVersion">The pipeline version.</param>
    Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
      ' Get the task's version.
      Dim newComponentVersion As Integer = CType(Attribute.GetCustomAttribute(GetType(UpsertDestination), GetType(DtsPipelineComponentAttribute)), DtsPipelineComponentAttribute).CurrentVersion

      'update processing only when the component metadata is older than the component
      'future version upgraders will execute in order starting from here:

      If ComponentMetaData.Version < newComponentVersion Then

        ' Each step is guarded by the stored version, so older metadata passes through every later
        ' step in order. For example, metadata at version 5 skips the first blocks and runs
        ' Upgrade_ForUpsertVersion5 and 6. It gets an error output if it has none, runs steps 7
        ' and 8, gains the merge, script and table hint properties, and is then stamped with the
        ' current version.
        If Me.ComponentMetaData.Version = 1 Then
          'add the command timeout property
          SharedMethods.CreateCustomProperty(ComponentMetaData, "COMMAND_TIMEOUT", String.Empty, 0, "", True)
        End If

        ' Metadata from versions 1 to 3 gets the update method, action and post-update column
        ' properties, and its stored mappings are re-serialised.
        If Me.ComponentMetaData.Version >= 1 Then
          'add the update method settings and convert pre version 4 column mappings
          If ComponentMetaData.Version < 4 Then
            Upgrade_ForUpsertVersion3()
          End If

        End If


        'update the turn off internal transaction property
        If Me.ComponentMetaData.Version <= 4 Then
          ' Defaults to False, so upgraded packages keep using the internal transaction.
          SharedMethods.CreateCustomProperty(ComponentMetaData, "TURN_OFF_INTERNAL_TRANSACTION", String.Empty, False, "", True)
        End If

        'add the upsert method, row flag and access mode properties
        If Me.ComponentMetaData.Version <= 5 Then
          Upgrade_ForUpsertVersion5()
        End If

        'move the column mappings onto the input columns
        If Me.ComponentMetaData.Version <= 6 Then
          Upgrade_ForUpsertVersion6()
        End If

        ' Metadata with no output gets the error output here, attached to the first input;
        ' Upgrade_ForUpsertVersion7 below reads output 0 and depends on it.
        If Me.ComponentMetaData.OutputCollection.Count = 0 Then
          AddErrorOutput("Error Output", Me.ComponentMetaData.InputCollection(0).ID, 1)
        End If

        'upgrade for version seven, make sure the error description column exists
        If Me.ComponentMetaData.Version < 7 Then
          Upgrade_ForUpsertVersion7()
        End If

        If Me.ComponentMetaData.Version < 8 Then
          Upgrade_ForUpsertVersion8()
        End If

        'create the merge statement option property
        If Me.ComponentMetaData.Version < 9 Then
          ' Defaults to False, so upgraded packages keep running separate insert and update
          ' statements.
          SharedMethods.CreateCustomProperty(ComponentMetaData, "Use Merge Statement", "Use a merge statement for the insert and updates instead of two seperate insert and update statements", False, "", True)
        End If

        'adds the before and after script properites
        If Me.ComponentMetaData.Version < 12 Then
          ' The scripts default to empty, which BeforeScript and AfterScript treat as nothing to
          ' run; the two failure switches default to warnings only.
          SharedMethods.CreateCustomProperty(ComponentMetaData, "Before Script", "The script to run before each buffer is sent to the destination", String.Empty, "", True)
          SharedMethods.CreateCustomProperty(ComponentMetaData, "After Script", "The script to run after each buffer is sent to the destination", String.Empty, "", True)
          SharedMethods.CreateCustomProperty(ComponentMetaData, "Fail Component If Before Script Throws Exception", "Set to true if you want the component to fail if the before script throws an exception.", False, "", True)
          SharedMethods.CreateCustomProperty(ComponentMetaData, "Fail Component If After Script Throws Exception", "Set to true if you want the component to fail if the after script throws an exception.", False, "", True)
        End If

        'create the table hints property
        If Me.ComponentMetaData.Version < 13 Then
          ' Defaults to empty, and the value is passed unchanged to the statement builders in
          ' InitTempTable.
          SharedMethods.CreateCustomProperty(ComponentMetaData, "Table Hint", "Allows you to set a table hint for the destination table (e.g. NOLOCK - SNAPSHOT).", String.Empty, "", True)
        End If

      End If

      ' Update the version of the component
      Me.ComponentMetaData.Version = newComponentVersion
    End Sub

    ''' <summary>
    ''' Adds the custom temp table properties and rewrites stored variable names into
    ''' namespace-qualified form. A name whose variable is found gets that variable's namespace as
    ''' prefix, and any other name gets User. For example, RowCount of a variable in the User
    ''' namespace becomes User::RowCount. Empty values and the &lt;Select Variable&gt; placeholder
    ''' stay untouched, and the open rowset variable is rewritten only when AccessMode is 1.
    ''' </summary>
    Private Sub Upgrade_ForUpsertVersion8()
      'adds the temp table settings
      SharedMethods.CreateCustomProperty(ComponentMetaData, "Use Custom Temp Table", "Indicates the Upsert destination will use a custom definition for it's temp table creation", False, "", True)

      SharedMethods.CreateCustomProperty(ComponentMetaData, "Custom Temp Table Definition", "Definition of the custom temp table script", String.Empty, "", True)

      ' 
      ' Set any variable to namespace qualified
      If CInt(ComponentMetaData.CustomPropertyCollection("AccessMode").Value) = 1 Then
        Dim p As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("OpenRowsetVariable")
        If DoesPropertyHaveValue(p) Then
          If p.Value.ToString() <> "<Select Variable>" Then
            Dim var As IDTSVariable100 = GetVariable(p.Value.ToString())
            If var IsNot Nothing Then
              SharedMethods.SetCustomProperty(ComponentMetaData.CustomPropertyCollection, "OpenRowsetVariable", String.Format(CultureInfo.InvariantCulture, "{0}::{1}", var.Namespace, p.Value))
            Else
              SharedMethods.SetCustomProperty(ComponentMetaData.CustomPropertyCollection, "OpenRowsetVariable", String.Format(CultureInfo.InvariantCulture, "User::{0}", p.Value))
            End If
          End If
        End If
      End If

      If DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE")) Then
        If ComponentMetaData.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE").Value.ToString <> "<Select Variable>" Then
          Dim var As IDTSVariable100 = GetVariable(ComponentMetaData.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE").Value.ToString())
          If var IsNot Nothing Then
            SharedMethods.SetCustomProperty(ComponentMetaData.CustomPropertyCollection, "INSERT_ROWS_COUNT_VARIABLE", String.Format(CultureInfo.InvariantCulture, "{0}::{1}", var.Namespace, ComponentMetaData.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE").Value))
          Else
            SharedMethods.SetCustomProperty(ComponentMetaData.CustomPropertyCollection, "INSERT_ROWS_COUNT_VARIABLE", String.Format(CultureInfo.InvariantCulture, "User::{0}", ComponentMetaData.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE").Value))
          End If
        End If
      End If

      If DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE")) Then
        If ComponentMetaData.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE").Value.ToString <> "<Select Variable>" Then
          Dim var As IDTSVariable100 = GetVariable(ComponentMetaData.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE").Value.ToString())
          If var IsNot Nothing Then
            SharedMethods.SetCustomProperty(ComponentMetaData.CustomPropertyCollection, "UPDATE_ROWS_COUNT_VARIABLE", String.Format(CultureInfo.InvariantCulture, "{0}::{1}", var.Namespace, ComponentMetaData.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE").Value))
          Else
            SharedMethods.SetCustomProperty(ComponentMetaData.CustomPropertyCollection, "UPDATE_ROWS_COUNT_VARIABLE", String.Format(CultureInfo.InvariantCulture, "User::{0}", ComponentMetaData.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE").Value))
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' Creates a 1024-character Unicode ErrorDescription column on the error output when none
    ''' exists, the same column ProvideComponentProperties creates, so InitBulkWriter can find it by
    ''' name.
    ''' </summary>
    Private Sub Upgrade_ForUpsertVersion7()
      'do we have an error description column
      Dim found As Boolean = False

      For Each outcol As IDTSOutputColumn100 In Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection
        Select Case outcol.Name
          Case "ErrorDescription"
            found = True
            Exit For
        End Select
      Next

      If Not found Then
        'we need to create the error column
        Dim newCol As IDTSOutputColumn100 = Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
        newCol.Name = "ErrorDescription"
        newCol.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)

      End If
    End Sub

    ''' <summary>
    ''' Adds the upsert method property, defaulting to Standard, the row flag column and its four
    ''' flag values, all empty, and the access mode, defaulting to Table, with its open rowset
    ''' variable.
    ''' </summary>
    Private Sub Upgrade_ForUpsertVersion5()

      'adds the upsert method, row flag and access mode properties
      SharedMethods.CreateCustomProperty(ComponentMetaData, "UPSERT_METHOD", String.Empty, Enums.UpsertMethod.Standard, "", True).TypeConverter = GetType(Enums.UpsertMethod).AssemblyQualifiedName()


      Dim calc As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN", String.Empty, String.Empty, "", True)

      Dim insertValue As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_INSERT_VALUE", String.Empty, String.Empty, "", True)

      Dim deleteValue As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_DELETE_VALUE", String.Empty, String.Empty, "", True)


      Dim rejectValue As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_REJECT_VALUE", String.Empty, String.Empty, "", True)


      Dim updateValue As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_UPDATE_VALUE", String.Empty, String.Empty, "", True)

      SharedMethods.CreateCustomProperty(ComponentMetaData, "AccessMode", String.Empty, Enums.UpsertAccessModeEnum.Table, "", True).TypeConverter = GetType(Enums.UpsertAccessModeEnum).AssemblyQualifiedName()

      SharedMethods.CreateCustomProperty(ComponentMetaData, "OpenRowsetVariable", String.Empty, String.Empty, "", True)

    End Sub

    ''' <summary>
    ''' Adds the update method, action, post-update column and internal transaction properties with
    ''' their defaults, and rewrites the stored mappings in the current serialised form.
    ''' </summary>
    Private Sub Upgrade_ForUpsertVersion3()
      Dim mappingsPropertyOld As IDTSCustomProperty100

      'add the update method property
      Dim updateMethod As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "UPDATE_METHOD", String.Empty, Enums.UpsertUpdateMethod.BulkUpdate, "", True)
      updateMethod.TypeConverter = GetType(Enums.UpsertUpdateMethod).AssemblyQualifiedName()

      SharedMethods.CreateCustomProperty(ComponentMetaData, "ACTION_INSERT", String.Empty, True, "", True)

      Dim actionUpdate As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ACTION_UPDATE", String.Empty, True, "", True)

      Dim columnMappingsUpdateMethod As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "COLUMN_MAPPINGS_UPDATE_METHOD", String.Empty, "", "", True)

      columnMappingsUpdateMethod.TypeConverter = GetType(List(Of ColumnMapping)).AssemblyQualifiedName()

      Dim postUpdateColumn As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "POST_UPDATE_COLUMN", String.Empty, "", "", True)

      ' Try to deserialize the old mappings in case they've been changed with 4.0.8
      ' especially under BIDS HELPER as this would save it over the mappings with old serialize values
      mappingsPropertyOld = Me.ComponentMetaData.CustomPropertyCollection("COLUMN_MAPPINGS")
      ' Old mappings are parsed by the XML converter and written back with SerializeListObject, so
      ' Upgrade_ForUpsertVersion6 can deserialise them later; null or empty values stay as they
      ' are.
      If mappingsPropertyOld.Value IsNot Nothing Then
        If Not String.IsNullOrEmpty(mappingsPropertyOld.Value) Then
          Dim list As IList(Of ColumnMapping) = SharedMethods.ConvertXMLIntoMappings(mappingsPropertyOld.Value)
          ' Save them over the old mappings
          Me.ComponentMetaData.CustomPropertyCollection("COLUMN_MAPPINGS").Value = SharedMethods.SerializeListObject(list)
        End If
      End If

      Dim turnOffInternalTransaction As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "TURN_OFF_INTERNAL_TRANSACTION", String.Empty, False, "", True)

    End Sub

    ''' <summary>
    ''' Moves the mappings held in the COLUMN_MAPPINGS property onto the input columns as custom
    ''' properties, links each one to an external metadata column, and then deletes COLUMN_MAPPINGS.
    ''' Nothing happens when the property is missing or empty.
    ''' </summary>
    Private Sub Upgrade_ForUpsertVersion6()
      Dim prop As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "COLUMN_MAPPINGS")

      If prop IsNot Nothing Then
        If Not String.IsNullOrEmpty(System.Convert.ToString(prop.Value, CultureInfo.InvariantCulture)) Then
          Dim list As List(Of ColumnMapping) = SharedMethods.DeserializeListObject(Of ColumnMapping)(prop.Value.ToString)
          Dim updateList As List(Of ColumnMapping) = Nothing
          ' The update mapping list is optional and stays Nothing when its property is empty; then
          ' no per-column update settings are written.
          Dim updateMethodProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("COLUMN_MAPPINGS_UPDATE_METHOD")
          If updateMethodProp IsNot Nothing Then
            If Not String.IsNullOrEmpty(Convert.ToString(updateMethodProp.Value, CultureInfo.InvariantCulture)) Then
              updateList = SharedMethods.DeserializeListObject(Of ColumnMapping)(updateMethodProp.Value.ToString)
            End If
          End If

          'add destination columns
          Dim vinput As IDTSVirtualInput100 = Me.ComponentMetaData.InputCollection(0).GetVirtualInput
          Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection(0)
          ' BulkUpdate is assumed when UPDATE_METHOD is missing or has no value.
          Dim updateMethod As Enums.UpsertUpdateMethod = Enums.UpsertUpdateMethod.BulkUpdate
          Dim updateMethodSetting As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("UPDATE_METHOD")
          If updateMethodSetting IsNot Nothing AndAlso updateMethodSetting.Value IsNot Nothing Then
            updateMethod = CType(updateMethodSetting.Value, Enums.UpsertUpdateMethod)
          End If
          'process the columns
          For Each m As ColumnMapping In list
            Dim damc As IDTSInputColumn100
            damc = Nothing
            ' The lookup throws for an unknown name, so the error is swallowed and damc stays
            ' Nothing. The column is then taken from the virtual input and selected as read-only.
            Try
              damc = Me.ComponentMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByName("", m.InputColumn)
            Catch
            End Try

            If damc Is Nothing Then
              Try
                Dim vinputcol As IDTSVirtualInputColumn100 = vinput.VirtualInputColumnCollection.GetVirtualInputColumnByName("", m.InputColumn)
                damc = SetUsageType(input.ID, vinput, vinputcol.LineageID, DTSUsageType.UT_READONLY)
              Catch
              End Try
            End If

            ' A mapping whose input column can't be resolved either way is dropped with an
            ' information message, and no input column receives it.
            If damc Is Nothing Then
              Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, String.Format(CultureInfo.CurrentCulture, "Could not find input column '{0}' when upgrading the component. It will be removed from the column mappings", m.InputColumn), "", 0, False)
            Else
              ' <ignore> as destination means the column is unmapped, so it is set back to ignored
              ' and gets no mapping properties.
              If m.DestinationColumn = "<ignore>" Then
                Dim input1 As IDTSInputColumn100 = SetUsageType(input.ID, vinput, damc.LineageID, DTSUsageType.UT_IGNORED)
              Else

                ' An external column with the same name is reused when the indexer finds one. When
                ' the indexer throws, a new external column is created with the input column's
                ' type, length, precision, scale and code page, and linked to it.
                Try
                  Dim col As IDTSExternalMetadataColumn100 = input.ExternalMetadataColumnCollection(m.DestinationColumn)
                  damc.ExternalMetadataColumnID = col.ID
                Catch
                  Dim col As IDTSExternalMetadataColumn100 = input.ExternalMetadataColumnCollection.New
                  col.Name = m.DestinationColumn
                  col.DataType = damc.DataType
                  col.Length = damc.Length
                  col.Precision = damc.Precision
                  col.Scale = damc.Scale
                  col.CodePage = damc.CodePage
                  damc.ExternalMetadataColumnID = col.ID
                End Try

                'store the mapping settings on the input column
                SharedMethods.CreateCustomPropertyInCollection(damc.CustomPropertyCollection, "DestinationColumn", "Destination column name", "", "", True, False).Value = m.DestinationColumn
                SharedMethods.CreateCustomPropertyInCollection(damc.CustomPropertyCollection, "IsKeyColumn", "Is Column A Key", "", "", True, False).Value = m.IsKey
                SharedMethods.CreateCustomPropertyInCollection(damc.CustomPropertyCollection, "IsIdentityColumn", "Is Column An Identity Column", "", "", True, False).Value = m.IsDestinationIdentity

                ' Per-column update settings are copied only for update methods other than
                ' BulkUpdate, and only when the old update mapping list could be read.
                If updateMethod <> Enums.UpsertUpdateMethod.BulkUpdate AndAlso updateList IsNot Nothing Then
                  AddUpdateMappingProperties(m, damc, updateList)
                End If
              End If
            End If

          Next
          'remove the old property
          Me.ComponentMetaData.CustomPropertyCollection.RemoveObjectByID(prop.ID)
        End If
      End If
    End Sub

    ''' <summary>
    ''' Acts on the first update mapping whose input column name matches, and then stops.
    ''' UseAsUpdateMatchColumn takes the key flag of the update mapping. UpdateMethodDestinationColumn
    ''' is set only when the update mapping has a destination, and it takes that destination.
    ''' </summary>
    Private Shared Sub AddUpdateMappingProperties(ByVal mapping As ColumnMapping, ByVal inputColumn As IDTSInputColumn100, ByVal updateMappings As List(Of ColumnMapping))
      For Each updateMapping As ColumnMapping In updateMappings
        If updateMapping.InputColumn = inputColumn.Name Then
          SharedMethods.CreateCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "UseAsUpdateMatchColumn", "Set to true if the column will be used as a column match during updates", "", "", True, False).Value = updateMapping.IsKey

          If String.IsNullOrEmpty(updateMapping.DestinationColumn) Then
            Exit For
          End If

          SharedMethods.CreateCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "UpdateMethodDestinationColumn", "Update Method Destination Column", "", "", True, False).Value = updateMapping.DestinationColumn
          Return
        End If
      Next
    End Sub

    ''' <summary>
    ''' Closes the connection opened for this run and clears the field; Validate and
    ''' ReinitializeMetaData skip their database work while it is Nothing.
    ''' </summary>
    Public Overrides Sub ReleaseConnections()
      If m_dbConnection IsNot Nothing Then
        Dim conn As IDTSRuntimeConnection100 = Me.ComponentMetaData.RuntimeConnectionCollection("DestinationConnection")
        If TypeOf m_dbConnection Is DbConnection Then
          m_dbConnection.Close()
        Else
          conn.ConnectionManager.ReleaseConnection(m_dbConnection)
        End If
      End If
      m_dbConnection = Nothing
    End Sub

    ''' <summary>
    '''   This method called when a component is added to the data flow task.
    '''   Use it to add default inputs, outputs, and custom properties to the component.
    '''   This method enables one-time initialization of component properties.
    '''   This is different from the ComponentAttribute.NewInstance property which is set
    '''   if the component can be called by other components to create new instances of itself.
    ''' </summary>
    Public Overrides Sub ProvideComponentProperties()

      'remove all properties, inputs and outputs. This allows all properties and input/output 
      'columns to be recreated in the event they were changed when the component fails validation
      'or a component configuration is reapplied to the pipeline after component configuration.
      Me.RemoveAllInputsOutputsAndCustomProperties()

      ComponentMetaData.Name = "TF Upsert Destination"
      ComponentMetaData.Description = "The Upsert Destination takes input data coming from the pipeline and then conditionally inserts, updates or deletes data from the destination."
      ComponentMetaData.ContactInfo = "Upsert Destinaton; GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.vendor.example;support@vendor.example"

      CreateCustomProperties()

      'set the component version
      SetComponentVersion()

      'remove all runtime connections
      Me.ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

      'add the runtime connection
      Dim nc As IDTSRuntimeConnection100 = Me.ComponentMetaData.RuntimeConnectionCollection.New()
      ' Every database call looks up the runtime connection by this exact name.
      nc.Name = "DestinationConnection"
      nc.Description = "Connection for the destination"

      'Add an input to the component.
      Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection.New()
      input.Name = "Input"
      ' HasSideEffects keeps the pipeline from removing this input as unused, because the
      ' component has no downstream consumers of its rows.
      input.HasSideEffects = True

      'set the use external metadata setting
      input.ExternalMetadataColumnCollection.IsUsed = True

      'add the error row disposition
      input.ErrorOrTruncationOperation = "Error or Truncation"
      ' Failing the component is the default; ProcessInput falls back to row-by-row redirection
      ' only when the disposition is changed to RedirectRow.
      input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent


      'add the error output
      AddErrorOutput("Error Output", Me.ComponentMetaData.InputCollection(0).ID, 1)

      'create the error description column
      Dim newCol As IDTSOutputColumn100 = Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
      newCol.Name = "ErrorDescription"
      ' Receives the exception message for each redirected row; InitBulkWriter looks up its buffer
      ' index by the name ErrorDescription.
      newCol.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)

      ' Dispositions must be enabled for the input's error row disposition and the error output to
      ' take effect.
      Me.ComponentMetaData.UsesDispositions = True
      Me.ComponentMetaData.ValidateExternalMetadata = True
    End Sub

    ''' <summary>
    ''' Creates every run-time setting with its default value. ReadCustomProperties indexes these by
    ''' name, so each property added here also needs a version-guarded step in PerformUpgrade for
    ''' metadata saved before it.
    ''' </summary>
    Private Sub CreateCustomProperties()
      ' 
      ' Setup component custom properties.
      Dim destinationTable As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "DESTINATION_TABLE_NAME", String.Empty, "", "", True)

      Dim enableIdentityInsert As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ENABLE_IDENTITY_INSERT", String.Empty, False, "", True)

      Dim insertRowsCount As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "INSERT_ROWS_COUNT_VARIABLE", String.Empty, "", "", True)

      Dim updateRowsCount As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "UPDATE_ROWS_COUNT_VARIABLE", String.Empty, "", "", True)

      SharedMethods.CreateCustomProperty(ComponentMetaData, "COMMAND_TIMEOUT", String.Empty, 0, "", True)

      SharedMethods.CreateCustomProperty(ComponentMetaData, "UPDATE_METHOD", String.Empty, Enums.UpsertUpdateMethod.BulkUpdate, "", True).TypeConverter = GetType(Enums.UpsertUpdateMethod).AssemblyQualifiedName()

      Dim actionUpdate As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ACTION_UPDATE", String.Empty, True, "", True)

      Dim actionInsert As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ACTION_INSERT", String.Empty, True, "", True)

      Dim postUpdateColumn As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "POST_UPDATE_COLUMN", String.Empty, "", "", True)

      Dim turnOffInternalTransaction As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "TURN_OFF_INTERNAL_TRANSACTION", String.Empty, False, "", True)

      Dim rowFlagCustomProperty As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN", String.Empty, String.Empty, "", True)

      Dim insertValue As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_INSERT_VALUE", String.Empty, String.Empty, "", True)

      Dim deleteValue As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_DELETE_VALUE", String.Empty, String.Empty, "", True)

      SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_REJECT_VALUE", String.Empty, String.Empty, "", True)

      Dim updateValue As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_UPDATE_VALUE", String.Empty, String.Empty, "", True)

      SharedMethods.CreateCustomProperty(ComponentMetaData, "OpenRowsetVariable", String.Empty, String.Empty, "", True)

      SharedMethods.CreateCustomProperty(ComponentMetaData, "AccessMode", String.Empty, Enums.UpsertAccessModeEnum.Table, "", True).TypeConverter = GetType(Enums.UpsertAccessModeEnum).AssemblyQualifiedName()

      SharedMethods.CreateCustomProperty(ComponentMetaData, "UPSERT_METHOD", String.Empty, Enums.UpsertMethod.Standard, "", True).TypeConverter = GetType(Enums.UpsertMethod).AssemblyQualifiedName()

      SharedMethods.CreateCustomProperty(ComponentMetaData, "Use Custom Temp Table", "Indicates the Upsert destination will use a custom definition for it's temp table creation", False, "", True)

      SharedMethods.CreateCustomProperty(ComponentMetaData, "Custom Temp Table Definition", "Definition of the custom temp table script", String.Empty, "", True)

      Dim prop As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "Use Merge Statement", "Use a merge statement for the insert and updates instead of two seperate insert and update statements", False, "", True)
      '
      'create the before and after scripts properties
      Dim beforeScript As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "Before Script", "The script to run before each buffer is sent to the destination", String.Empty, "", True)
      Dim afterScript As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "After Script", "The script to run after each buffer is sent to the destination", String.Empty, "", True)
      Dim failComponentIfBeforeScriptThrowsException As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "Fail Component If Before Script Throws Exception", "Set to true if you want the component to fail if the before script throws an exception.", False, "", True)
      Dim failComponentIfAfterScriptThrowsException As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "Fail Component If After Script Throws Exception", "Set to true if you want the component to fail if the after script throws an exception.", False, "", True)


      'create the table hints
      Dim tableHints As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "Table Hint", "Allows you to set a table hint for the destination table (e.g. NOLOCK - SNAPSHOT).", String.Empty, "", True)

    End Sub

    ''' <summary>
    '''   This method is called after all the metadata for inputs, outputs, and connections has been
    '''   specified. A component can perform whatever validation it requires at this time.
    ''' </summary>
    ''' <returns>
    '''   A value from the DTSValidationStatus enumeration. A component can return
    '''   DTSValidationStatus.VS_ISVALID if validation is successful, DTSValidationStatus.VS_ISBROKEN
    '''   if the metadata is incomplete and prevents a successful execution, or
    '''   DTSValidationStatus.VS_NEEDSNEWMETADATA if the metadata of the component needs to be
    ''' </returns>
    Public Overrides Function Validate() As DTSValidationStatus

      Licensing.CheckLicense("IsUpsertDestinationEnabled")

      'check the number of inputs
      If Me.ComponentMetaData.InputCollection.Count <> 1 Then
        ' Too many/few inputs
        ErrorSupport.FireErrorWithArgs(-1073548540, False, New Object() {"Incorrect number of inputs. Only one is allowed"})
        Return DTSValidationStatus.VS_ISBROKEN
      End If

      ' Configuration is checked before any database access; the first problem found is fired as
      ' an error and the component is reported broken.
      Dim connError As String = ValidateConnectionMappingsAndAccessMode()
      If connError.Length > 0 Then

        ErrorSupport.FireErrorWithArgs(-1073548540, False, New Object() {connError})
        Return DTSValidationStatus.VS_ISBROKEN

      End If

      'check if the metadata is valid
      If Not Me.ComponentMetaData.AreInputColumnsValid Then
        ' Invalid input columns make the designer request new metadata instead of marking the
        ' component broken.
        Return DTSValidationStatus.VS_NEEDSNEWMETADATA
      End If

      'get the destination table name
      Dim accessMode As Integer = CInt(Me.ComponentMetaData.CustomPropertyCollection("AccessMode").Value)
      Dim destinationTableName As String = String.Empty

      ' AccessMode 0 takes the table name from DESTINATION_TABLE_NAME; any other value takes the
      ' current value of the variable named in OpenRowsetVariable.
      If accessMode = 0 Then
        Dim prop As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")

        If DoesPropertyHaveValue(prop) Then
          destinationTableName = prop.Value.ToString()
        End If
      Else
        Dim prop As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("OpenRowsetVariable")

        If DoesPropertyHaveValue(prop) Then
          destinationTableName = GetVariableValue(prop.Value.ToString()).ToString()
        End If
      End If

      ' The schema checks need an acquired connection, so validation ends as valid here when there
      ' is none.
      If Me.m_dbConnection Is Nothing Then
        Return DTSValidationStatus.VS_ISVALID
      End If

      ' Test if external metadata is validated
      If Not Me.ComponentMetaData.ValidateExternalMetadata Then
        Return MyBase.Validate()
      End If

      'create a temp table helper
      Dim tempTableHelper As New TempTableHelper(m_dbConnection, GetConnectionManager("DestinationConnection"))

      Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection(0)

      Dim dt As DataTable

      'check to see if the table exists
      Try

        ' A failure to read the destination schema, such as a table that does not exist, marks the
        ' component broken, while the column checks below only warn.
        dt = GetDestinationSchemaTable(destinationTableName, "DestinationConnection", m_dbConnection)

      Catch ex As Exception
        ErrorSupport.FireErrorWithArgs(-1073548540, False, New Object() {ex.Message})
        Return DTSValidationStatus.VS_ISBROKEN
      End Try

      'check for columns from metadata not in database
      ValidateMetadataToDatabaseColumns(destinationTableName, input, dt)

      'check for columns from database not in metadata
      ValidateDatabaseToMetadataColumns(destinationTableName, input, dt)

      'validate the rowflag column
      Dim upsertMethodProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("UPSERT_METHOD")

      Dim upsertMethod As Enums.UpsertMethod = Enums.UpsertMethod.Standard

      If upsertMethodProp IsNot Nothing Then

        If upsertMethodProp.Value IsNot Nothing Then

          upsertMethod = CType(upsertMethodProp.Value, Enums.UpsertMethod)

        End If

      End If

      ' The identity insert checks in ValidateRowFlagColumn run only in row flag mode.
      If upsertMethod = Enums.UpsertMethod.RowFlagCompare Then

        ValidateRowFlagColumn(destinationTableName)

      End If

      ValidateInputs()

      ValidateTempTableScripts(upsertMethod, tempTableHelper)

      Return MyBase.Validate()

    End Function

    ''' <summary>
    ''' With a custom temp table script, warns when the helper can find no table name in it. In row
    ''' flag mode it also warns when the row flag column name does not occur in the script text, and
    ''' that check is a plain case-sensitive substring test.
    ''' </summary>
    Private Sub ValidateTempTableScripts(ByVal upsertMethod As Enums.UpsertMethod, ByVal tt As TempTableHelper)
      Dim m_useCustomTempTable As Boolean = Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection("Use Custom Temp Table").Value, CultureInfo.InvariantCulture)

      If m_useCustomTempTable Then
        'validate the custom temp table scripts
        Dim customTempTableScript As String = Me.ComponentMetaData.CustomPropertyCollection("Custom Temp Table Definition").Value.ToString()

        If String.IsNullOrEmpty(tt.GetTableFromScript(customTempTableScript)) Then
          'can't determine a temp table name
          Me.ComponentMetaData.FireWarning(9, Me.ComponentMetaData.Name, "Could not determine temp table name from the script. Please verify the name of the table exists in the script.", "", 0)
        End If

        'do special validation for row flag mode
        If upsertMethod = Enums.UpsertMethod.RowFlagCompare Then
          Dim rowColumn As String = Me.ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN").Value.ToString()

          If Not String.IsNullOrEmpty(rowColumn) Then
            If Not customTempTableScript.Contains(rowColumn) Then

              Me.ComponentMetaData.FireWarning(9, Me.ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "The row flag column '{0}' was not found in the Custom Temp Table Definition. This will cause a failure when upsert is run. Add the row flag column '{0}' to the script.", rowColumn), "", 0)

            End If
          End If

        End If

      End If
    End Sub


    ''' <summary>
    ''' For each mapped input column, warns when both sides are strings and the external column is
    ''' shorter. For example, a DT_WSTR input of 100 mapped to an external column of 50 gets a
    ''' truncation warning; STR and WSTR count alike, so a STR to WSTR mapping is checked too.
    ''' </summary>
    Private Sub ValidateInputs()
      For Each inputColumn As IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection
        If inputColumn.ExternalMetadataColumnID > 0 Then
          Dim ecol As IDTSExternalMetadataColumn100 = (From x As IDTSExternalMetadataColumn100 In Me.ComponentMetaData.InputCollection(0).ExternalMetadataColumnCollection Where x.ID = inputColumn.ExternalMetadataColumnID Select x).FirstOrDefault


          If ecol IsNot Nothing Then

            If (ecol.DataType = DataType.DT_STR OrElse ecol.DataType = DataType.DT_WSTR) AndAlso (inputColumn.DataType = DataType.DT_STR OrElse inputColumn.DataType = DataType.DT_WSTR) AndAlso Not ecol.Length >= inputColumn.Length Then
              Me.ComponentMetaData.FireWarning(9, Me.ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "The length of external metadata column {0} is {1}. This is less than the length of the input column {2} of {3}. This will most likely cause truncation errors.", ecol.Name, ecol.Length, inputColumn.Name, inputColumn.Length), "", 0)
            End If
          End If
        End If
      Next
    End Sub

    ''' <summary>
    ''' Compares the mapped identity column with ENABLE_IDENTITY_INSERT and warns on a mismatch in
    ''' either direction: an identity column mapped while the setting is off, or the setting on
    ''' while no mapped identity column exists.
    ''' </summary>
    Private Sub ValidateRowFlagColumn(ByVal destinationTableName As String)
      Dim createMappings As List(Of ColumnMapping) = Me.CreateColumnMappingsFromMetadata
      If createMappings IsNot Nothing Then
        Dim enableIdentityInsert As Boolean = Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection("ENABLE_IDENTITY_INSERT").Value, CultureInfo.InvariantCulture)

        Dim identity As ColumnMapping = (From m In createMappings Where m.IsDestinationIdentity And m.InputColumn <> "<ignore>" Select m).FirstOrDefault

        If identity IsNot Nothing Then
          If enableIdentityInsert = False Then
            Me.ComponentMetaData.FireWarning(9, Me.ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "The identity column '{0}' is mapped and 'Enable Identity Insert' set to false. This may cause errors during execution if you have not executed 'SET IDENTITY_INSERT {1} off' before executing Upsert Destination.", identity.DestinationColumn, destinationTableName), "", 0)
          End If
        Else
          If enableIdentityInsert Then
            Me.ComponentMetaData.FireWarning(9, Me.ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "The 'Enable Identity Insert' property is set to true. This may cause errors during execution if '{0}' has an identity column and have not executed 'SET IDENTITY_INSERT {0} on'  before executing Upsert Destination or do not have an identity column defined on '{0}'.", destinationTableName), "", 0)
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' Lists the table columns that have no external metadata column, comparing names
    ''' case-insensitively. A column is listed only if its type converts to a pipeline type;
    ''' GetDtsTypeFromDataRecord throws UnexpectedColumnTypeException for other types, and those
    ''' columns are dropped. All listed names go into one warning.
    ''' </summary>
    Private Sub ValidateDatabaseToMetadataColumns(ByVal destinationTableName As String, ByVal input As IDTSInput100, ByVal dt As DataTable)
      Dim colDataType As DataType
      Dim r_length As Integer
      Dim precision As Integer
      Dim scale As Integer
      Dim codepage As Integer

      Dim rows As List(Of DataRow) = (From r In dt Select r).ToList
      Dim mcol As New List(Of String)()

      'get a list of columns in the database not in metadata
      For Each row As DataRow In rows
        Dim columnName As String = row("ColumnName").ToString
        Dim exists As Boolean = False

        For Each exCol As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
          If exCol.Name.ToLower(CultureInfo.CurrentCulture) = columnName.ToLower(CultureInfo.CurrentCulture) Then
            'matching col exists
            exists = True
            Exit For
          End If
        Next

        If Not exists Then
          Try
            'only report columns with a supported data type
            SharedMethods.GetDtsTypeFromDataRecord(row, True, colDataType, r_length, precision, scale, codepage)
            mcol.Add(columnName)
          Catch ex As UnexpectedColumnTypeException
          End Try
        End If
      Next

      'print out a list of new column names
      If mcol.Count > 0 Then
        Me.ComponentMetaData.FireWarning(9, Me.ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "There are new columns from the destination table '{0}' that should to be added to the Upsert Destination. The new column(s) are '{1}'", destinationTableName, String.Join(",", mcol.ToArray)), "", 0)
      End If
    End Sub

    ''' <summary>
    ''' Each external column is looked up in the schema table through a quoted DataTable.Select
    ''' filter, so single quotes are doubled: O'Brien becomes 'O''Brien'. Missing columns are
    ''' collected into one warning, and differences in length, precision or scale raise separate
    ''' warnings.
    ''' </summary>
    Private Sub ValidateMetadataToDatabaseColumns(ByVal destinationTableName As String, ByVal input As IDTSInput100, ByVal dt As DataTable)
      Dim missingColumns As New List(Of String)()

      'do validation of col data types
      For Each exCol As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
        'check and see if the column exists

        Dim dbColDefinition() As DataRow = dt.Select("ColumnName = '" + exCol.Name.Replace("'", "''") + "'")

        If dbColDefinition.Count = 0 Then
          'can't find a database column to match metadata column
          missingColumns.Add(exCol.Name)
        Else
          Dim colDataType As DataType
          Dim length As Integer
          Dim precision As Integer
          Dim scale As Integer
          Dim codepage As Integer

          SharedMethods.GetDtsTypeFromDataRecord(dbColDefinition(0), True, colDataType, length, precision, scale, codepage)

          'if the length is different and its a string or a wstring generate a warning
          If exCol.Length <> length Then
            'check if the external column is a string
            If exCol.DataType = DataType.DT_WSTR OrElse exCol.DataType = DataType.DT_STR Then
              ' A length warning is raised only when the external string column is longer than the
              ' database column; a shorter one passes here.
              If exCol.Length > length Then

                Me.ComponentMetaData.FireWarning(9, Me.ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "The external metadata column '{0}' has a length of {1} which does not match the length of {2} for the column in the destination table.", exCol.Name, exCol.Length, length), "", 0)
              End If
            End If

          End If


          'check for numeric precision
          If exCol.DataType = DataType.DT_NUMERIC OrElse exCol.DataType = DataType.DT_DECIMAL Then
            ' One warning is built from up to two phrases. For example, precision 18 against 10
            ' with scale 2 against 4 reads: has a precision of 18 which does not match the
            ' precision of 10 and has a scale of 2 which does not match the scale of 4.
            If exCol.Precision <> precision OrElse exCol.Scale <> scale Then
              'generate a warning
              Dim p As String = String.Empty
              Dim s As String = String.Empty

              If exCol.Precision <> precision Then
                p = String.Format(CultureInfo.InvariantCulture, "has a precision of {0} which does not match the precision of {1}", exCol.Precision, precision)
              End If
              If exCol.Scale <> scale Then
                s = String.Format(CultureInfo.InvariantCulture, "has a scale of {0} which does not match the scale of {1}", exCol.Scale, scale)
                If Not String.IsNullOrEmpty(p) Then
                  s = "and " + s
                End If
              End If


              Me.ComponentMetaData.FireWarning(9, Me.ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "The external metadata column '{0}' {1} {2} for the column in the destination table.", exCol.Name, p, s), "", 0)

            End If
          End If
        End If
      Next

      If missingColumns.Count > 0 Then

        Me.ComponentMetaData.FireWarning(9, Me.ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "There are missing columns from the destination table '{0}'. These columns should be removed from the Upsert Destination metadata. The missing column(s) are '{1}'.", destinationTableName, String.Join(",", missingColumns.ToArray)), "", 0)
      End If
    End Sub

    ''' <summary>
    '''   This method is called during package design when the ReinitializeMetaData method is
    '''   called on the uses the pipeline object to update the component metadata to reflect the
    ''' </summary>
    Public Overrides Sub ReinitializeMetaData()


      ' Reading the table schema needs an acquired connection. Without one, or without a
      ' destination table name, the metadata is left as it is and the base method is not called.
      If Me.m_dbConnection Is Nothing Then
        Return
      End If

      Dim accessMode As Integer = CInt(Me.ComponentMetaData.CustomPropertyCollection("AccessMode").Value)
      Dim destinationTableName As String = String.Empty

      If accessMode = 0 Then
        Dim prop As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
        If DoesPropertyHaveValue(prop) Then
          destinationTableName = prop.Value.ToString()
        End If
      Else
        Dim prop As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("OpenRowsetVariable")
        If DoesPropertyHaveValue(prop) Then
          destinationTableName = GetVariableValue(prop.Value.ToString()).ToString()
        End If
      End If

      ' Table columns not in the metadata are added as external columns, and external columns no
      ' longer in the table are removed along with their input mapping. Columns on both sides are
      ' refreshed from the database definition.
      If Not String.IsNullOrEmpty(destinationTableName) Then

        Dim dbColMissingFromMetadata As New List(Of String)()
        Dim excolMissingFromDb As New List(Of String)()

        Dim dt As DataTable = GetDestinationSchemaTable(destinationTableName, "DestinationConnection", m_dbConnection)
        Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection(0)

        'get a list of the column names in the database
        Dim columns As List(Of String) = (From cl In dt Select colName = cl("ColumnName").ToString).ToList

        'get a list of columns in the database not in the metadata
        For Each column As String In columns
          Dim exists As Boolean = False

          For Each exCol As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
            If exCol.Name.ToLower(CultureInfo.CurrentCulture) = column.ToLower(CultureInfo.CurrentCulture) Then
              'matching col exists
              exists = True
              Exit For
            End If

          Next

          If Not exists Then
            dbColMissingFromMetadata.Add(column)
          End If
        Next


        ' Each external column that matches a table column is refreshed from it; one with no match
        ' is collected for removal.
        For Each exCol As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
          'check and see if the column exists

          Dim dbColdefinition() As DataRow = dt.Select("ColumnName = '" + exCol.Name.Replace("'", "''") + "'")

          If dbColdefinition.Count = 0 Then
            'can't find a database column to match metadata column
            excolMissingFromDb.Add(exCol.Name)
          Else
            'the column exists so update it
            UpdateExCol(exCol, dbColdefinition)
          End If
        Next

        If dbColMissingFromMetadata.Count > 0 OrElse excolMissingFromDb.Count > 0 Then
          'add the missing columns in the metadata
          If dbColMissingFromMetadata.Count > 0 Then
            AddMissingColumnsFromDatabaseToUpsertMetadata(dt, input, dbColMissingFromMetadata)
          End If

          If excolMissingFromDb.Count > 0 Then
            'remove the no longer existing columns in the database
            RemoveMissingColumns(input, excolMissingFromDb)
          End If

        End If

        'run the base reinitialize meta-data
        MyBase.ReinitializeMetaData()
      End If

    End Sub

    ''' <summary>
    ''' Rewrites the external column from the database when the type differs, when a string type
    ''' differs in length, when a DT_STR column differs in code page, or when a numeric or decimal
    ''' column differs in precision or scale. Any one of these copies all five attributes, so a
    ''' length difference alone on an integer column leaves it untouched.
    ''' </summary>
    Private Shared Sub UpdateExCol(ByVal exCol As IDTSExternalMetadataColumn100, ByVal dbColdefinition() As DataRow)
      'check and see if the data types match

      Dim p_DataType As DataType
      Dim p_Length As Integer
      Dim p_Precision As Integer
      Dim p_Scale As Integer
      Dim p_CodePage As Integer

      Dim dataTypeChanged As Boolean = False

      SharedMethods.GetDtsTypeFromDataRecord(dbColdefinition(0), True, p_DataType, p_Length, p_Precision, p_Scale, p_CodePage)

      If exCol.DataType <> p_DataType Then
        'we need to make a change to the metadata col, so change the data type
        dataTypeChanged = True
      End If

      If exCol.Length <> p_Length Then
        'check if the data type is a string
        If exCol.DataType = DataType.DT_WSTR OrElse exCol.DataType = DataType.DT_STR Then
          dataTypeChanged = True
        End If

      End If

      If exCol.DataType = DataType.DT_STR Then
        If exCol.CodePage <> p_CodePage Then
          dataTypeChanged = True
        End If

      End If

      If exCol.DataType = DataType.DT_NUMERIC OrElse exCol.DataType = DataType.DT_DECIMAL Then
        If exCol.Precision <> p_Precision OrElse exCol.Scale <> p_Scale Then
          dataTypeChanged = True
        End If

      End If

      If dataTypeChanged Then
        'update the column to the database definition
        exCol.DataType = p_DataType
        exCol.Length = p_Length
        exCol.Precision = p_Precision
        exCol.Scale = p_Scale
        exCol.CodePage = p_CodePage
      End If
    End Sub

    ''' <summary>
    ''' For each vanished external column, the linked input column is detached first by clearing its
    ''' link and setting it to ignored, and then the external column is deleted. Names are matched
    ''' exactly here.
    ''' </summary>
    Private Sub RemoveMissingColumns(ByVal input As IDTSInput100, ByVal excolMissingFromDb As List(Of String))
      Dim vinput As IDTSVirtualInput100 = input.GetVirtualInput()

      'we need to remove the missing columns
      For Each i As String In excolMissingFromDb

        Dim ecol As IDTSExternalMetadataColumn100 = (From x As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection Where x.Name = i).FirstOrDefault
        If ecol IsNot Nothing Then
          'remove the associated input column from the input columns 
          Dim icol As IDTSInputColumn100 = FindInputColumnByExternalID(ecol.ID)
          If Not icol Is Nothing Then
            icol.ExternalMetadataColumnID = 0
            Dim vcol As IDTSInputColumn100 = SetUsageType(input.ID, vinput, icol.LineageID, DTSUsageType.UT_IGNORED)
          End If

          input.ExternalMetadataColumnCollection.RemoveObjectByID(ecol.ID)

        End If
      Next
    End Sub

    ''' <summary>
    ''' Creates an external column for each table column missing from the metadata, taking the name
    ''' and pipeline type from the schema row; no input column is mapped to the new columns here.
    ''' </summary>
    Private Shared Sub AddMissingColumnsFromDatabaseToUpsertMetadata(ByVal dt As DataTable, ByVal input As IDTSInput100, ByVal dbColMissingFromMetadata As List(Of String))
      For Each col As String In dbColMissingFromMetadata
        Dim rows() As DataRow = dt.Select("ColumnName = '" + col.Replace("'", "''") + "'")

        If rows.Count > 0 Then
          Dim colName As String = rows(0)("ColumnName").ToString

          'get the values for setting the the connectionsExternalCol values
          Dim colDataType As DataType
          Dim length As Integer
          Dim precision As Integer
          Dim scale As Integer
          Dim codepage As Integer

          SharedMethods.GetDtsTypeFromDataRecord(rows(0), True, colDataType, length, precision, scale, codepage)

          Dim newCol As IDTSExternalMetadataColumn100 = input.ExternalMetadataColumnCollection.New
          newCol.Name = colName
          newCol.DataType = colDataType
          newCol.Length = length
          newCol.Precision = precision
          newCol.Scale = scale
          newCol.CodePage = codepage

        End If
      Next
    End Sub

    ''' <summary>
    '''   Processes a buffer of input rows.
    ''' </summary>
    Public Overrides Sub ProcessInput(ByVal inputID As Int32, ByVal buffer As PipelineBuffer)
      ' Only data buffers are processed; the end-of-rowset call does no work here. The success
      ' flag is cleared before any work and set after the after script, or when IgnoreFailure
      ' passes over a failure, so PostExecute commits unless the last data buffer failed the
      ' component.
      If Not buffer.EndOfRowset Then

        Me.m_AllBufferProcessedSuccessfully = False
        Try
          ' Marks where this buffer's work begins in the internal transaction.
          If Not Me.m_UsingExternalTransaction AndAlso Not Me.m_Transaction Is Nothing Then
            CType(Me.m_Transaction, SqlClient.SqlTransaction).Save(BufferSavepointName)
          End If
          Me.BeforeScript()

          ' Without row flag settings the bulk writer gets 0 as output id; in row flag mode it
          ' gets the id of the error output.
          If Me.m_rowFlagColumnSettings Is Nothing Then
            m_BulkWriter.Write(buffer, 0)
          Else
            m_BulkWriter.Write(buffer, Me.ComponentMetaData.OutputCollection(0).ID)
          End If

        Catch ex As Exception
          Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection(0)

          ' The temp table is emptied of whatever the bulk write left, and then each row is
          ' written singly so that rows the row writer rejects go to the error output. Control
          ' then falls through to the statements below, which process the rows that were written.
          If input.ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow Then

            CloseForNextCallAndResetErrorColumn()
            'write the rows one by one, failed rows go to the error output
            FillErrorOutputTable(buffer, Nothing)

          Else

            If input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent OrElse input.ErrorRowDisposition = DTSRowDisposition.RD_NotSet Then

              ' Rethrows the original exception, so a fail-component disposition stops the
              ' pipeline with the writer's error.
              Throw

            End If

            ' Under IgnoreFailure the method returns before the statements and the after script
            ' run, and the earlier buffers are still committed.
            If input.ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure Then

              PostWarning(String.Format(CultureInfo.InvariantCulture, "An error occurred but IgnoreFailure is turned on. Error was {0}. Stack trace was {1}.", ex.Message, ex.StackTrace))
              Me.m_AllBufferProcessedSuccessfully = True
              Return

            End If

          End If

        End Try

        'run the process buffer but catch any errors
        Try
          ' Moves the temp table rows into the live table; on failure Upsert_ProcessBuffer has
          ' already rolled back to this buffer's savepoint.
          Upsert_ProcessBuffer(False)
        Catch ex As Exception

          Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection(0)

          ' The temp table is truncated and the buffer replayed with one upsert per row, so that
          ' only the failing rows leave through the error output.
          If input.ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow Then

            PostWarning("Failed sending data to the server in batch mode. Attempting to run in row by row mode to identify failure rows. Any failure rows will be in the error output. Error that caused the batch failure was " + ex.Message)
            CloseForNextCallAndResetErrorColumn()
            ProcessBufferInEachRowMode(buffer)

          Else
            If input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent OrElse input.ErrorRowDisposition = DTSRowDisposition.RD_NotSet Then

              Me.ErrorSupport.FireErrorWithArgs(-1073548540, False, New Object() {String.Format(CultureInfo.InvariantCulture, "Upsert failed with the following error message: {0}", ex.Message)})

              ' The error is fired with the message first, and then the component fails with a
              ' pipeline HResult exception.
              Throw New PipelineComponentHResultException(-1071610805)

            End If

            If input.ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure Then
              PostWarning(String.Format(CultureInfo.InvariantCulture, "An error occurred but IgnoreFailure is turned on. Error was {0}. Stack trace was {1}.", ex.Message, ex.StackTrace))
              Me.m_AllBufferProcessedSuccessfully = True
              Return
            End If

          End If
        End Try

        ' Always run the after script
        Me.AfterScript()

        ' Adds this buffer's row count to a pipeline performance counter, and only after the after
        ' script has run.
        Me.ComponentMetaData.IncrementPipelinePerfCounter(103UI, CUInt(buffer.RowCount))

        Me.m_AllBufferProcessedSuccessfully = True
      End If
    End Sub

    ''' <summary>
    ''' Runs inside the internal transaction when there is one, ahead of the bulk write. Only
    ''' SqlException is handled: it fails the component when the matching property is set and
    ''' otherwise becomes a warning, and any other exception type propagates.
    ''' </summary>
    Private Sub BeforeScript()
      ' Rows got added, execute before script
      Try
        If Not String.IsNullOrEmpty(Me.m_BeforeScriptText) Then
          Me.ExecuteSingleLineCommand(Me.m_BeforeScriptText)
        End If
      Catch ex As SqlClient.SqlException
        If Me.m_FailComponentIfBeforeScriptThrowsException Then
          Me.ErrorSupport.FireErrorWithArgs(-1073548540, False, New Object() {String.Format(CultureInfo.InvariantCulture, "The before script of '{0}' failed with the following error message: {1}", Me.m_BeforeScriptText, ex.Message)})
          Throw New PipelineComponentHResultException(-1071607563)
        Else
          Me.PostWarning(String.Format(CultureInfo.InvariantCulture, "The before script '{1}' failed with the following error message '{0}'", ex.Message, Me.m_BeforeScriptText))
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Runs inside the internal transaction when there is one, after the buffer's statements
    ''' succeeded. SqlException handling follows the after-script switch in the same way as
    ''' BeforeScript.
    ''' </summary>
    Private Sub AfterScript()
      ' Always run the after script when the rows were committed
      Try
        If Not String.IsNullOrEmpty(Me.m_AfterScriptText) Then
          Me.ExecuteSingleLineCommand(Me.m_AfterScriptText)
        End If
      Catch ex As SqlClient.SqlException
        If Me.m_FailComponentIfAfterScriptThrowsException Then
          Me.ErrorSupport.FireErrorWithArgs(-1073548540, False, New Object() {String.Format(CultureInfo.InvariantCulture, "The after script of '{0}' failed with the following error message: {1}", Me.m_AfterScriptText, ex.Message)})
          Throw New PipelineComponentHResultException(-1071607563)
        Else
          Me.PostWarning(String.Format(CultureInfo.InvariantCulture, "The after script '{1}' failed with the following error message '{0}'", ex.Message, Me.m_AfterScriptText))
        End If
      End Try
    End Sub

    ''' <summary>
    ''' FillErrorOutputTable calls this once per row, after that row was written to the temp table.
    ''' The upsert runs in row mode, so a failure does not roll back the transaction and only the
    ''' current row is redirected with the message. The finally block truncates the temp table in
    ''' either case, so the next row starts from an empty table.
    ''' </summary>
    Private Sub ProcessRowInEachRowMode(ByVal buffer As PipelineBuffer)
      Try

        'call upsert process buffer in each row mode
        Upsert_ProcessBuffer(True)

        Return
      Catch ex As Exception
        If Me.m_ErrorDescriptionColumnBufferIndex > -1 Then

          buffer(Me.m_ErrorDescriptionColumnBufferIndex) = ex.Message

        End If

        buffer.DirectErrorRow(Me.m_ErrorOutputID, 1000, Me.m_ErrorDescriptionColumnBufferIndex)

        Return
      Finally
        ' Clean up processing rows InOutput table.
        CloseForNextCallAndResetErrorColumn()
      End Try

    End Sub


    ''' <summary>
    ''' A new internal transaction is begun here only when none is open, no external transaction
    ''' is used and internal transactions are not turned off. PostExecute commits the open one.
    ''' Both writers are then re-created or re-initialised for per-row use.
    ''' </summary>
    Private Sub ProcessBufferInEachRowMode(ByVal buffer As PipelineBuffer)

      Dim AdditionalProcessing As List(Of Action)

      Dim AddActionsToExecuteAfterProcessing As Action(Of PipelineBuffer)

      'if we do not have an inner transaction, start one
      If Not Me.m_UsingExternalTransaction AndAlso Not Me.m_TurnOffInternalTransaction AndAlso Me.m_Transaction Is Nothing Then
        Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, "Beginning Transaction", "", 0, False)
        Me.m_Transaction = Me.m_dbConnection.BeginTransaction
      End If

      ' A fresh row writer replaces the previous one, and InitBulkWriter then re-initialises both
      ' writers with the current settings.
      Me.m_RowByRowWriter = New RowByRowWriter()

      Me.InitBulkWriter()

      AdditionalProcessing = New List(Of Action)

      Dim insert As String

      'if insert is enabled and an update is not, run in insert only mode
      If m_EnableInserts AndAlso Not m_EnableUpdates Then
        ' In insert-only mode the normal insert statement is saved and replaced by a per-row
        ' insert while the rows are replayed; ChangeInserts, queued in AdditionalProcessing,
        ' restores it after the loop. For example, ACTION_INSERT True with ACTION_UPDATE False
        ' takes this path, while both True keep the normal statement.
        Me.m_InsertOnlyInsertStatementBackup = Me.InsertStatement

        AdditionalProcessing.Add(AddressOf Me.ChangeInserts)

        insert = Me.m_tempTableHelper.GetTempTableToLiveRowByRowTableInsertStatement(Me.m_DestinationTableName, Me.m_ColumnMappings, Me.EnableIdentityInserts, Me.m_rowFlagColumnSettings)

        Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, "Turning on insert only row by row statement: " + insert, "", 0, False)

        Me.InsertStatement = insert

      End If

      AddActionsToExecuteAfterProcessing = AddressOf Me.ProcessRowInEachRowMode


      ' Each row is written to the temp table and then upserted by ProcessRowInEachRowMode before
      ' the next row is read.
      FillErrorOutputTable(buffer, AddActionsToExecuteAfterProcessing)

      'process additional functions like turning change inserts
      For Each proc As Action In AdditionalProcessing
        proc.Invoke()
      Next

    End Sub

    ''' <summary>
    ''' Empties the temp table after each batch or row. The command joins the internal transaction
    ''' only when one is in use, and failures are turned into a warning and never thrown.
    ''' </summary>
    Private Sub CloseForNextCallAndResetErrorColumn()
      'clean up the temptable
      Try

        Dim tempTable As String
        tempTable = Me.m_tempTableHelper.GetTempTableName(Me.m_DestinationTableName)
        Dim t As SqlClient.SqlCommand = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), String.Format(CultureInfo.InvariantCulture, "truncate table [{0}]", tempTable), Me.m_dbConnection, Me.CommandTimeout)

        If Me.m_UsingExternalTransaction = False And Me.m_TurnOffInternalTransaction = False Then
          t.Transaction = CType(Me.m_Transaction, SqlClient.SqlTransaction)
        End If

        Dim c As Integer = t.ExecuteNonQuery()
      Catch ex As Exception
        PostWarning(String.Format(CultureInfo.InvariantCulture, "Could not truncate table. Error was {0}", ex.Message))
      End Try
    End Sub

    ''' <summary>
    ''' Walks the buffer from row 0, copies each row into a fresh DataRow in layout order and hands
    ''' it to the row-by-row writer. When the copy or the write throws, the row is redirected, with
    ''' its message in ErrorDescription if that column was found. The callback then runs for every
    ''' row, written or redirected, before the cursor moves on. Any other failure posts an error and
    ''' is rethrown.
    ''' </summary>
    Private Sub FillErrorOutputTable(ByVal buffer As PipelineBuffer, ByVal AddActionsToExecuteAfterProcessing As Action(Of PipelineBuffer))

      ' Starts from the first row, wherever an earlier read left the cursor.
      buffer.CurrentRow = 0

      Dim BufferRowCount As Integer = buffer.RowCount

      Try

        Dim Row As DataRow
        ' The same one-element array is reused for every row, because the writer takes rows as an
        ' array.
        Dim rowArray(0) As DataRow

        Dim currentRow As Integer = 0

        While (currentRow <> BufferRowCount)


          Row = m_InputOutputDataTable.NewRow

          Try

            For Each ci As ColumnInfo In m_InputOutputBufferLayout
              ' Values are copied by buffer index into the column of the same name, using the
              ' layout fixed in PreExecute.
              Row(ci.Name) = GetDataColumnValueFromBufferColumn(buffer, ci.BufferIndex)
            Next

            rowArray(0) = Row

            m_RowByRowWriter.Write(rowArray)

          Catch ex As Exception

            If Me.m_ErrorDescriptionColumnBufferIndex > -1 Then
              buffer(Me.m_ErrorDescriptionColumnBufferIndex) = ex.Message
            End If

            ' Sends the current row to the error output; the error column index passed is -1 when
            ' ErrorDescription was not found.
            buffer.DirectErrorRow(Me.m_ErrorOutputID, 1000, Me.m_ErrorDescriptionColumnBufferIndex)

          End Try

          AddActionsToExecuteAfterProcessing.Raise(buffer)

          'current rows counts
          currentRow += 1

          buffer.NextRow()

        End While

      Catch ex As Exception
        PostError(String.Format(CultureInfo.InvariantCulture, "An error occurred while processing the rows in row by row mode. The error was {0} and the call stack was {1}", ex.Message, ex.StackTrace))
        Throw
      End Try


    End Sub

    ''' <summary>
    ''' Null buffer values become DBNull so the nullable DataRow columns can hold them, and plain
    ''' values are returned as read. Blob columns are read in full, image as bytes and text or ntext
    ''' as a string, and any other long type throws.
    ''' </summary>
    Private Shared Function GetDataColumnValueFromBufferColumn(ByVal buffer As PipelineBuffer, ByVal bufferIndex As Integer) As Object
      Dim value As Object

      ' IsNull is tested first, and OrElse stops there, so the indexer is read only for non-null
      ' values.
      If buffer.IsNull(bufferIndex) OrElse buffer(bufferIndex).Equals(DBNull.Value) OrElse buffer(bufferIndex) Is Nothing Then
        value = DBNull.Value
      Else
        Dim bufferValue As Object = buffer(bufferIndex)
        Dim blob As BlobColumn = TryCast(bufferValue, BlobColumn)

        If blob Is Nothing Then
          value = bufferValue
        Else
          'long data needs to be read from the blob
          Select Case blob.ColumnInfo.DataType
            Case DataType.DT_IMAGE
              ' Image data is stored as the bytes of the whole blob. A blob longer than
              ' Int32.MaxValue bytes raises an OverflowException in CInt.
              value = blob.GetBlobData(0, CInt(blob.Length))
            Case DataType.DT_TEXT, DataType.DT_NTEXT
              ' Text and ntext are read as one string through the buffer, not through the blob
              ' object.
              value = buffer.GetString(bufferIndex)
            Case Else
              Throw New UpsertDestinationExecutionFailedException("Unhandled long data found in buffer.")
          End Select
        End If
      End If

      Return value
    End Function

#Region "Methods - Inputs, Outputs, Columns"

    ''' <summary>
    '''   Deleting the input is not supported.
    ''' </summary>
    Public Overrides Sub DeleteInput(ByVal inputId As Int32)
      Dim fireAgain As Boolean

      ' The component works with exactly one input and one error output, so adding or deleting
      ' either one fires an error and then throws.
      Me.ErrorSupport.FireError(-1071611888, fireAgain)

      Throw New PipelineComponentHResultException(-1071611888)
    End Sub


    ''' <summary>
    '''   Deleting an output is not supported.
    ''' </summary>
    Public Overrides Sub DeleteOutput(ByVal outputId As Int32)
      Dim fireAgain As Boolean

      Me.ErrorSupport.FireError(-1071611887, fireAgain)

      Throw New PipelineComponentHResultException(-1071611887)
    End Sub


    ''' <summary>
    ''' Adding an input is refused the same way, with an error event followed by an exception.
    ''' </summary>
    Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputId As Int32) As IDTSInput100
      Dim fireAgain As Boolean

      Me.ErrorSupport.FireError(-1071611890, fireAgain)

      Throw New PipelineComponentHResultException(-1071611890)
    End Function

    ''' <summary>
    ''' Adding an output is refused the same way.
    ''' </summary>
    Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputId As Int32) As IDTSOutput100
      Dim fireAgain As Boolean

      Me.ErrorSupport.FireError(-1071611889, fireAgain)

      Throw New PipelineComponentHResultException(-1071611889)
    End Function

#End Region

    ''' <summary>
    '''   This function will process the transaction based commands to upsert.
    ''' </summary>
    ''' <param name="inEachRowMode">if set to <c>true</c> [in each row mode].</param>
    Private Sub Upsert_ProcessBuffer(Optional ByVal inEachRowMode As Boolean = False)
      ' Records the step being run, so the exception thrown at the end names it. For example, a
      ' failing update gives: Failed running 'Update SQL Statement'. Error message was followed by
      ' the database message.
      Dim processStartName As String = String.Empty

      Dim rowsUpdated As Long = 0
      Dim rowsInserted As Long = 0

      Try
        ' In row flag mode, updates and deletes run only when a key column is mapped. The shared
        ' fields are overwritten, so the setting also holds for every later buffer, and with no
        ' key only inserts run.
        If Not Me.m_rowFlagColumnSettings Is Nothing Then
          Me.m_EnableUpdates = Me.m_rowFlagColumnSettings.IsKeyDefined
          Me.m_hasDeleteStatement = Me.m_rowFlagColumnSettings.IsKeyDefined
        End If

        ' 
        ' If identity insert enabled, set it on.
        '
        If Me.EnableIdentityInserts And Me.m_EnableInserts Then
          ' Identity insert is switched on before any statement runs, and only when inserts are
          ' enabled.
          processStartName = "Set Identity Insert On"
          Me.SetIdentityInsertOn()
        End If

        ' The merge path replaces the separate update, insert and delete statements with one
        ' statement that returns its own counts.
        If Me.m_UseMergeStatement Then

          processStartName = "Merge Statement"

          Me.ExecuteMergeStatement(Me.EnableIdentityInserts, rowsUpdated, rowsInserted)

        Else

          ' The update runs first, and only when a statement was generated and updates are
          ' enabled; then the insert runs, and the delete runs last without its row count being
          ' recorded.
          If Me.UpdateStatement.Length > 0 And Me.m_EnableUpdates Then

            processStartName = "Update SQL Statement"
            rowsUpdated = Me.ExecuteUpdateStatement()

          End If

          If Me.m_EnableInserts Then

            processStartName = "Insert SQL Statement"
            rowsInserted = Me.ExecuteInsertStatement()

          End If

          If Me.m_hasDeleteStatement Then

            processStartName = "Delete Sql Statement"
            Me.ExecuteDeleteStatement()

          End If

        End If

        ' Truncating the temp table and updating the counters happen only after every statement
        ' has succeeded.
        processStartName = "Truncate Temp Delete"

        Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, "Executing 'Truncate Temp Table'", "", 0, False)

        Me.CloseForNextCallAndResetErrorColumn()

        ' Set variable values
        ' (as long as the command's transaction didn't fail or if we aren't in each row where the variables won't be set with errors)

        Me.RunActionsAndSetRowsInsertedAndUpdated(rowsUpdated, rowsInserted)

      Catch ex As Exception
        ' Only the internal transaction is rolled back, and never in row-by-row mode. There, one
        ' failing row must not undo the rows already applied in the same transaction. The rollback
        ' goes back only to the start of the current buffer, so earlier buffers stay in the
        ' transaction.
        If Not Me.m_UsingExternalTransaction AndAlso Not inEachRowMode AndAlso Not Me.m_Transaction Is Nothing Then
          Try
            CType(Me.m_Transaction, SqlClient.SqlTransaction).Rollback(BufferSavepointName)
          Catch rex As Exception
            ' 
            ' Simply fire a warning, we don't care it it fails.
            ErrorSupport.FireWarningWithArgs(-1073548540, New Object() {"Could not rollback the transaction. Error was: " + rex.Message})
          End Try
        End If

        ' The step name is empty only when the failure came before the first step started.
        If processStartName.Length > 0 Then
          Throw New UpsertDestinationExecutionFailedException("Failed running '" + processStartName + "'. Error message was '" + ex.Message + "'")
        Else
          Throw New UpsertDestinationExecutionFailedException("Failed during sending data to destination: " + ex.Message)
        End If
      End Try
    End Sub

    ''' <summary>
    '''   Sets the row inserted and updated counts.
    ''' </summary>
    ''' <param name = "rowsUpdated">The rows updated.</param>
    ''' <param name = "rowsInserted">The rows inserted.</param>
    Private Sub RunActionsAndSetRowsInsertedAndUpdated(ByVal rowsUpdated As Long, ByVal rowsInserted As Long)
      ' Counts are added to the running totals before the variables are set, so each variable
      ' holds the total so far. For example, 100 rows inserted by one buffer and 50 by the next
      ' leave 150 in the insert count variable. The update variable is written only when the
      ' stored UPDATE_METHOD value is not 1, and a failure fires an error without rethrowing.
      Try
        Me.m_RowsInsertedCount += rowsInserted

        Me.m_RowsUpdatedCount += rowsUpdated

        ' Get the properties
        Dim pbInserted As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE")
        Dim pbUpdated As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE")

        ' Rows got added, set variable value
        SetVariablesBasedOnProperty(pbInserted, Me.m_RowsInsertedCount)

        If CInt(Me.ComponentMetaData.CustomPropertyCollection("UPDATE_METHOD").Value) <> 1 Then
          ' Rows got updated, set variable value
          SetVariablesBasedOnProperty(pbUpdated, Me.m_RowsUpdatedCount)
        End If
      Catch ex As Exception
        ' 
        ' Simply fire that rows where updated or inserted
        ErrorSupport.FireErrorWithArgs(-1073548540, False, New Object() {"Could not update insert or update row count property: " + ex.Message})
      End Try
    End Sub

    ''' <summary>
    '''   Sets the variables based on property.
    ''' </summary>
    ''' <param name = "p">The p.</param>
    ''' <param name = "rowCount">The row count.</param>
    Private Sub SetVariablesBasedOnProperty(ByVal p As IDTSCustomProperty100, ByVal rowCount As Long)
      ' Properties with no value or with the <Select Variable> placeholder are skipped, so no
      ' variable lookup is attempted for them.
      If p IsNot Nothing AndAlso p.Value IsNot Nothing AndAlso Not String.IsNullOrEmpty(p.Value.ToString()) AndAlso p.Value.ToString() <> "<Select Variable>" Then
        ' Set variable value
        SetVariable(p.Value.ToString(), rowCount)
      End If
    End Sub

    ''' <summary>
    ''' Information events go out only in debug mode, which is on when the component's name ends
    ''' with --DEBUG; objects holding this component through the interface report through here too.
    ''' </summary>
    Friend Sub ComponentFireInformation(ByVal informationCode As Int32, ByVal subComponent As String, ByVal description As String, ByVal helpFile As String, ByVal helpContext As Int32, ByRef fireAgain As Boolean) Implements IExtendedPipelineComponent.ComponentFireInformation
      If Me.m_componentFireDebugStatements Then
        Me.ComponentMetaData.FireInformation(informationCode, subComponent, description, helpFile, helpContext, fireAgain)
      End If
    End Sub

    ''' <summary>
    '''   In PostExecute, the internal transaction is committed
    '''   and the bulk writer is disposed.
    ''' </summary>
    Public Overrides Sub PostExecute()

      If Me.m_componentFireDebugStatements Then
        Me.ComponentFireInformation(0, "PostExecute", "The post execute in Upsert is starting.", String.Empty, 0, False)
      End If

      'only commit the internal transaction if the last buffer processed successfully or its
      'failure was ignored
      If Not Me.m_UsingExternalTransaction AndAlso Not Me.m_TurnOffInternalTransaction AndAlso Me.m_AllBufferProcessedSuccessfully Then
        Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, "Committing Transaction", "", 0, False)

        Try

          ' A Nothing transaction skips the commit, and a commit failure fires an error without
          ' throwing.
          If Me.m_Transaction IsNot Nothing Then
            Me.m_Transaction.Commit()
          End If
        Catch ex As Exception
          Me.ErrorSupport.FireErrorWithArgs(-1073548540, False, New Object() {"Could not commit the transaction. Error was: " + ex.Message})
        End Try
      End If

      ' The bulk writer is disposed on every path through PostExecute, including when the commit
      ' is skipped.
      Me.m_BulkWriter.Dispose()

      MyBase.PostExecute()

      If Me.m_componentFireDebugStatements Then
        Me.ComponentFireInformation(0, "PostExecute", "The post execute in Upsert is done.", String.Empty, 0, False)
      End If
    End Sub

    Public Overrides Sub PreExecute()

      ' If the name of the component ends with '--DEBUG', turn on the debug information messages.
      If (Me.ComponentMetaData.Name.EndsWith("--DEBUG", StringComparison.Ordinal)) Then
        m_componentFireDebugStatements = True
        DebugMode = True
      End If

      ' The order matters. The layout and DataTable need the input buffer, the settings are read
      ' before the temp table and statements are built from them, the temp table is created before
      ' the internal transaction begins, and the writers are initialised last with the final row
      ' flag settings.
      Me.m_InputOutputBufferLayout = Me.GetInputOutputBufferLayout()
      Me.m_InputOutputDataTable = Me.GetInputOutputDataTable(Me.m_InputOutputBufferLayout)

      Me.m_ErrorOutputID = Me.ComponentMetaData.OutputCollection(0).ID

      Me.ReadCustomProperties()

      Me.InitTempTable()

      Me.SetRowCountPropertiesAndTransaction()

      Me.InitBulkWriter()
    End Sub

    ''' <summary>
    ''' Finds the ErrorDescription column in the input buffer, and a lookup failure is swallowed,
    ''' leaving the previous index. Both writers then receive this component, the name of the input
    ''' column property that holds each destination column, the row flag settings and that index.
    ''' The method runs again before each row-by-row pass.
    ''' </summary>
    Private Sub InitBulkWriter()
      Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, "Calling Bulkwriter.Init", "", 0, False)

      Try
        ' The error output column's lineage id is resolved to its position in the input buffer.
        Me.m_ErrorDescriptionColumnBufferIndex = Me.BufferManager.FindColumnByLineageID(Me.ComponentMetaData.InputCollection(0).Buffer, Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection("ErrorDescription").LineageID)
      Catch
      End Try

      Me.m_BulkWriter.Init(Me, "DestinationColumn", Me.m_rowFlagColumnSettings, Me.m_ErrorDescriptionColumnBufferIndex)
      Me.m_RowByRowWriter.Init(Me, "DestinationColumn", Me.m_rowFlagColumnSettings, Me.m_ErrorDescriptionColumnBufferIndex)
    End Sub

    ''' <summary>
    ''' With the internal transaction enabled, it begins here and stays open until PostExecute
    ''' commits it. With an external transaction, XACT_ABORT is set on the session, so a run-time
    ''' error in a statement rolls back the whole transaction. With neither, statements run without
    ''' a transaction.
    ''' </summary>
    Private Sub SetRowCountPropertiesAndTransaction()
      If Not Me.m_UsingExternalTransaction Then
        If Not Me.m_TurnOffInternalTransaction Then
          Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, "Beginning Transaction", "", 0, False)
          m_Transaction = Me.m_dbConnection.BeginTransaction()
        End If
      Else
        Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, "Executing 'Set XACT_ABORT ON'", "", 0, False)
        SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), "Set XACT_ABORT ON", Me.m_dbConnection, CommandTimeout).ExecuteNonQuery()
      End If

    End Sub


    ''' <summary>
    '''   Reads the custom property values.
    ''' </summary>
    Private Sub ReadCustomProperties()

      ' The totals start at zero for each execution, since RunActionsAndSetRowsInsertedAndUpdated
      ' only adds to them.
      Me.m_RowsInsertedCount = 0
      Me.m_RowsUpdatedCount = 0

      Dim mergeProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("UPSERT_METHOD")

      If mergeProp IsNot Nothing Then
        If mergeProp.Value IsNot Nothing Then
          Me.m_UpsertMethod = CType(mergeProp.Value, Enums.UpsertMethod)
        End If
      End If

      ' The mappings are built before ValidateRowFlagProperties, which counts their key columns.
      Me.m_ColumnMappings = Me.CreateColumnMappingsFromMetadata()
      Me.m_UpdateMappings = Me.CreateUpdateMappingsFromMetadata()

      ' Row flag mode forces insert, update and delete on and ignores ACTION_INSERT and
      ' ACTION_UPDATE.
      If Me.m_UpsertMethod = Enums.UpsertMethod.RowFlagCompare Then
        Me.m_EnableInserts = True
        Me.m_EnableUpdates = True
        Me.m_hasDeleteStatement = True
      Else
        Dim actionInsert As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("ACTION_INSERT")

        If actionInsert IsNot Nothing Then
          If actionInsert.Value IsNot Nothing Then
            Me.m_EnableInserts = Convert.ToBoolean(actionInsert.Value, CultureInfo.InvariantCulture)
          End If
        End If
        Dim actionUpdate As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("ACTION_UPDATE")

        If actionUpdate IsNot Nothing Then
          If actionUpdate.Value IsNot Nothing Then
            Me.m_EnableUpdates = Convert.ToBoolean(actionUpdate.Value, CultureInfo.InvariantCulture)
          End If
        End If
      End If

      Dim updateMethodProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("UPDATE_METHOD")

      If updateMethodProp IsNot Nothing Then
        If updateMethodProp.Value IsNot Nothing Then
          Me.m_UpsertUpdateMethod = CType(updateMethodProp.Value, Enums.UpsertUpdateMethod)
        End If
      End If

      Dim turnOffInternalTransProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("TURN_OFF_INTERNAL_TRANSACTION")

      If turnOffInternalTransProp IsNot Nothing Then
        If turnOffInternalTransProp.Value IsNot Nothing Then
          Me.m_TurnOffInternalTransaction = Convert.ToBoolean(turnOffInternalTransProp.Value, CultureInfo.InvariantCulture)
        End If
      End If

      'if we are in row flag mode make sure input columns match the row flag properties
      If Me.m_UpsertMethod = Enums.UpsertMethod.RowFlagCompare Then
        'make sure row flag columns are set correctly
        Me.ValidateRowFlagProperties()
      End If

      ' Converted without a null check, so the property has to exist; PerformUpgrade creates it
      ' for metadata older than version 9.
      Me.m_UseMergeStatement = Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection("Use Merge Statement").Value, CultureInfo.InvariantCulture)

      Dim p As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("POST_UPDATE_COLUMN")

      If p IsNot Nothing Then
        If p.Value IsNot Nothing Then
          Me.m_PostUpdateColumn = p.Value.ToString
        End If

      End If

      If CInt(Me.ComponentMetaData.CustomPropertyCollection("AccessMode").Value) = 0 Then
        Dim dp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
        Me.m_DestinationTableName = dp.Value.ToString
      Else
        Dim prop As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("OpenRowsetVariable")
        ' In variable mode the table name is the variable's value at PreExecute, and the
        ' statements built from it are not rebuilt when the variable changes later.
        Me.m_DestinationTableName = GetVariableValue(prop.Value.ToString()).ToString()
      End If

      ' Convert.ToString turns a Nothing value into an empty string, which means no script runs.
      Me.m_BeforeScriptText = Convert.ToString(Me.ComponentMetaData.CustomPropertyCollection("Before Script").Value, CultureInfo.InvariantCulture)
      Me.m_AfterScriptText = Convert.ToString(Me.ComponentMetaData.CustomPropertyCollection("After Script").Value, CultureInfo.InvariantCulture)
      Me.m_FailComponentIfBeforeScriptThrowsException = Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection("Fail Component If Before Script Throws Exception").Value, CultureInfo.InvariantCulture)
      Me.m_FailComponentIfAfterScriptThrowsException = Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection("Fail Component If After Script Throws Exception").Value, CultureInfo.InvariantCulture)

      'table hint
      Me.m_TableHints = Me.ComponentMetaData.CustomPropertyCollection("Table Hint").Value.ToString()

    End Sub

    ''' <summary>
    ''' Creates the temp table from the user's script when Use Custom Temp Table is set, or else
    ''' from the mappings and row flag settings. It then builds the insert, update and delete
    ''' statements that move the temp rows into the destination table, and logs each one in debug
    ''' mode.
    ''' </summary>
    Private Sub InitTempTable()
      Dim useCustomTempTable As Boolean = Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection("Use Custom Temp Table").Value, CultureInfo.InvariantCulture)

      Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, "Calling CreateTempTable", "", 0, False)


      'handle all temp table / temp update / insert statements
      Me.m_tempTableHelper = New TempTableHelper(Me.m_dbConnection, GetConnectionManager("DestinationConnection"))

      If useCustomTempTable = True Then
        ' With a custom script, the helper still receives the destination name, the mappings and
        ' the row flag settings after the table is created.
        Me.m_tempTableHelper.CreateTempTable(Me.ComponentMetaData.CustomPropertyCollection("Custom Temp Table Definition").Value.ToString)

        'get reference bits
        Me.m_tempTableHelper.GetTableColumnsSql(Me.m_DestinationTableName, Me.m_ColumnMappings, Me.m_rowFlagColumnSettings)
      Else 'basic temp table
        Me.m_tempTableHelper.CreateTempTable(Me.m_DestinationTableName, Me.m_ColumnMappings, Me.m_rowFlagColumnSettings)
      End If


      ' Create the insert statement, which reads all data from the temp table end inserts it into the live table.
      Me.InsertStatement = Me.m_tempTableHelper.GetTempTableToLiveTableInsertStatement(Me.m_DestinationTableName, Me.m_ColumnMappings, Me.EnableIdentityInserts, Me.m_rowFlagColumnSettings, Me.m_TableHints)

      Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "Insert Statement: {0}", Me.InsertStatement), "", 0, False)

      ' Besides the column mappings, the update statement also takes the update mappings, the
      ' update method and the post-update column, which apply only to updates.
      Me.UpdateStatement = Me.m_tempTableHelper.GetTempTableToLiveTableUpdateStatement(Me.m_DestinationTableName, Me.m_ColumnMappings, Me.m_UpdateMappings, Me.m_UpsertUpdateMethod, Me.m_PostUpdateColumn, Me.m_rowFlagColumnSettings, Me.m_TableHints)

      Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "Update Statement: {0}", Me.UpdateStatement), "", 0, False)

      Me.DeleteStatement = Me.m_tempTableHelper.GetTempTableToLiveTableDeleteStatement(Me.m_DestinationTableName, Me.m_ColumnMappings, Me.m_rowFlagColumnSettings, Me.m_TableHints)
      Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "Delete Statement: {0}", Me.DeleteStatement), "", 0, False)

    End Sub


    ''' <summary>
    ''' Builds the row flag settings only when ROW_FLAG_COLUMN has a value. The flag's value type is
    ''' Int32 for any integer column from DT_I1 to DT_I8 and String for string columns, and it stays
    ''' unset for other types or when the column can't be found. The insert, update, delete and
    ''' reject values are copied as strings.
    ''' </summary>
    Private Sub ValidateRowFlagProperties()
      Dim rowFlagProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN")
      If rowFlagProp IsNot Nothing Then
        If rowFlagProp.Value IsNot Nothing Then

          Me.m_rowFlagColumnSettings = New RowFlagColumnSettings()
          Me.m_rowFlagColumnSettings.RowFlagColumn = rowFlagProp.Value.ToString()
          ' For example, mappings with one key column give True, so Upsert_ProcessBuffer allows
          ' updates and deletes, while no key gives False and only inserts run.
          Me.m_rowFlagColumnSettings.IsKeyDefined = Me.m_ColumnMappings.ToArray.Count(Function(x) x.IsKey) > 0

          Try
            'can fail if the column is already deleted
            Select Case Me.ComponentMetaData.InputCollection(0).InputColumnCollection(Me.m_rowFlagColumnSettings.RowFlagColumn).DataType
              Case DataType.DT_I2, DataType.DT_I4, DataType.DT_I1, DataType.DT_I8
                Me.m_rowFlagColumnSettings.ValueType = GetType(Int32)
              Case DataType.DT_STR, DataType.DT_WSTR
                Me.m_rowFlagColumnSettings.ValueType = GetType(String)
            End Select
          Catch
          End Try

          Dim insertValProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN_INSERT_VALUE")

          If insertValProp IsNot Nothing Then
            If insertValProp.Value IsNot Nothing Then
              Me.m_rowFlagColumnSettings.InsertValue = insertValProp.Value.ToString()
            End If
          End If

          Dim updateValProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN_UPDATE_VALUE")

          If updateValProp IsNot Nothing Then
            If updateValProp.Value IsNot Nothing Then
              Me.m_rowFlagColumnSettings.UpdateValue = updateValProp.Value.ToString()
            End If
          End If

          'grab the delete value setting
          Dim deleteValProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN_DELETE_VALUE")

          If deleteValProp IsNot Nothing Then
            If deleteValProp.Value IsNot Nothing Then
              Me.m_rowFlagColumnSettings.DeleteValue = deleteValProp.Value.ToString()
            End If
          End If

          Dim rowRejectValueProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN_REJECT_VALUE")

          If rowRejectValueProp IsNot Nothing Then
            If rowRejectValueProp.Value IsNot Nothing Then
              Me.m_rowFlagColumnSettings.RejectValue = rowRejectValueProp.Value.ToString()
            End If
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' Returns the first configuration problem as a message, or an empty string when there is none.
    ''' The checks are, in order: the connection string, the table name or variable for the access
    ''' mode, the saved mappings and, in row flag mode, that the row flag column is set and found
    ''' upstream.
    ''' </summary>
    Private Function ValidateConnectionMappingsAndAccessMode() As String
      Dim msg As String = String.Empty

      Dim connection As ConnectionManager = Me.GetConnectionManager("DestinationConnection")

      Try
        ' A connection manager that can't be read throws here and is reported the same way as an
        ' empty connection string.
        If String.IsNullOrEmpty(connection.ConnectionString) Then
          msg = "You must select a connection manager."
          Return msg

        End If

      Catch
        msg = "You must select a connection manager."
        Return msg

      End Try

      Dim destinationTablePropertyOrVariable As IDTSCustomProperty100

      If CInt(Me.ComponentMetaData.CustomPropertyCollection("AccessMode").Value) = 0 Then
        destinationTablePropertyOrVariable = Me.ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
        If Not Me.DoesPropertyHaveValue(destinationTablePropertyOrVariable) Then
          msg = "You must select a destination table"
          Return msg
        End If
      Else
        destinationTablePropertyOrVariable = Me.ComponentMetaData.CustomPropertyCollection("OpenRowsetVariable")
        If Not Me.DoesPropertyHaveValue(destinationTablePropertyOrVariable) Then
          msg = "You must select a destination table variable."
          Return msg
        End If
      End If

      ' Mappings are read from the input column properties; an empty list means the mapping UI was
      ' never saved.
      Dim cm As List(Of ColumnMapping) = Me.CreateColumnMappingsFromMetadata

      If cm Is Nothing OrElse cm.Count = 0 Then
        msg = "The column mappings where not saved. You must map columns in the UI for Upsert to run."

        Return msg
      Else

        Dim upsertMethod As Enums.UpsertMethod = Enums.UpsertMethod.Standard
        Dim upsertMethodProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("UPSERT_METHOD")

        If upsertMethodProp IsNot Nothing Then
          If upsertMethodProp.Value IsNot Nothing Then
            upsertMethod = CType(upsertMethodProp.Value, Enums.UpsertMethod)
          End If
        End If

        If upsertMethod = Enums.UpsertMethod.RowFlagCompare Then
          'Make sure that property info is set
          Dim rowFlagProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN")

          If rowFlagProp Is Nothing OrElse String.IsNullOrEmpty(rowFlagProp.Value.ToString()) Then
            msg = "The Row Flag Column needs to be defined"

            Return msg

          Else

            'check if the row flag column exists
            If SharedMethods.FindUpstreamVirtualInputColumnByName(Me.ComponentMetaData, rowFlagProp.Value.ToString()) Is Nothing Then
              msg = "The Row Flag Column [" + rowFlagProp.Value.ToString() + "] not found in the input columns"
              Return msg
            End If

          End If

        End If

        msg = String.Empty
      End If

      Return msg
    End Function

    ''' <summary>
    '''   Gets the command timeout.
    ''' </summary>
    Public ReadOnly Property CommandTimeout() As Int32

      Get
        ' Get the properties
        Dim p As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("COMMAND_TIMEOUT")

        ' Stays 0 when the property is missing or empty; SqlCommand treats a timeout of 0 as no
        ' limit.
        Dim timeOut As Int32 = 0

        If p IsNot Nothing Then
          If p.Value IsNot Nothing Then
            timeOut = CInt(p.Value)
          End If
        End If
        Return timeOut
      End Get
    End Property

    Public ReadOnly Property EnableIdentityInserts() As Boolean
      Get
        ' Read from the property each time it is used, so every caller sees the current setting.
        Return Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection("ENABLE_IDENTITY_INSERT").Value, CultureInfo.InvariantCulture)
      End Get
    End Property


#Region "SQL"

    ''' <summary>
    ''' All three statements are set by InitTempTable, and the insert statement is swapped
    ''' temporarily during the insert-only row-by-row pass.
    ''' </summary>
    Public Property InsertStatement() As String

    Public Property UpdateStatement() As String
    Public Property DeleteStatement() As String

    Private Sub ChangeInserts()
      Me.InsertStatement = Me.m_InsertOnlyInsertStatementBackup
    End Sub


    Private Sub ExecuteDeleteStatement()
      Dim t As DbCommand


      Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, "Executing Delete Statement", "", 0, False)

      ' A new command is created for each call, with the current command timeout.
      t = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), DeleteStatement, m_dbConnection, CommandTimeout)

      If Not Me.m_UsingExternalTransaction AndAlso Not Me.m_TurnOffInternalTransaction Then
        t.Transaction = Me.m_Transaction
      End If

      Dim rowsDeleted As Integer = t.ExecuteNonQuery()

    End Sub

    Private Function ExecuteInsertStatement() As Long
      Dim t As DbCommand

      Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, "Executing Insert Statement", "", 0, False)

      t = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), InsertStatement, m_dbConnection, CommandTimeout)


      If Not Me.m_UsingExternalTransaction AndAlso Not Me.m_TurnOffInternalTransaction Then
        t.Transaction = Me.m_Transaction
      End If

      ' Returns the rows-affected count, which is added to the running insert total.
      Return t.ExecuteNonQuery()
    End Function

    Private Function ExecuteUpdateStatement() As Long
      Dim t As DbCommand
      Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, "Executing Update Statement", "", 0, False)

      'create new command and get the number of rows updated
      t = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), UpdateStatement, m_dbConnection, CommandTimeout)

      If Not Me.m_UsingExternalTransaction AndAlso Not Me.m_TurnOffInternalTransaction Then
        t.Transaction = Me.m_Transaction
      End If

      Return t.ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' Runs a before or after script as one command on the destination connection, inside the
    ''' internal transaction when one is in use; its rows-affected count is not used.
    ''' </summary>
    Private Sub ExecuteSingleLineCommand(ByVal command As String)
      Dim t As DbCommand

      Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "Executing Script '{0}'", command), "", 0, False)

      t = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), command, m_dbConnection, CommandTimeout)

      If Not Me.m_UsingExternalTransaction AndAlso Not Me.m_TurnOffInternalTransaction Then
        t.Transaction = Me.m_Transaction
      End If

      Dim c As Integer = t.ExecuteNonQuery()

    End Sub

    Private Sub SetIdentityInsertOn()
      Dim t As DbCommand

      Me.ComponentFireInformation(0, Me.ComponentMetaData.Name, "Executing 'Set Identity Insert On'", "", 0, False)

      ' FixTableName formats the destination name inside SET IDENTITY_INSERT; the setting applies
      ' to the session, so it stays on for later buffers.
      t = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), "set identity_insert " + SharedMethods.FixTableName(Me.m_DestinationTableName) + " on", m_dbConnection, CommandTimeout)

      If Not Me.m_UsingExternalTransaction AndAlso Not Me.m_TurnOffInternalTransaction Then
        t.Transaction = Me.m_Transaction
      End If

      Dim i As Integer = t.ExecuteNonQuery()
    End Sub

    ''' <summary>
    '''   Executes the merge statement.
    ''' </summary>
    Private Sub ExecuteMergeStatement(ByVal identityInsertEnabled As Boolean, ByRef rowsUpdated As Long, ByRef rowsInserted As Long)

      ' The merge text is generated for each buffer from the current flags, so a change to
      ' m_EnableUpdates or m_hasDeleteStatement made in row flag mode takes effect here.
      Dim mergeStatement As String = m_tempTableHelper.CreateMergeStatement(Me.m_DestinationTableName, m_ColumnMappings, m_UpdateMappings, m_UpsertUpdateMethod, identityInsertEnabled, m_PostUpdateColumn, Me.m_rowFlagColumnSettings, Me.m_EnableInserts, Me.m_EnableUpdates, Me.m_hasDeleteStatement)

      'fire info statement that the command is being run
      Me.ComponentFireInformation(0, ComponentMetaData.Name, mergeStatement, "", 0, False)

      'create new command and get the number of rows updated
      Dim tCommand As DbCommand = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), mergeStatement, m_dbConnection, CommandTimeout)

      If Not Me.m_UsingExternalTransaction AndAlso Not Me.m_TurnOffInternalTransaction Then
        tCommand.Transaction = Me.m_Transaction
      End If

      ' The merge returns a result set of change and counts rows, which the adapter fills into a
      ' DataSet. Only INSERT and UPDATE rows set the counts, other change values are ignored, and
      ' a repeated change value overwrites the earlier one.
      Using myDataAdapter As New Data.SqlClient.SqlDataAdapter(DirectCast(tCommand, SqlCommand))

        Using myDataSet As New DataSet

          Dim i As Integer = myDataAdapter.Fill(myDataSet)

          For Each r As DataRow In myDataSet.Tables(0).Rows
            Dim m_Change As String = r("change").ToString

            ' Converted with the invariant culture, so a count that is not numeric throws and
            ' fails the buffer.
            Dim m_ChangeCount As Integer = Convert.ToInt32(r("counts"), CultureInfo.InvariantCulture)

            Select Case m_Change
              Case "INSERT"
                rowsInserted = m_ChangeCount
              Case "UPDATE"

                rowsUpdated = m_ChangeCount

            End Select
          Next

        End Using

      End Using

    End Sub

#End Region

  End Class

End Namespace
