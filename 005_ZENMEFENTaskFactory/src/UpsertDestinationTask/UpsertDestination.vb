' Implements a SQL Server Integration Services data flow destination that loads each pipeline
' buffer into a working temp table through a bulk writer and then applies generated insert, update
' and delete statements, or one merge statement, from that table to a destination table.
' PreExecute reads the custom properties, builds the column mappings, creates the temp table and
' its statements and opens a transaction; ProcessInput then handles each buffer in turn, and
' PostExecute commits what the component began. When a batch fails and the input redirects error
' rows, the buffer is replayed row by row so that only failing rows reach the error output. At
' design time, ProvideComponentProperties, PerformUpgrade, Validate and ReinitializeMetaData
' create the properties, migrate stored versions and keep the external metadata columns matched to
' the live table schema.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Globalization
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports GarbeNix.Common
Imports GarbeNix.Common.Helper
Imports ZENMEFEN.TaskFactory.UpsertDestinationTask.Enums
Imports ZENMEFEN.TaskFactory100

Namespace UpsertDestinationTask

    ''' <summary>
    ''' The upsert destination allows you to create an Update/Insert statement and defining update join key columns.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <DtsPipelineComponent(DisplayName:="TF Upsert Destination", Description:="The upsert destination will take data from the source pipeline and conditionally insert or update into the destination.", IconResource:="ZENMEFEN.TaskFactory.Upsert.ico", ComponentType:=ComponentType.DestinationAdapter, UITypeName:="ZENMEFEN.TaskFactory.UpsertDestinationTask.UI.UpsertDestinationUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", CurrentVersion:=12)>
    Public Class UpsertDestination
        Inherits BasePipelineComponent
        Implements IExtendedPipelineComponent

#Region "Member Variables"

        ''' <summary>
        ''' The class level connection
        ''' </summary>
        Private _mConn As Common.DbConnection = Nothing
        ''' <summary>
        ''' Begun by SetupTransaction, or by ExecuteRowByRowMerge, only when the package supplied no
        ''' transaction and the internal transaction is not turned off. Commands attach it only in
        ''' that same case.
        ''' </summary>
        Private _mTrans As Common.DbTransaction = Nothing
        ''' <summary>
        ''' Built from the input-column custom properties in SetupModuleLevelProperties. It drives
        ''' temp table creation, every generated statement, and the key check in SetupRowFlagMode.
        ''' </summary>
        Private _mColumnMappings As IList(Of ColumnMapping) = Nothing

        ''' <summary>
        ''' Update-side mappings, passed with _mUpdateMethod and _mPostUpdateColumn to both the
        ''' update and the merge statement generators.
        ''' </summary>
        Private _mColumnUpdateMappings As List(Of ColumnMapping) = Nothing
        ''' <summary>
        ''' Overwritten from the UPDATE_METHOD property in SetupModuleLevelProperties when that
        ''' property holds a value.
        ''' </summary>
        Private _mUpdateMethod As Enums.UpsertUpdateMethod = UpsertUpdateMethod.BulkUpdate
        ''' <summary>
        ''' Resolved in SetupModuleLevelProperties, either from DESTINATION_TABLE_NAME or from the
        ''' value of the variable named by OpenRowsetVariable.
        ''' </summary>
        Private _mSelectedTableName As String = String.Empty

        ''' <summary>
        ''' Created in SetupTempTableHelper during PreExecute. TempTableName, TruncateTempTable and
        ''' the end-of-rowset cleanup all dereference it, so none of them can run before PreExecute.
        ''' </summary>
        Private _mTempTableHelper As TempTableHelper
        ''' <summary>
        ''' In standard mode the insert and update flags come from ACTION_INSERT and ACTION_UPDATE.
        ''' Row flag mode forces all three flags on, and SendDataToDestination then resets updates
        ''' and deletes on each buffer from whether any mapping is a key.
        ''' </summary>
        Private _mRunInserts As Boolean = True
        Private _mRunUpdates As Boolean = True
        ''' <summary>
        ''' Deletes run only in row flag mode; no standard-mode property sets this flag.
        ''' </summary>
        Private _mRunDeletes As Boolean = False

        ''' <summary>
        ''' Column name passed to the update and merge generators; it is read from
        ''' POST_UPDATE_COLUMN.
        ''' </summary>
        Private _mPostUpdateColumn As String = String.Empty
        ''' <summary>
        ''' Consumes each whole buffer in ProcessInput and is disposed in PostExecute.
        ''' </summary>
        Private ReadOnly _mBulkWriter As New SqlPipelineBufferBulkCopyReader
        ''' <summary>
        ''' Writes one DataRow at a time during row-by-row replay. ExecuteRowByRowMerge swaps in a
        ''' fresh, reinitialized instance each time it runs.
        ''' </summary>
        Private _mRowByRowBulkWriter As New SqlPipelineBufferBulkCopyReaderSingleRow
        ''' <summary>
        ''' Set by a component name ending in "--DEBUG". It gates every message sent through
        ''' ComponentFireInformation.
        ''' </summary>
        Private _mDebugMode As Boolean = False

        'must call this in SendDataToDestination so we know if the last bulk insert was successful
        Private _mBulkCopySuccessful As Boolean = False
        ''' <summary>
        ''' Running totals across all buffers of one execution. SetupModuleLevelProperties resets
        ''' them, and SetInsertAndUpdateProperties adds to them after each successful send.
        ''' </summary>
        Private _mCurrentRowsInserted As Long = 0
        Private _mCurrentRowsUpdated As Long = 0
        ''' <summary>
        ''' True when AcquireConnections received a non-null transaction object. In that case the
        ''' component never begins, saves, rolls back or commits a transaction of its own.
        ''' </summary>
        Private _mIsPackageUsingTransaction As Boolean = False
        ''' <summary>
        ''' When true and there is no package transaction, commands run with no transaction at all,
        ''' and PostExecute commits nothing.
        ''' </summary>
        Private _mTurnOffInternalTransaction As Boolean = False
        ''' <summary>
        ''' Stays Nothing unless row flag mode is selected. ProcessInput passes the error output ID
        ''' to the bulk writer only when this is set, and passes 0 otherwise.
        ''' </summary>
        Private _mRowFlagColumnSettings As RowFlagColumnSettings = Nothing
        Private _mUpsertMethod As UpsertMethod = UpsertMethod.Standard
        Private _mUseMergeStatement As Boolean = False
        ''' <summary>
        ''' One entry per input column, in input collection order, with each column's buffer index.
        ''' Row-by-row replay reads buffer values through these entries.
        ''' </summary>
        Private _columnInfos As ColumnInfo()
        ''' <summary>
        ''' Empty table shaped from _columnInfos. ExecuteRowByRow takes new rows from it so that
        ''' column names line up with the ColumnInfo names.
        ''' </summary>
        Private _columnsTable As DataTable
        ''' <summary>
        ''' Buffer index of the ErrorDescription output column, or -1 when none was found. At -1,
        ''' failure messages are not written into the buffer.
        ''' </summary>
        Private _errorRowDescriptionIndex As Integer = -1
        ''' <summary>
        ''' ID of output 0, which ProvideComponentProperties and PerformUpgrade make the error
        ''' output. It is the target of every DirectErrorRow call.
        ''' </summary>
        Private _mainOutputId As Integer = 0
        Private _beforeScript As String = String.Empty
        Private _afterScript As String = String.Empty
        Private _failIfBeforeScriptFails As Boolean = False
        Private _failIfAfterScriptFails As Boolean = False
        ''' <summary>
        ''' Holds the normal insert statement while insert-only row-by-row replay swaps in a per-row
        ''' statement, so that it can be put back afterwards.
        ''' </summary>
        Private _lastInsertStatement As String = String.Empty

#End Region


        ''' <summary>
        ''' Exposed through IExtendedPipelineComponent so that helpers receiving this component can
        ''' enlist in the component's transaction.
        ''' </summary>
        Public ReadOnly Property Transaction As Common.DbTransaction Implements IExtendedPipelineComponent.Transaction
            Get
                Return _mTrans
            End Get
        End Property

        Public ReadOnly Property UsingExternalTransaction As Boolean Implements IExtendedPipelineComponent.UsingExternalTransaction
            Get
                Return _mIsPackageUsingTransaction
            End Get
        End Property

        ''' <summary>
        ''' The connection borrowed in AcquireConnections. It is Nothing before that call and after
        ''' ReleaseConnections.
        ''' </summary>
        Public ReadOnly Property Connection As DbConnection Implements IExtendedPipelineComponent.Connection
            Get
                Return _mConn
            End Get
        End Property

        Public ReadOnly Property TempTableName As String Implements IExtendedPipelineComponent.TempTableName
            Get
                ' Wraps the helper's temp table name in square brackets: a helper name of
                ' tmpOrders gives "[tmpOrders]". _mTempTableHelper is only created in PreExecute,
                ' so reading this earlier dereferences Nothing.
                Return String.Format(System.Globalization.CultureInfo.InvariantCulture, "[{0}]", _mTempTableHelper.GetTempTableName(_mSelectedTableName))
            End Get
        End Property

        ''' <summary>
        ''' Forwards to the PipelineComponent shared conversion so that helpers holding this
        ''' component through the interface can map buffer types to managed types.
        ''' </summary>
        Friend Function BufferTypeToDataRecordType(type As DataType) As Type Implements IExtendedPipelineComponent.BufferTypeToDataRecordType
            Return PipelineComponent.BufferTypeToDataRecordType(type)
        End Function

        ''' <summary>
        ''' Forwards to the base shared method. isLong is ByRef and reports whether the type was
        ''' treated as long data.
        ''' </summary>
        Friend Function ConvertBufferDataTypeToFitManaged(dt As DataType, ByRef isLong As Boolean) As DataType Implements IExtendedPipelineComponent.ConvertBufferDataTypeToFitManaged
            Return PipelineComponent.ConvertBufferDataTypeToFitManaged(dt, isLong)
        End Function

        ''' <summary>
        ''' Creates a data table that will hold all incoming data
        ''' </summary>
        Private Function CreateInputDataTable(columnInfo As ColumnInfo()) As DataTable
            ' Each column takes its name from ColumnInfo and its managed type from the buffer
            ' type. The type is first narrowed by ConvertBufferDataTypeToFitManaged and then
            ' mapped through BufferTypeToDataRecordType.
            Dim targetTable As New DataTable()
            For Each col As ColumnInfo In columnInfo
                ' The long-data flag from the conversion is not needed for the DataTable, so a
                ' throwaway local receives it.
                Dim bln As Boolean = False
                Dim dr As DataColumn = targetTable.Columns.Add(col.Name, BufferTypeToDataRecordType(ConvertBufferDataTypeToFitManaged(col.DataType, bln)))
                ' Every column accepts DBNull, because GetValueFromBuffer returns DBNull.Value for
                ' each null buffer cell.
                dr.AllowDBNull = True
            Next
            Return targetTable
        End Function

        ''' <summary>
        ''' Creates column info array for bulk transfers
        ''' </summary>
        Private Function CreateColumnInfosArray() As ColumnInfo()
            ' Reads only input 0; Validate rejects any component that has other than one input.
            Dim input As Wrapper.IDTSInput100 = ComponentMetaData.InputCollection(0)
            Dim columnInfoList As New List(Of ColumnInfo)
            For Each inputColumn As Wrapper.IDTSInputColumn100 In input.InputColumnCollection
                Dim curColumnInfo As New ColumnInfo
                ' The lineage ID is resolved against the input's buffer layout at execution time,
                ' which is why this runs in PreExecute and not at design time.
                Dim lineageId As Integer = inputColumn.LineageID
                If lineageId > -1 Then
                    curColumnInfo.BufferIndex = BufferManager.FindColumnByLineageID(input.Buffer, lineageId)
                Else
                    ' A negative lineage ID yields -1, so that no buffer lookup is attempted for
                    ' that column.
                    curColumnInfo.BufferIndex = -1
                End If

                curColumnInfo.Name = inputColumn.Name
                curColumnInfo.DataType = inputColumn.DataType
                curColumnInfo.Length = inputColumn.Length
                curColumnInfo.Precision = inputColumn.Precision
                curColumnInfo.Scale = inputColumn.Scale
                curColumnInfo.Length = inputColumn.Length
                curColumnInfo.CodePage = inputColumn.CodePage
                ' List order follows InputColumnCollection, and CreateInputDataTable and
                ' ExecuteRowByRow both rely on that order through the array.
                columnInfoList.Add(curColumnInfo)
            Next
            Return columnInfoList.ToArray()
        End Function

        ''' <summary>
        ''' User should always overload if they own the connection to your code
        ''' But you CANNOT acquire it. You are borrowing it and you must return it without
        ''' closing it.
        ''' 
        ''' you can either set the class level objects here directly or call GetConnection()
        ''' </summary>
        Public Overrides Sub AcquireConnections(trans As Object)

            ' Get the connection for the component.
            If (ComponentMetaData.Name.EndsWith("--DEBUG", StringComparison.Ordinal)) Then
                ' Debug mode can be switched on from here or from PreExecute, whichever runs
                ' first, by naming the component with a "--DEBUG" suffix.
                _mDebugMode = True
                DebugMode = True
            End If

            ' A non-null transaction object means the package runs this data flow in a
            ' transaction. SetupTransaction then sets XACT_ABORT instead of beginning a
            ' transaction.
            _mIsPackageUsingTransaction = trans IsNot Nothing

            ' Borrows the connection from the "DestinationConnection" runtime connection. Validate
            ' skips its runtime checks while this is still Nothing.
            _mConn = GetConnection(trans, "DestinationConnection", False)
        End Sub

        ''' <summary>
        ''' All Components should have this as it takes care of any upgrade info that you may want to 
        ''' throw at a new version of your component.
        ''' Add new versions as needed.
        ''' </summary>
        ''' <param name="pipelineVersion"></param>
        Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)
            ' Reads CurrentVersion from this class's DtsPipelineComponent attribute, which is 12
            ' here.
            Dim currentVersion As Integer = CType(Attribute.GetCustomAttribute(Me.GetType, GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute).CurrentVersion
            ' Each step below tests the stored version, and that version is only overwritten at
            ' the end. A component stored at version 5 therefore runs UpgradeToV5,
            ' UpgradeToVersion6, UpgradeToV7, UpgradeToV8 and the version 9 and version 12
            ' property additions, in that order.
            If (ComponentMetaData.Version < currentVersion) Then
                ' Add upgrade Info
                If (ComponentMetaData.Version = 1) Then
                    'COMMAND_TIMEOUT
                    SharedMethods.CreateCustomProperty(ComponentMetaData, "COMMAND_TIMEOUT", String.Empty, 0, "", True)
                End If

                ' Stored versions 1 to 3 run this step.
                If (ComponentMetaData.Version < 4) Then

                    ' Must run before UpgradeToVersion6, which reads the UPDATE_METHOD and
                    ' COLUMN_MAPPINGS_UPDATE_METHOD properties that this step creates.
                    UpgradeToV3()
                End If

                If (ComponentMetaData.Version <= 4) Then
                    'TURN_OFF_INTERNAL_TRANSACTION
                    SharedMethods.CreateCustomProperty(ComponentMetaData, "TURN_OFF_INTERNAL_TRANSACTION", String.Empty, False, "", True)
                End If

                If (ComponentMetaData.Version <= 5) Then

                    ' Creates AccessMode and OpenRowsetVariable, which UpgradeToV8 reads later in
                    ' the same pass.
                    UpgradeToV5()
                End If
                If (ComponentMetaData.Version <= 6) Then
                    UpgradeToVersion6()
                End If
                ' Guarantees the error output exists before UpgradeToV7 indexes
                ' OutputCollection(0).
                If (ComponentMetaData.OutputCollection.Count = 0) Then
                    AddErrorOutput("Error Output", ComponentMetaData.InputCollection(0).ID, 1)

                End If

                If (ComponentMetaData.Version < 7) Then

                    UpgradeToV7()
                End If

                If (ComponentMetaData.Version < 8) Then
                    UpgradeToV8()
                End If

                If (ComponentMetaData.Version < 9) Then
                    SharedMethods.CreateCustomProperty(ComponentMetaData, "Use Merge Statement", "Use a merge statement for the insert and updates instead of two seperate insert and update statements", False, "", True)
                End If

                ' Adds the before and after script properties that SetupModuleLevelProperties
                ' reads unconditionally, so every component stored below version 12 must receive
                ' them.
                If (ComponentMetaData.Version < 12) Then
                    SharedMethods.CreateCustomProperty(ComponentMetaData, "Before Script", "The script to run before each buffer is sent to the destination", String.Empty, "", True)
                    SharedMethods.CreateCustomProperty(ComponentMetaData, "After Script", "The script to run after each buffer is sent to the destination", String.Empty, "", True)
                    SharedMethods.CreateCustomProperty(ComponentMetaData, "Fail Component If Before Script Throws Exception", "Set to true if you want the component to fail if the before script throws an exception.", False, "", True)
                    SharedMethods.CreateCustomProperty(ComponentMetaData, "Fail Component If After Script Throws Exception", "Set to true if you want the component to fail if the after script throws an exception.", False, "", True)
                End If

            End If

            ' Runs even when no upgrade was needed, so a stored version above CurrentVersion is
            ' also reset to 12.
            ComponentMetaData.Version = currentVersion
        End Sub

        ''' <summary>
        ''' Adds the custom temp table properties, then rewrites stored variable names into
        ''' qualified form. A stored name of RowCount becomes "&lt;namespace&gt;::RowCount" when
        ''' GetVariable finds the variable, and "User::RowCount" when it does not.
        ''' </summary>
        Private Sub UpgradeToV8()


            SharedMethods.CreateCustomProperty(ComponentMetaData, "Use Custom Temp Table", "Indicates the Upsert destination will use a custom definition for it's temp table creation", False, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Custom Temp Table Definition", "Definition of the custom temp table script", String.Empty, "", True)

            ' Only variable access mode, AccessMode value 1, stores the destination table as a
            ' variable name.
            If CInt(Me.ComponentMetaData.CustomPropertyCollection("AccessMode").Value) = 1 Then 'Do update if using variable mode

                Dim name As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("OpenRowsetVariable")


                ' Skips unset values and the "<Select Variable>" placeholder the UI leaves when
                ' nothing was chosen.
                If DoesPropertyHaveValue(name) AndAlso name.Value.ToString() <> "<Select Variable>" Then

                    Dim dtsvar As IDTSVariable100 = GetVariable(name.Value.ToString())

                    If dtsvar IsNot Nothing Then
                        'the variable is at parent level
                        SharedMethods.SetCustomProperty(Me.ComponentMetaData.CustomPropertyCollection,
                                                        "OpenRowsetVariable", $"{dtsvar.Namespace}::{name.Value}")
                    Else
                        SharedMethods.SetCustomProperty(Me.ComponentMetaData.CustomPropertyCollection,
                                                        "OpenRowsetVariable", $"User::{name.Value}")
                    End If
                End If
            End If

            ' Applies the same qualification to the insert row count variable; the update row
            ' count variable below follows the identical pattern.
            If DoesPropertyHaveValue(Me.ComponentMetaData.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE")) AndAlso Me.ComponentMetaData.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE").Value.ToString <> "<Select Variable>" Then


                Dim var As IDTSVariable100 = GetVariable(Me.ComponentMetaData.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE").Value.ToString)

                If var IsNot Nothing Then
                    'the variable is at parent level
                    SharedMethods.SetCustomProperty(Me.ComponentMetaData.CustomPropertyCollection,
                                                    "INSERT_ROWS_COUNT_VARIABLE", $"{var.Namespace}::{Me.ComponentMetaData.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE").Value}")
                Else
                    SharedMethods.SetCustomProperty(Me.ComponentMetaData.CustomPropertyCollection,
                                                    "INSERT_ROWS_COUNT_VARIABLE", $"User::{Me.ComponentMetaData.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE").Value}")
                End If
            End If

            If DoesPropertyHaveValue(Me.ComponentMetaData.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE")) AndAlso Me.ComponentMetaData.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE").Value.ToString <> "<Select Variable>" Then

                Dim var As IDTSVariable100 = GetVariable(Me.ComponentMetaData.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE").Value.ToString)
                If var IsNot Nothing Then
                    'the variable is at parent level
                    SharedMethods.SetCustomProperty(Me.ComponentMetaData.CustomPropertyCollection,
                                                    "UPDATE_ROWS_COUNT_VARIABLE", $"{var.Namespace}::{Me.ComponentMetaData.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE").Value}")
                Else
                    SharedMethods.SetCustomProperty(Me.ComponentMetaData.CustomPropertyCollection,
                                                    "UPDATE_ROWS_COUNT_VARIABLE", $"User::{Me.ComponentMetaData.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE").Value}")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adds a 1024-character Unicode ErrorDescription column to the error output, but only when
        ''' no column of that exact name is already there.
        ''' </summary>
        Private Sub UpgradeToV7()

            Dim hasErrorColumn As Boolean = False
            For Each col As Wrapper.IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                If col.Name = "ErrorDescription" Then
                    hasErrorColumn = True
                    Exit For
                End If
            Next
            If Not hasErrorColumn Then

                Dim dr As Wrapper.IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New
                dr.Name = "ErrorDescription"
                dr.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)
            End If
        End Sub

        ''' <summary>
        ''' Creates the row flag, access mode and variable properties with defaults of standard
        ''' upsert and table access mode. The enum type converters let the properties grid show the
        ''' named values.
        ''' </summary>
        Private Sub UpgradeToV5()


            SharedMethods.CreateCustomProperty(ComponentMetaData, "UPSERT_METHOD", String.Empty, UpsertMethod.Standard, "", True).TypeConverter = GetType(UpsertMethod).AssemblyQualifiedName
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN", String.Empty, String.Empty, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_INSERT_VALUE", String.Empty, String.Empty, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_DELETE_VALUE", String.Empty, String.Empty, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_REJECT_VALUE", String.Empty, String.Empty, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_UPDATE_VALUE", String.Empty, String.Empty, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "AccessMode", String.Empty, UpsertAccessModeEnum.Table, "", True).TypeConverter = GetType(UpsertAccessModeEnum).AssemblyQualifiedName
            SharedMethods.CreateCustomProperty(ComponentMetaData, "OpenRowsetVariable", String.Empty, String.Empty, "", True)
        End Sub

        ''' <summary>
        ''' Creates the update-method and action properties, then reserializes COLUMN_MAPPINGS from
        ''' its XML form into the list format that UpgradeToVersion6 deserializes.
        ''' </summary>
        Private Sub UpgradeToV3()

            Dim updateMethodProperty As Wrapper.IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "UPDATE_METHOD", String.Empty, Enums.UpsertUpdateMethod.BulkUpdate, "", True)
            updateMethodProperty.TypeConverter = GetType(Enums.UpsertUpdateMethod).AssemblyQualifiedName
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ACTION_INSERT", String.Empty, True, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ACTION_UPDATE", String.Empty, True, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "COLUMN_MAPPINGS_UPDATE_METHOD", String.Empty, String.Empty, "", True).TypeConverter = GetType(List(Of ColumnMapping)).AssemblyQualifiedName
            SharedMethods.CreateCustomProperty(ComponentMetaData, "POST_UPDATE_COLUMN", String.Empty, String.Empty, "", True)


            Dim dtsProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("COLUMN_MAPPINGS")
            Dim v As Object = dtsProperty.Value
            'Convert Property to New Including Update Mappings if mappings are not null
            If v IsNot Nothing AndAlso Not String.IsNullOrEmpty(CStr(v)) Then
                Dim mappings As IList(Of ColumnMapping) = SharedMethods.ConvertXMLIntoMappings(CStr(v))
                ComponentMetaData.CustomPropertyCollection("COLUMN_MAPPINGS").Value = SharedMethods.SerializeListObject(mappings)

            End If

            SharedMethods.CreateCustomProperty(ComponentMetaData, "TURN_OFF_INTERNAL_TRANSACTION", String.Empty, False, "", True)
        End Sub

        Private Sub UpgradeToVersion6()
            ' Moves the serialized COLUMN_MAPPINGS list into custom properties on each input
            ' column and then deletes the list property. Nothing happens when the property is
            ' missing or empty.
            Dim colItem As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "COLUMN_MAPPINGS")

            If colItem Is Nothing OrElse String.IsNullOrEmpty(Convert.ToString(colItem.Value, CultureInfo.InvariantCulture)) Then
                Return
            End If
            Dim columnMappings As List(Of ColumnMapping) = SharedMethods.DeserializeListObject(Of ColumnMapping)(colItem.Value.ToString)
            Dim updateColumnMappings As List(Of ColumnMapping) = Nothing

            Dim existingProp As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("COLUMN_MAPPINGS_UPDATE_METHOD")
            ' Update mappings are optional; without them, the update-specific column properties
            ' are simply not written.
            If existingProp IsNot Nothing AndAlso Not String.IsNullOrEmpty(Convert.ToString(existingProp.Value, CultureInfo.InvariantCulture)) Then
                updateColumnMappings = SharedMethods.DeserializeListObject(Of ColumnMapping)(existingProp.Value.ToString)
            End If
            Dim virtualInput As Wrapper.IDTSVirtualInput100 = ComponentMetaData.InputCollection(0).GetVirtualInput()
            Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)
            ' Defaults to BulkUpdate when UPDATE_METHOD is absent or null, and BulkUpdate skips
            ' the update mapping conversion below.
            Dim updateMethod As Enums.UpsertUpdateMethod = Enums.UpsertUpdateMethod.BulkUpdate
            Dim updateMethProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("UPDATE_METHOD")
            If updateMethProperty IsNot Nothing AndAlso updateMethProperty.Value IsNot Nothing Then
                updateMethod = CType(updateMethProperty.Value, Enums.UpsertUpdateMethod)
            End If
            For Each cMapping As ColumnMapping In columnMappings
                Dim dtsInputColumn As Wrapper.IDTSInputColumn100 = Nothing
                Try

                    ' GetInputColumnByName throws when the column is not yet selected, so the
                    ' failure is swallowed and the virtual input is tried next.
                    dtsInputColumn = ComponentMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByName(String.Empty, cMapping.InputColumn)
                Catch
                End Try
                'check virtual input
                If dtsInputColumn Is Nothing Then
                    Try
                        Dim vColumn As Wrapper.IDTSVirtualInputColumn100 = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByName(String.Empty, cMapping.InputColumn)
                        ' Selects the upstream column as read-only, which turns a mapped but
                        ' unselected column into a real input column.
                        dtsInputColumn = SetUsageType(input.ID, virtualInput, vColumn.LineageID, DTSUsageType.UT_READONLY)
                    Catch

                    End Try

                End If
                ' A mapping whose column exists in neither collection is dropped from the upgrade.
                ' Its notice passes through ComponentFireInformation, which only forwards in debug
                ' mode.
                If dtsInputColumn Is Nothing Then
                    ComponentFireInformation(0, ComponentMetaData.Name, String.Format(CultureInfo.CurrentCulture, "Could not find input column '{0}' when upgrading the component. It will be removed from the column mappings", cMapping.InputColumn), "", 0, False)
                    Continue For
                End If
                ' The "<ignore>" destination marks a column the user chose not to map, so it is
                ' deselected instead of linked.
                If cMapping.DestinationColumn = "<ignore>" Then
                    SetUsageType(input.ID, virtualInput, dtsInputColumn.LineageID, DTSUsageType.UT_IGNORED)
                Else
                    Dim externalColumn As Wrapper.IDTSExternalMetadataColumn100 = Nothing
                    Try
                        ' Looks up the external column by name, which throws when it is absent.
                        ' The catch then creates one with the input column's type, length,
                        ' precision, scale and code page, and links it.
                        externalColumn = input.ExternalMetadataColumnCollection(cMapping.DestinationColumn)
                        dtsInputColumn.ExternalMetadataColumnID = externalColumn.ID
                    Catch
                        externalColumn = input.ExternalMetadataColumnCollection.[New]
                        externalColumn.Name = cMapping.DestinationColumn
                        externalColumn.DataType = dtsInputColumn.DataType
                        externalColumn.Length = dtsInputColumn.Length
                        externalColumn.Precision = dtsInputColumn.Precision
                        externalColumn.Scale = dtsInputColumn.Scale
                        externalColumn.CodePage = dtsInputColumn.CodePage
                        dtsInputColumn.ExternalMetadataColumnID = externalColumn.ID
                    End Try

                    ' These per-column properties replace the removed COLUMN_MAPPINGS list and are
                    ' what the metadata-driven mapping builders read from now on.
                    SharedMethods.CreateCustomPropertyInCollection(dtsInputColumn.CustomPropertyCollection,
                        "DestinationColumn",
                        "Destination column name",
                        "", "", True, False).Value = cMapping.DestinationColumn
                    SharedMethods.CreateCustomPropertyInCollection(dtsInputColumn.CustomPropertyCollection,
                        "IsKeyColumn",
                        "Is Column A Key",
                        "", "", True, False).Value = cMapping.IsKey
                    SharedMethods.CreateCustomPropertyInCollection(dtsInputColumn.CustomPropertyCollection,
                        "IsIdentityColumn",
                        "Is Column An Identity Column",
                        "", "", True, False).Value = cMapping.IsDestinationIdentity

                    ' Update column properties are written only for update methods other than
                    ' BulkUpdate, and only when update mappings were saved.
                    If updateMethod <> UpsertUpdateMethod.BulkUpdate AndAlso updateColumnMappings IsNot Nothing Then
                        'find the update column and set the custom properties
                        UpgradeColumnMappings(cMapping, dtsInputColumn, updateColumnMappings)
                    End If

                End If
            Next
            ' Removed only after every mapping has been converted, so a failure inside the loop
            ' leaves the original list in place.
            ComponentMetaData.CustomPropertyCollection.RemoveObjectByID(colItem.ID)
        End Sub

        ''' <summary>
        ''' Need to convert UpsertColumnMappings into custom properties
        ''' </summary>
        ''' <param name="mapping">New ColumnMapping format</param>
        ''' <param name="inputColumn">The input column coming in to properties from</param>
        ''' <param name="updateColumnMappings">Update ColumnMapping that contains the information that will be used in the update</param>
        Private Shared Sub UpgradeColumnMappings(mapping As ColumnMapping, inputColumn As Wrapper.IDTSInputColumn100, updateColumnMappings As List(Of ColumnMapping))
            ' Matches by input column name and stops at the first match. Both values written come
            ' from the update mapping. UpdateMethodDestinationColumn is written only when the update
            ' mapping names a destination column.
            For Each cm As ColumnMapping In updateColumnMappings
                ' Comparison is an exact, case-sensitive string match on the input column name.
                If cm.InputColumn = inputColumn.Name Then
                    SharedMethods.CreateCustomPropertyInCollection(inputColumn.CustomPropertyCollection,
                        "UseAsUpdateMatchColumn",
                        "Set to true if the column will be used as a column match during updates",
                        "", "", True, False).Value = cm.IsKey
                    ' A missing destination name leaves UpdateMethodDestinationColumn unset but
                    ' keeps the match flag just written.
                    If String.IsNullOrEmpty(cm.DestinationColumn) Then
                        Exit For
                    End If
                    SharedMethods.CreateCustomPropertyInCollection(inputColumn.CustomPropertyCollection,
                       "UpdateMethodDestinationColumn",
                       "Update Method Destination Column",
                       "", "", True, False).Value = cm.DestinationColumn
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Implement the locations where you return the connection.
        ''' from GetConnection
        ''' call ReleaseConnection
        ''' </summary>
        Public Overrides Sub ReleaseConnections()
            ' Called by the runtime after execution and validation. _mConn is cleared afterwards
            ' so that Validate and ReinitializeMetaData treat the component as disconnected.
            If _mConn IsNot Nothing Then
                Dim runtimeConnection As [Wrapper].IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection("DestinationConnection")
                If TypeOf _mConn Is Common.DbConnection Then
                    _mConn.Close()
                Else
                    runtimeConnection.ConnectionManager.ReleaseConnection(_mConn)
                End If
            End If
            _mConn = Nothing
        End Sub

        ''' <summary>
        ''' Upon Add to Data Flow the component will lay down inputs ouputs and custom 
        ''' properties as needed.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()
            ' Start by removing everything

            RemoveAllInputsOutputsAndCustomProperties()
            ' Resets the name, so the "--DEBUG" suffix that enables debug mode has to be added
            ' after the component is placed.
            ComponentMetaData.Name = "TF Upsert Destination"
            ComponentMetaData.Description = "The Upsert Destination takes input data coming from the pipeline and then conditionally inserts, updates or deletes data from the destination."
            ComponentMetaData.ContactInfo = "Upsert Destinaton; Example Tools, Inc; Task Factory (c) 2009 - 2016 Example Tools, Inc; http://www.vendor.example;support@vendor.example"

            ' Add your custom properties and output and inputs and connections here
            CreateCustomProperties()

            ' set the current version so older properties won't show up
            SetComponentVersion()

            ' Add your connection
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
            ' Named "DestinationConnection", the name every GetConnection and GetConnectionManager
            ' call in this class uses.
            Dim runtimeConnection As [Wrapper].IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.[New]()
            runtimeConnection.Name = "DestinationConnection"
            runtimeConnection.Description = "Connection for the destination"

            ' Add your input
            Dim input As [Wrapper].IDTSInput100 = ComponentMetaData.InputCollection.[New]()
            input.Name = "Input"
            ' Marking the input as having side effects keeps the data flow engine from removing
            ' this destination as an unused component.
            input.HasSideEffects = True
            ' External metadata columns stand for the destination table's columns. Validate and
            ' ReinitializeMetaData compare them with the live schema.
            input.ExternalMetadataColumnCollection.IsUsed = True
            input.ErrorOrTruncationOperation = "Error or Truncation"
            ' Default disposition is failing the component. Users can change it to redirect or
            ' ignore, and ProcessInput branches on that value.
            input.ErrorRowDisposition = [Wrapper].DTSRowDisposition.RD_FailComponent

            ' The error output becomes output 0, the index that _mainOutputId, UpgradeToV7 and
            ' SetupBulkCopy read.
            AddErrorOutput("Error Output", ComponentMetaData.InputCollection(0).ID, 1)

            ' Receives the exception message for redirected rows; SetupBulkCopy finds its buffer
            ' index through its lineage ID.
            Dim dr As [Wrapper].IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection.[New]()
            dr.Name = "ErrorDescription"
            dr.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)

            ' Lets the designer offer error and truncation dispositions for this component.
            ComponentMetaData.UsesDispositions = True
            ' Enables the schema comparison branch in Validate once a connection exists.
            ComponentMetaData.ValidateExternalMetadata = True
        End Sub

        ''' <summary>
        ''' Creates custom properties
        ''' </summary>
        Private Sub CreateCustomProperties()
            ' Default values here match those added by PerformUpgrade, so upgraded and new
            ' components read the same property set.
            SharedMethods.CreateCustomProperty(ComponentMetaData, "DESTINATION_TABLE_NAME", String.Empty, "", "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ENABLE_IDENTITY_INSERT", String.Empty, False, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "INSERT_ROWS_COUNT_VARIABLE", String.Empty, "", "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "UPDATE_ROWS_COUNT_VARIABLE", String.Empty, "", "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "COMMAND_TIMEOUT", String.Empty, 0, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "UPDATE_METHOD", String.Empty, UpsertUpdateMethod.BulkUpdate, "", True).TypeConverter = GetType(Enums.UpsertUpdateMethod).AssemblyQualifiedName
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ACTION_UPDATE", String.Empty, True, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ACTION_INSERT", String.Empty, True, "", True)


            SharedMethods.CreateCustomProperty(ComponentMetaData, "POST_UPDATE_COLUMN", String.Empty, "", "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "TURN_OFF_INTERNAL_TRANSACTION", String.Empty, False, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN", String.Empty, String.Empty, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_INSERT_VALUE", String.Empty, String.Empty, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_DELETE_VALUE", String.Empty, String.Empty, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_REJECT_VALUE", String.Empty, String.Empty, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ROW_FLAG_COLUMN_UPDATE_VALUE", String.Empty, String.Empty, "", True)
            ' AccessMode 0 reads the table name from DESTINATION_TABLE_NAME; any other value reads
            ' it from the variable named in OpenRowsetVariable.
            SharedMethods.CreateCustomProperty(ComponentMetaData, "AccessMode", String.Empty, UpsertAccessModeEnum.Table, "", True).TypeConverter = GetType(UpsertAccessModeEnum).AssemblyQualifiedName
            SharedMethods.CreateCustomProperty(ComponentMetaData, "OpenRowsetVariable", String.Empty, String.Empty, "", True)

            SharedMethods.CreateCustomProperty(ComponentMetaData, "UPSERT_METHOD", String.Empty, UpsertMethod.Standard, "", True).TypeConverter = GetType(UpsertMethod).AssemblyQualifiedName
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Use Custom Temp Table", "Indicates the Upsert destination will use a custom definition for it's temp table creation", False, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Custom Temp Table Definition", "Definition of the custom temp table script", String.Empty, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Use Merge Statement", "Use a merge statement for the insert and updates instead of two seperate insert and update statements", False, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Before Script", "The script to run before each buffer is sent to the destination", String.Empty, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "After Script", "The script to run after each buffer is sent to the destination", String.Empty, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Fail Component If Before Script Throws Exception", "Set to true if you want the component to fail if the before script throws an exception.", False, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Fail Component If After Script Throws Exception", "Set to true if you want the component to fail if the after script throws an exception.", False, "", True)
        End Sub

        ''' <summary>
        ''' Validate the component
        ''' </summary>
        Public Overrides Function Validate() As [Wrapper].DTSValidationStatus

            ' Runs before any other check, so a failed license check stops validation before
            ' metadata is inspected.
            Licensing.CheckLicense("IsUpsertDestinationEnabled")
            Dim isValid As [Wrapper].DTSValidationStatus

            'must have only 1 input
            If ComponentMetaData.InputCollection.Count <> 1 Then
                ErrorSupport.FireErrorWithArgs(-1073548540, False, "Incorrect number of inputs. Only one is allowed")
                Return [Wrapper].DTSValidationStatus.VS_ISBROKEN
            Else
                'Need to firs validate the design time settings. That way the next settings
                'do not fail (such as destination table does not exist).
                Dim validMessage As String = ValidateDesignTimeSettings()
                Dim destinationTableName As String
                If validMessage.Length > 0 Then
                    ErrorSupport.FireErrorWithArgs(-1073548540, False, validMessage)
                    Return [Wrapper].DTSValidationStatus.VS_ISBROKEN
                End If
                ' Returning VS_NEEDSNEWMETADATA asks the designer to call ReinitializeMetaData
                ' instead of reporting the component as broken.
                If Not ComponentMetaData.AreInputColumnsValid Then
                    Return [Wrapper].DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If
                Dim accessMode As Integer = CInt(ComponentMetaData.CustomPropertyCollection("AccessMode").Value)
                destinationTableName = String.Empty
                If accessMode = 0 Then
                    Dim tableProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
                    If DoesPropertyHaveValue(tableProperty) Then
                        destinationTableName = tableProperty.Value.ToString()
                    End If
                Else
                    Dim varProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("OpenRowsetVariable")
                    If DoesPropertyHaveValue(varProperty) Then
                        ' In variable mode the variable's value, not its name, becomes the table
                        ' name.
                        destinationTableName = GetVariableValue(varProperty.Value.ToString()).ToString()
                    End If
                End If

                'Check for runtime errors

                'connection is not acquired yet so the runtime checks are skipped
                If _mConn Is Nothing Then
                    ' At design time without an acquired connection, the schema-dependent checks
                    ' below are skipped and the component reports valid.
                    Return [Wrapper].DTSValidationStatus.VS_ISVALID
                End If

                'If the ValidateExternalMetadata is set to false, warning and errors have already been given
                'at design time and we need to see what the next steps are before returning VS_ISVALID.
                If Not ComponentMetaData.ValidateExternalMetadata Then
                    ' With external validation off, only the base checks run and the table is not
                    ' queried.
                    Return MyBase.Validate()
                End If


                ' This helper exists only for the custom temp table script check; the
                ' execution-time helper is built separately in SetupTempTableHelper.
                Dim helper As New TempTableHelper(_mConn, GetConnectionManager("DestinationConnection"))
                'this is the input
                Dim input As Wrapper.IDTSInput100 = ComponentMetaData.InputCollection(0)

                'check for missing columns in destination table
                Dim destinationTable As DataTable

                Try
                    ' The only schema failure that breaks validation. Every later mismatch is
                    ' raised as a warning and leaves the status to the base Validate.
                    destinationTable = GetDestinationSchemaTable(destinationTableName, "DestinationConnection", _mConn)
                Catch ex As Exception
                    ErrorSupport.FireErrorWithArgs(-1073548540, False, ex.Message)
                    Return [Wrapper].DTSValidationStatus.VS_ISBROKEN
                End Try

                ValidateMissingColumnsFromTable(destinationTableName, input, destinationTable)
                ValidateExternalColumnsToTable(destinationTableName, input, destinationTable)

                Dim selectedMethod As UpsertMethod = UpsertMethod.Standard

                Dim u As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("UPSERT_METHOD")
                If u IsNot Nothing AndAlso u.Value IsNot Nothing Then
                    selectedMethod = CType(u.Value, UpsertMethod)
                End If

                If selectedMethod = UpsertMethod.RowFlagCompare Then
                    ' Identity warnings are only relevant in row flag mode.
                    ValidateRowFlagMode(destinationTableName)
                End If
                ValidateColumnLengths()
                ValidateCustomTempTable(selectedMethod, helper)

                isValid = MyBase.Validate()

            End If
            Return isValid
        End Function

        ''' <summary>
        ''' Warns when the custom temp table script yields no table name, and in row flag mode when
        ''' the script does not contain the row flag column name. The Contains test is
        ''' case-sensitive, so a column written with different casing in the script also triggers
        ''' the warning.
        ''' </summary>
        Private Sub ValidateCustomTempTable(method As UpsertMethod, helper As TempTableHelper)
            If Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("Use Custom Temp Table").Value, CultureInfo.InvariantCulture) Then
                Dim s As String = ComponentMetaData.CustomPropertyCollection("Custom Temp Table Definition").Value.ToString()

                If String.IsNullOrEmpty(helper.GetTableNameFromScript(s)) Then
                    ComponentMetaData.FireWarning(9, ComponentMetaData.Name, "Could not determine temp table name from the script. Please verify the name of the table exists in the script.", "", 0)
                End If

                If method = UpsertMethod.RowFlagCompare Then
                    Dim rowFlagColumn As String = ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN").Value.ToString()
                    If Not String.IsNullOrEmpty(rowFlagColumn) AndAlso Not s.Contains(rowFlagColumn) Then
                        ComponentMetaData.FireWarning(9, ComponentMetaData.Name, $"The row flag column '{rowFlagColumn}' was not found in the Custom Temp Table Definition. This will cause a failure when upsert is run. Add the row flag column '{rowFlagColumn}' to the script.", "", 0)
                    End If
                End If

            End If
        End Sub

        ''' <summary>
        ''' Compares each linked input column with its external column and warns only when both are
        ''' string types and the table column is shorter. An external DT_WSTR of 50 against an input
        ''' DT_STR of 100 warns; 100 against 50 does not.
        ''' </summary>
        Private Sub ValidateColumnLengths()
            For Each c As Wrapper.IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                ' An ExternalMetadataColumnID of 0 means the input column is not mapped to a table
                ' column.
                If c.ExternalMetadataColumnID > 0 Then
                    'Find the external column that matches the input column
                    Dim existing As Wrapper.IDTSExternalMetadataColumn100 = (From externalCol As Wrapper.IDTSExternalMetadataColumn100 In ComponentMetaData.InputCollection(0).ExternalMetadataColumnCollection
                                                                             Where externalCol.ID = c.ExternalMetadataColumnID
                                                                             Select externalCol).FirstOrDefault
                    If existing IsNot Nothing Then
                        If existing.DataType = DataType.DT_STR OrElse
                               existing.DataType = DataType.DT_WSTR Then
                            If c.DataType = DataType.DT_STR OrElse
                               c.DataType = DataType.DT_WSTR Then
                                If existing.Length < c.Length Then
                                    ComponentMetaData.FireWarning(9, ComponentMetaData.Name, $"The length of external metadata column {existing.Name} is {existing.Length}. This is less than the length of the input column {c.Name} of {c.Length}. This will most likely cause truncation errors.", "", 0)
                                End If
                            End If
                        End If
                    End If
                End If

            Next
        End Sub

        ''' <summary>
        ''' Warns on a mismatch between ENABLE_IDENTITY_INSERT and whether a mapped identity column
        ''' exists. An identity mapping with the flag off warns, as does the flag on with no
        ''' identity mapping; any other combination stays silent.
        ''' </summary>
        Private Sub ValidateRowFlagMode(tableName As String)
            Dim mappings As List(Of ColumnMapping) = CreateColumnMappingsFromMetadata()
            If mappings IsNot Nothing Then
                Dim enableIdentityInsert As Boolean = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("ENABLE_IDENTITY_INSERT").Value, CultureInfo.InvariantCulture)
                ' Takes only the first mapped identity column, since a table has at most one
                ' identity column.
                Dim mapping As ColumnMapping = (From m As ColumnMapping In mappings
                                                Where m.IsDestinationIdentity And m.InputColumn <> "<ignore>"
                                                Select m).FirstOrDefault

                If mapping IsNot Nothing Then
                    'identity found. Enable identity insert must be checked
                    If Not enableIdentityInsert Then
                        ComponentMetaData.FireWarning(9, ComponentMetaData.Name, $"The identity column '{mapping.DestinationColumn}' is mapped and 'Enable Identity Insert' set to false. This may cause errors during execution if you have not executed 'SET IDENTITY_INSERT {tableName} off' before executing Upsert Destination.", "", 0)
                    End If
                ElseIf enableIdentityInsert Then
                    ComponentMetaData.FireWarning(9, ComponentMetaData.Name, $"The 'Enable Identity Insert' property is set to true. This may cause errors during execution if '{tableName}' has an identity column and have not executed 'SET IDENTITY_INSERT {tableName} on'  before executing Upsert Destination or do not have an identity column defined on '{tableName}'.", "", 0)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Reports table columns that have no external metadata column yet. Names are compared
        ''' case-insensitively, so a table column "OrderID" matches an external column "orderid".
        ''' </summary>
        Private Sub ValidateExternalColumnsToTable(tableName As String, input As Wrapper.IDTSInput100, destinationTable As DataTable)
            'look for new columns in the table
            Dim destinationTableColumnNames As List(Of String) = (From destinationCol As DataRow In destinationTable Select columnName = destinationCol("ColumnName").ToString()).ToList()
            'find all the columns thaat are in the desintation table that are not in the Upsert mapping columns
            Dim missingExternalMappingsInTable As New List(Of String)

            For Each tableColumnName As String In destinationTableColumnNames
                Dim columnFound As Boolean = False
                For Each dtsMetadata As Wrapper.IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                    If dtsMetadata.Name.ToLower(CultureInfo.CurrentCulture) = tableColumnName.ToLower(CultureInfo.CurrentCulture) Then
                        columnFound = True
                        Exit For
                    End If
                Next
                If Not columnFound Then
                    'table column not found so it is missing
                    missingExternalMappingsInTable.Add(tableColumnName)
                End If
            Next
            If missingExternalMappingsInTable.Count > 0 Then
                ComponentMetaData.FireWarning(9, ComponentMetaData.Name, $"There are new columns from the destination table '{tableName}' that should to be added to the Upsert Destination. The new column(s) are '{String.Join(",", missingExternalMappingsInTable.ToArray())}'", "", 0)
            End If
        End Sub

        ''' <summary>
        ''' Reports external columns that no longer exist in the table, plus string length and
        ''' numeric precision or scale mismatches. It only warns and leaves the metadata unchanged.
        ''' </summary>
        Private Sub ValidateMissingColumnsFromTable(tableName As String, input As Wrapper.IDTSInput100, destinationTable As DataTable)
            Dim missingExternalColumns As New List(Of String)
            For Each vCol As Wrapper.IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                Dim colName As String = vCol.Name
                ' Single quotes are doubled to keep the DataTable filter valid: the column O'Neil
                ' becomes the filter ColumnName = 'O''Neil'.
                Dim rows() As DataRow = destinationTable.[Select]("ColumnName = '" & colName.Replace("'", "''") & "'")
                Dim tableColDescriptor As String
                If rows.Count = 0 Then
                    'A row for the input column does not eixst in the external table metadata. Add error
                    missingExternalColumns.Add(vCol.Name)
                Else
                    Dim dt As DataType
                    Dim tempLenth As Integer
                    Dim tempPrecision As Integer
                    Dim tempScale As Integer
                    Dim tempCodePage As Integer
                    ' Converts the table schema row into SSIS type, length, precision, scale and
                    ' code page through the ByRef outputs.
                    SharedMethods.GetDtsTypeFromDataRecord(rows(0), True, dt, tempLenth, tempPrecision, tempScale, tempCodePage)
                    If vCol.Length <> tempLenth Then
                        If vCol.DataType = DataType.DT_WSTR OrElse
                               vCol.DataType = DataType.DT_STR Then
                            'external metadata may be out of sync. check to see if it is smaller
                            If vCol.Length > tempLenth Then
                                'column size on table is larger than input column size
                                ComponentMetaData.FireWarning(9, ComponentMetaData.Name, $"The external metadata column '{vCol.Name}' has a length of {vCol.Length} which does not match the length of {tempLenth} for the column in the destination table.", "", 0)
                            End If
                        End If
                    End If

                    ' For precision 18 against 10 and scale 2 against 4, the two fragments join as
                    ' "has a precision of 18 which does not match the precision of 10 and has a
                    ' scale of 2 which does not match the scale of 4".
                    If vCol.DataType = DataType.DT_NUMERIC OrElse
                           vCol.DataType = DataType.DT_DECIMAL Then
                        If vCol.Precision <> tempPrecision OrElse
                                vCol.Scale <> tempScale Then
                            tableColDescriptor = String.Empty
                            Dim precisionColDescriptor As String = String.Empty

                            'checking precision and scale on the destination table
                            If vCol.Precision <> tempPrecision Then
                                precisionColDescriptor = $"has a precision of {vCol.Precision} which does not match the precision of {tempPrecision}"
                            End If


                            If vCol.Scale <> tempScale Then
                                tableColDescriptor = $"has a scale of {vCol.Scale} which does not match the scale of {tempScale}"
                                If Not String.IsNullOrEmpty(precisionColDescriptor) Then
                                    ' The "and " prefix is added only when a precision fragment
                                    ' precedes the scale fragment.
                                    tableColDescriptor = "and " & tableColDescriptor
                                End If
                            End If

                            ComponentMetaData.FireWarning(9, ComponentMetaData.Name, $"The external metadata column '{vCol.Name}' {precisionColDescriptor} {tableColDescriptor} for the column in the destination table.", "", 0)
                        End If
                    End If
                End If
            Next
            If missingExternalColumns.Count > 0 Then
                ComponentMetaData.FireWarning(9, ComponentMetaData.Name, $"There are missing columns from the destination table '{tableName}'. These columns should be removed from the Upsert Destination metadata. The missing column(s) are '{String.Join(",", missingExternalColumns.ToArray())}'.", "", 0)
            End If
        End Sub

        ''' <summary>
        ''' Reinitializes the meta data. Syncs up all the external metadata data columns.
        ''' </summary>
        Public Overrides Sub ReinitializeMetaData()
            ' Without a connection there is no schema to sync against, so the metadata is left
            ' unchanged.
            If _mConn Is Nothing Then
                Return
            End If
            Dim accessMode As Integer = CInt(ComponentMetaData.CustomPropertyCollection("AccessMode").Value)
            Dim destinationTableName As String = String.Empty
            If accessMode = 0 Then
                Dim tableProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
                If DoesPropertyHaveValue(tableProperty) Then
                    destinationTableName = tableProperty.Value.ToString()
                End If
            Else
                Dim varProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("OpenRowsetVariable")
                If DoesPropertyHaveValue(varProperty) Then
                    destinationTableName = GetVariableValue(varProperty.Value.ToString()).ToString()
                End If
            End If
            ' A missing table name, or an empty variable value, also leaves the metadata
            ' unchanged.
            If String.IsNullOrEmpty(destinationTableName) Then
                Return
            End If
            Dim missingExternalColumns As New List(Of String)
            Dim missingTableColumns As New List(Of String)

            Dim destinationTable As DataTable
            Dim input As Wrapper.IDTSInput100 = ComponentMetaData.InputCollection(0)

            destinationTable = GetDestinationSchemaTable(destinationTableName, "DestinationConnection", _mConn)

            ' Schema rows expose the column name in the "ColumnName" field, the field every
            ' comparison below uses.
            Dim destinationTableColumnNames As List(Of String) = (From cur As DataRow In destinationTable Select columnName = cur("ColumnName").ToString()).ToList()

            ' The first pass collects table columns with no external column; the comparison
            ' ignores case, as in ValidateExternalColumnsToTable.
            For Each col As String In destinationTableColumnNames
                Dim columnFound As Boolean = False
                For Each met As Wrapper.IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                    If met.Name.ToLower(CultureInfo.CurrentCulture) = col.ToLower(CultureInfo.CurrentCulture) Then
                        columnFound = True
                        Exit For
                    End If
                Next
                If Not columnFound Then
                    missingExternalColumns.Add(col)
                End If
            Next


            ' The second pass refreshes the type of every external column still in the table and
            ' collects those that have disappeared.
            For Each vCol As Wrapper.IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                Dim colName As String = vCol.Name
                Dim rows() As DataRow = destinationTable.[Select]("ColumnName = '" & colName.Replace("'", "''") & "'")

                If rows.Count = 0 Then
                    'A row for the input column does not exist in the external table metadata. Remove the column
                    missingTableColumns.Add(vCol.Name)
                Else
                    UpdateColumnMetadata(vCol, rows)
                End If
            Next


            If missingExternalColumns.Count > 0 OrElse
                   missingTableColumns.Count > 0 Then
                If missingExternalColumns.Count > 0 Then
                    ' New external columns are added unmapped, so the user still has to map input
                    ' columns to them.
                    AddMissingExternalColumns(destinationTable, input, missingExternalColumns)
                End If
                If missingTableColumns.Count > 0 Then
                    AddMissingTableColumns(input, missingTableColumns)
                End If
            End If

            ' Called last, after the external columns are synchronized.
            MyBase.ReinitializeMetaData()
        End Sub

        ''' <summary>
        ''' Rewrites every attribute of the external column from the table schema when any relevant
        ''' attribute differs. Length counts only for string types, so a DT_I4 whose stored length
        ''' differs is left alone; code page counts only for DT_STR.
        ''' </summary>
        Private Shared Sub UpdateColumnMetadata(vcolumn As Wrapper.IDTSExternalMetadataColumn100, rows() As DataRow)

            Dim dt As DataType
            Dim tempLength As Integer
            Dim tempPrecision As Integer
            Dim tempScale As Integer
            Dim tempCodePage As Integer
            Dim doUpdate As Boolean = False

            SharedMethods.GetDtsTypeFromDataRecord(rows(0), True, dt, tempLength, tempPrecision, tempScale, tempCodePage)
            If vcolumn.DataType <> dt Then
                doUpdate = True
            End If
            If vcolumn.Length <> tempLength Then
                If (vcolumn.DataType = DataType.DT_STR OrElse
                           vcolumn.DataType = DataType.DT_WSTR) Then
                    doUpdate = True

                End If
            End If
            If vcolumn.DataType = DataType.DT_STR AndAlso
                   vcolumn.CodePage <> tempCodePage Then
                doUpdate = True
            End If
            If (vcolumn.DataType = DataType.DT_NUMERIC OrElse
                       vcolumn.DataType = DataType.DT_DECIMAL) Then
                If vcolumn.Precision <> tempPrecision OrElse
                       vcolumn.Scale <> tempScale Then
                    doUpdate = True
                End If
            End If
            If doUpdate Then
                ' All five attributes are copied together, so the external column ends up exactly
                ' matching the schema row.
                vcolumn.DataType = dt
                vcolumn.Length = tempLength
                vcolumn.Precision = tempPrecision
                vcolumn.Scale = tempScale
                vcolumn.CodePage = tempCodePage
            End If

        End Sub

        ''' <summary>
        ''' Deletes external columns whose table column is gone. Any input column linked to one is
        ''' first unlinked and set to ignored, so that no input column points at a removed ID.
        ''' </summary>
        Private Sub AddMissingTableColumns(input As Wrapper.IDTSInput100, missingTableColumns As List(Of String))

            Dim virtualInput As Wrapper.IDTSVirtualInput100 = input.GetVirtualInput()

            For Each missingColumn As String In missingTableColumns
                Dim vColumnToRemove As Wrapper.IDTSExternalMetadataColumn100 = (From vCol As Wrapper.IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                                                                                Where vCol.Name = missingColumn
                                                                                Select vCol).FirstOrDefault()
                If vColumnToRemove IsNot Nothing Then
                    ' The lookup needs the external column's ID, so it must come before
                    ' RemoveObjectByID.
                    Dim inputColumn As Wrapper.IDTSInputColumn100 = FindInputColumnByExternalID(vColumnToRemove.ID)
                    If inputColumn IsNot Nothing Then
                        inputColumn.ExternalMetadataColumnID = 0
                        SetUsageType(input.ID, virtualInput, inputColumn.LineageID, DTSUsageType.UT_IGNORED)
                    End If
                    input.ExternalMetadataColumnCollection.RemoveObjectByID(vColumnToRemove.ID)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds an external column for each named table column, typed from its schema row. Names
        ''' with no schema row are skipped.
        ''' </summary>
        Private Shared Sub AddMissingExternalColumns(destinationTable As DataTable, input As Wrapper.IDTSInput100, missingExternalColumns As List(Of String))
            For Each missingColumn As String In missingExternalColumns
                Dim rows() As DataRow = destinationTable.[Select]("ColumnName = '" & missingColumn.Replace("'", "''") & "'")
                If rows.Count > 0 Then

                    Dim newColumnName As String = rows(0)("ColumnName").ToString()
                    Dim dt As DataType
                    Dim tempLength As Integer
                    Dim tempPrecision As Integer
                    Dim tempScale As Integer
                    Dim tempCodePage As Integer
                    SharedMethods.GetDtsTypeFromDataRecord(rows(0), True, dt, tempLength, tempPrecision, tempScale, tempCodePage)

                    Dim col As Wrapper.IDTSExternalMetadataColumn100 = input.ExternalMetadataColumnCollection.[New]()
                    col.Name = newColumnName
                    col.DataType = dt
                    col.Length = tempLength
                    col.Precision = tempPrecision
                    col.Scale = tempScale
                    col.CodePage = tempCodePage
                End If
            Next
        End Sub

        ''' <summary>
        ''' Override the process input and do your stuff to the buffer.
        ''' </summary>
        Public Overrides Sub ProcessInput(inputID As Integer, buffer As PipelineBuffer)
            Try
                ' The end-of-rowset buffer carries no rows to write; it only triggers the temp
                ' table cleanup in the Finally block.
                If Not buffer.EndOfRowset Then
                    'The bulk copy was not successful unless we say it was.
                    _mBulkCopySuccessful = False

                    Try
                        ' The before script runs inside this Try, so an exception it throws is
                        ' routed by the input's error row disposition in the same way as a bulk
                        ' write failure.
                        ExecuteBeforeScript()

                        If _mRowFlagColumnSettings Is Nothing Then
                            _mBulkWriter.Run(buffer, 0)
                        Else
                            ' In row flag mode the writer receives the error output ID, presumably
                            ' so it can direct rejected rows there.
                            _mBulkWriter.Run(buffer, ComponentMetaData.OutputCollection(0).ID)
                        End If

                    Catch exp As Exception
                        Dim thisInput As Wrapper.IDTSInput100 = ComponentMetaData.InputCollection(0)
                        If thisInput.ErrorRowDisposition = Wrapper.DTSRowDisposition.RD_RedirectRow Then
                            'execute row by row
                            TruncateTempTable()
                            ' Under redirect, the partly loaded temp table is emptied and the
                            ' buffer is reloaded one row at a time; failing rows go to the error
                            ' output. Execution then continues to the batch send below.
                            ExecuteRowByRow(buffer, Nothing)
                        ElseIf (thisInput.ErrorRowDisposition = Wrapper.DTSRowDisposition.RD_FailComponent OrElse
                                thisInput.ErrorRowDisposition = Wrapper.DTSRowDisposition.RD_NotUsed) Then
                            Throw
                        ElseIf thisInput.ErrorRowDisposition = Wrapper.DTSRowDisposition.RD_IgnoreFailure Then
                            PostWarning(String.Format(CultureInfo.InvariantCulture, "An error occurred but IgnoreFailure is turned on. Error was {0}. Stack trace was {1}.", exp.Message, exp.StackTrace))
                            ' Under ignore failure, the buffer counts as a success and the send,
                            ' the after script and the performance counter update are all skipped;
                            ' the Finally block still runs.
                            _mBulkCopySuccessful = True
                            Return
                        End If
                    End Try
                    Try
                        ' Applies the temp table contents to the destination. On failure,
                        ' SendDataToDestination has already rolled back to this buffer's
                        ' savepoint.
                        SendDataToDestination()
                    Catch exp As Exception
                        Dim thisInput As Wrapper.IDTSInput100 = ComponentMetaData.InputCollection(0)
                        If thisInput.ErrorRowDisposition = Wrapper.DTSRowDisposition.RD_RedirectRow Then
                            'execute row by row
                            PostWarning("Failed sending data to the server in batch mode. Attempting to run in row by row mode to identify failure rows. Any failure rows will be in the error output. Error that caused the batch failure  was was " & exp.Message)
                            TruncateTempTable()
                            ' Replays the buffer so that each row is loaded and sent on its own,
                            ' which isolates the failing rows.
                            ExecuteRowByRowMerge(buffer)
                        ElseIf (thisInput.ErrorRowDisposition = Wrapper.DTSRowDisposition.RD_FailComponent OrElse
                                thisInput.ErrorRowDisposition = Wrapper.DTSRowDisposition.RD_NotUsed) Then
                            'fail the component
                            ErrorSupport.FireErrorWithArgs(-1073548540, False, $"Upsert failed with the following error message: {exp.Message}")
                            ' Raises the failure as an error event, then throws so that the data
                            ' flow stops.
                            Throw New PipelineComponentHResultException(-1071636281)
                        ElseIf thisInput.ErrorRowDisposition = Wrapper.DTSRowDisposition.RD_IgnoreFailure Then
                            PostWarning(String.Format(CultureInfo.InvariantCulture, "An error occurred but IgnoreFailure is turned on. Error was {0}. Stack trace was {1}.", exp.Message, exp.StackTrace))
                            _mBulkCopySuccessful = True
                            Return
                        End If
                    End Try
                    ' Runs only after a send that succeeded or was replayed row by row. This call
                    ' is outside the inner Try blocks, so its failure propagates directly.
                    ExecuteAfterScript()
                    ComponentMetaData.IncrementPipelinePerfCounter(103UI, CUInt(buffer.RowCount))
                    _mBulkCopySuccessful = True
                End If
            Finally

                ' Runs for every buffer but acts only on the final one, removing the temp table
                ' within the component's transaction.
                If buffer.EndOfRowset Then
                    _mTempTableHelper.CleanupTempTable(_mSelectedTableName, _mTrans)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Runs the before script, if any, once per buffer. Only SqlException is caught: it fails
        ''' the component when the fail flag is set, and otherwise becomes a warning. Any other
        ''' exception propagates.
        ''' </summary>
        Private Sub ExecuteBeforeScript()
            Try
                If Not String.IsNullOrEmpty(_beforeScript) Then
                    ExecuteScript(_beforeScript)
                End If
            Catch exp As SqlException

                If _failIfBeforeScriptFails Then
                    'fail the component
                    ErrorSupport.FireErrorWithArgs(-1073548540, False, $"The before script of '{_beforeScript}' failed with the following error message: {exp.Message}")
                    Throw New PipelineComponentHResultException(-1071607563)
                End If
                PostWarning($"The before script '{_beforeScript}' failed with the following error message '{exp.Message}'")
            End Try
        End Sub

        ''' <summary>
        ''' Same handling as the before script, applied to the after script once a buffer has been
        ''' sent.
        ''' </summary>
        Private Sub ExecuteAfterScript()
            Try
                If Not String.IsNullOrEmpty(_afterScript) Then
                    ExecuteScript(_afterScript)
                End If
            Catch exp As SqlException
                If _failIfAfterScriptFails Then
                    'fail the component
                    ErrorSupport.FireErrorWithArgs(-1073548540, False, $"The after script of '{_afterScript}' failed with the following error message: {exp.Message}")
                    Throw New PipelineComponentHResultException(-1071607563)
                End If
                PostWarning($"The after script '{_afterScript}' failed with the following error message '{exp.Message}'")
            End Try
        End Sub

        ''' <summary>
        ''' Row action for row-by-row replay: it sends the one row now in the temp table.
        ''' skipRollback is True, so no savepoint is taken or rolled back and the enclosing
        ''' transaction stays open. A failure redirects the current row with the message.
        ''' </summary>
        Private Sub SendToDestinationAndCaptureError(buffer As PipelineBuffer)

            Try
                SendDataToDestination(True)
            Catch exp As Exception
                If _errorRowDescriptionIndex > -1 Then
                    buffer(_errorRowDescriptionIndex) = exp.Message
                End If
                buffer.DirectErrorRow(_mainOutputId, 1000, 0)
            Finally
                ' The temp table is emptied whether the send succeeded or failed, so that the next
                ' row starts from an empty table.
                TruncateTempTable()
            End Try
        End Sub

        ''' <summary>
        ''' Per-row fallback for a batch that failed to send. SendDataToDestination has already
        ''' rolled back that buffer's work to its savepoint, so the per-row sends continue in the
        ''' same internal transaction. A new one is begun here only when none is usable.
        ''' </summary>
        Private Sub ExecuteRowByRowMerge(buffer As PipelineBuffer)

            'In this mode, the component tries to merge execute batches as merge batch
            'then, if an error occurs, it uses this point to send back offending rows if possible

            If Not _mIsPackageUsingTransaction AndAlso Not _mTurnOffInternalTransaction AndAlso (_mTrans Is Nothing OrElse _mTrans.Connection Is Nothing) Then
                ComponentFireInformation(0, ComponentMetaData.Name, "Beginning Transaction", "", 0, False)
                _mTrans = _mConn.BeginTransaction()
            End If

            ' A fresh writer is created and initialized with the same settings as in
            ' SetupBulkCopy.
            _mRowByRowBulkWriter = New SqlPipelineBufferBulkCopyReaderSingleRow()
            _mRowByRowBulkWriter.Initialize(Me, "DestinationColumn", _mRowFlagColumnSettings, _errorRowDescriptionIndex)

            Dim actions As New List(Of Action)
            ' In insert-only mode the normal insert statement is replaced by a per-row version;
            ' the restore action queued here puts it back after the replay.
            If _mRunInserts AndAlso Not _mRunUpdates Then
                'Our only task is to insert records, so we need to do everything in row by row
                _lastInsertStatement = InsertStatement
                ' The lambda restores InsertStatement from _lastInsertStatement through
                ' InlineAssignHelper.
                actions.Add(Sub() InlineAssignHelper(InsertStatement, _lastInsertStatement))

                Dim newInsertSt As String = _mTempTableHelper.GetTempTableToLiveRowByRowTableInsertStatement(_mSelectedTableName, _mColumnMappings, EnableIdentityInserts, _mRowFlagColumnSettings)
                ComponentFireInformation(0, ComponentMetaData.Name, "Turning on insert only row by row statement: " & newInsertSt, "", 0, False)

                InsertStatement = newInsertSt
            End If

            Dim captureAction As Action(Of PipelineBuffer) = AddressOf SendToDestinationAndCaptureError
            ' Each row is loaded into the temp table and then immediately sent and truncated by
            ' SendToDestinationAndCaptureError.
            ExecuteRowByRow(buffer, captureAction)

            ' Runs the queued restore actions once the replay has completed.
            For Each act As Action In actions
                act()
            Next

        End Sub

        ''' <summary>
        ''' When a property is passed to a ByRef parameter, Visual Basic copies the assigned value
        ''' back into the property after the call. This lets a lambda assign InsertStatement.
        ''' </summary>
        Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, value As T) As T
            target = value
            Return value
        End Function

        ''' <summary>
        ''' Empties the temp table between sends and after failures. A failed truncate only raises a
        ''' warning, so the next load may find leftover rows.
        ''' </summary>
        Private Sub TruncateTempTable()
            Try
                Dim tempTableName As String = _mTempTableHelper.GetTempTableName(_mSelectedTableName)
                ' The table name is bracketed here just as TempTableName brackets it. The cast
                ' assumes the connection manager yields SQL Server commands.
                Dim cmd As SqlCommand = DirectCast(SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), $"truncate table [{tempTableName}]", _mConn, CommandTimeout), SqlCommand)
                If Not _mIsPackageUsingTransaction And Not _mTurnOffInternalTransaction Then
                    cmd.Transaction = DirectCast(_mTrans, SqlTransaction)
                End If
                cmd.ExecuteNonQuery()
            Catch exp As Exception
                PostWarning($"Could not truncate table. Error was {exp.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Walks the buffer from row 0. Each row is copied into a DataRow and written by the
        ''' single-row writer, then passed to rowAction before the buffer advances. A row that fails
        ''' to write is redirected with its message, and rowAction still runs for it.
        ''' </summary>
        Private Sub ExecuteRowByRow(buffer As PipelineBuffer, rowAction As Action(Of PipelineBuffer))
            buffer.CurrentRow = 0
            Dim rowCount As Integer = buffer.RowCount
            Try

                ' A one-element array reused for every row, because the single-row writer's Run
                ' takes an array of DataRow.
                Dim r(0) As DataRow
                For i As Integer = 0 To rowCount - 1

                    Dim res As DataRow = _columnsTable.NewRow()
                    Try
                        For Each cInfo As ColumnInfo In _columnInfos
                            ' Values are assigned by column name, which must match the DataTable
                            ' built from the same _columnInfos.
                            res(cInfo.Name) = GetValueFromBuffer(buffer, cInfo.BufferIndex)
                        Next

                        r(0) = res
                        _mRowByRowBulkWriter.Run(r)

                    Catch e As Exception

                        If _errorRowDescriptionIndex > -1 Then
                            buffer(_errorRowDescriptionIndex) = e.Message
                        End If
                        buffer.DirectErrorRow(_mainOutputId, 1000, _errorRowDescriptionIndex)
                    End Try

                    rowAction.Raise(buffer)
                    buffer.NextRow()
                Next
            Catch exp As Exception
                ' Exceptions outside the per-row handler, from rowAction or from the redirect
                ' itself, are reported and rethrown to ProcessInput.
                PostError($"An error occurred while processing the rows in row by row mode. The error was {exp.Message} and the call stack was {exp.StackTrace}")
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Converts a buffer value into something a DataRow accepts. Null becomes DBNull. DT_IMAGE
        ''' blobs become a byte array. Text and ntext blobs
        ''' become strings, and any other blob type throws.
        ''' </summary>
        Private Shared Function GetValueFromBuffer(buffer As PipelineBuffer, index As Integer) As Object
            ' Null checks run first, so a null BLOB is never read as data.
            If buffer.IsNull(index) OrElse buffer(index).Equals(DBNull.Value) OrElse buffer(index) Is Nothing Then
                Return DBNull.Value
            End If

            Dim dataObj As Object = buffer(index)
            Dim blob As BlobColumn = TryCast(dataObj, BlobColumn)
            If blob Is Nothing Then
                Return dataObj
            End If

            Select Case blob.ColumnInfo.DataType
                Case DataType.DT_IMAGE
                    ' Reads the whole BLOB from offset 0: a 10-byte image becomes a 10-byte array.
                    ' CInt throws OverflowException for a length above Integer.MaxValue.
                    Return blob.GetBlobData(0, CInt(blob.Length))

                Case DataType.DT_NTEXT, DataType.DT_TEXT
                    Return buffer.GetString(index)

                Case Else
                    Throw New UpsertDestinationExecutionFailedException("Unhandled long data found in buffer.")
            End Select
        End Function

        ''' <summary>
        ''' This component keeps a fixed single input and single error output, so every structural
        ''' change is refused: the error is fired, then the same code is thrown.
        ''' </summary>
        Public Overrides Sub DeleteInput(inputId As Integer)
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611888, cancel)
            Throw New PipelineComponentHResultException(-1071611888)
        End Sub

        Public Overrides Sub DeleteOutput(outputId As Integer)
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611887, cancel)
            Throw New PipelineComponentHResultException(-1071611887)
        End Sub

        Public Overrides Function InsertInput(insertPlacement As [Wrapper].DTSInsertPlacement, inputId As Integer) As [Wrapper].IDTSInput100
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611890, cancel)
            Throw New PipelineComponentHResultException(-1071611890)
        End Function

        Public Overrides Function InsertOutput(insertPlacement As [Wrapper].DTSInsertPlacement, outputId As Integer) As [Wrapper].IDTSOutput100
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611889, cancel)
            Throw New PipelineComponentHResultException(-1071611889)
        End Function

        ''' <summary>
        ''' Applies the loaded temp table to the destination, in this order: identity insert, then
        ''' either one merge or update, insert and delete, then the truncate and the counter
        ''' updates. Any failure is wrapped in an exception that names the step that failed.
        ''' </summary>
        Private Sub SendDataToDestination(Optional skipRollback As Boolean = False)
            Dim currentAction As String = String.Empty
            Dim updatedRows As Long = 0
            Dim insertedRows As Long = 0
            Try
                ' The savepoint marks this buffer's start, so that the catch can undo only this
                ' buffer inside the long-running transaction.
                If Not _mIsPackageUsingTransaction AndAlso Not skipRollback AndAlso _mTrans IsNot Nothing Then
                    DirectCast(_mTrans, SqlTransaction).Save("UpsertBuffer")
                End If
                ' In row flag mode, updates and deletes run only when some mapping is a key: with
                ' no key column, only inserts are applied.
                If _mRowFlagColumnSettings IsNot Nothing Then
                    _mRunUpdates = _mRowFlagColumnSettings.IsKeyDefined
                    _mRunDeletes = _mRowFlagColumnSettings.IsKeyDefined
                End If
                ' Identity insert is switched on only while inserts are enabled, since only
                ' inserting statements can write identity values.
                If EnableIdentityInserts And _mRunInserts Then
                    'always turn on identity inserts if turn on at time of getting insert statements
                    currentAction = "Set Identity Insert On"
                    ExecuteSetIdentityInsert()
                End If

                If _mUseMergeStatement Then
                    currentAction = "Merge Statement"

                    ' The merge reports its counts through the ByRef arguments; see
                    ' ExecuteMergeStatement.
                    ExecuteMergeStatement(EnableIdentityInserts, updatedRows, insertedRows)
                Else
                    ' An empty generated update statement skips the update step, even when updates
                    ' are enabled.
                    If UpdateStatement.Length > 0 And _mRunUpdates Then

                        currentAction = "Update SQL Statement"
                        updatedRows = ExecuteUpdateStatement()
                    End If
                    If _mRunInserts Then

                        currentAction = "Insert SQL Statement"
                        insertedRows = ExecuteInsertStatement()
                    End If

                    If _mRunDeletes Then
                        currentAction = "Delete Sql Statement"
                        ' Delete counts are not captured, so only inserts and updates reach the
                        ' counter variables.
                        ExecuteDeleteStatement()
                    End If

                End If

                currentAction = "Truncate Temp Delete"
                ComponentFireInformation(0, ComponentMetaData.Name, "Executing 'Truncate Temp Table'", "", 0, False)
                ' Truncating here readies the temp table for the next buffer; it runs only after
                ' every statement has succeeded.
                TruncateTempTable()
                ' Counts are added only after a full success, so a failed buffer contributes
                ' nothing to the totals.
                SetInsertAndUpdateProperties(updatedRows, insertedRows)

            Catch exp As Exception
                ' The component rolls back only a transaction it began itself, and only to the
                ' savepoint taken for this buffer. The per-row path passes skipRollback to keep the
                ' transaction open for the remaining rows.
                If Not _mIsPackageUsingTransaction AndAlso Not skipRollback AndAlso _mTrans IsNot Nothing AndAlso _mTrans.Connection IsNot Nothing Then
                    DirectCast(_mTrans, SqlTransaction).Rollback("UpsertBuffer")
                End If

                ' currentAction is set before each step. A failure during the insert, for example,
                ' reads "Failed running 'Insert SQL Statement'. Error message was '...'".
                If currentAction.Length > 0 Then
                    Throw New UpsertDestinationExecutionFailedException("Failed running '" & currentAction & "'. Error message was '" & exp.Message & "'")
                End If
                Throw New UpsertDestinationExecutionFailedException("Failed during sending data to destination: " & exp.Message)
            End Try
        End Sub

        Private Sub ExecuteDeleteStatement()
            ComponentFireInformation(0, ComponentMetaData.Name, "Executing Delete Statement", "", 0, False)
            ' Each statement helper below builds its command through the connection manager and
            ' enlists it in the component's transaction only when the component owns one.
            Dim cmd As Common.DbCommand = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), DeleteStatement, _mConn, CommandTimeout)

            If Not _mIsPackageUsingTransaction And Not _mTurnOffInternalTransaction Then
                cmd.Transaction = _mTrans
            End If
            cmd.ExecuteNonQuery()
        End Sub

        Private Function ExecuteInsertStatement() As Long
            ComponentFireInformation(0, ComponentMetaData.Name, "Executing Insert Statement", "", 0, False)
            Dim cmd As Common.DbCommand = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), InsertStatement, _mConn, CommandTimeout)
            If Not _mIsPackageUsingTransaction And Not _mTurnOffInternalTransaction Then
                cmd.Transaction = _mTrans
            End If
            ' ExecuteNonQuery's affected-row count becomes the buffer's inserted count.
            Return cmd.ExecuteNonQuery()
        End Function

        Private Function ExecuteUpdateStatement() As Long
            ComponentFireInformation(0, ComponentMetaData.Name, "Executing Update Statement", "", 0, False)
            Dim cmd As Common.DbCommand = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), UpdateStatement, _mConn, CommandTimeout)
            If Not _mIsPackageUsingTransaction And Not _mTurnOffInternalTransaction Then
                cmd.Transaction = _mTrans
            End If
            ' The affected-row count from the update becomes the buffer's updated count.
            Return cmd.ExecuteNonQuery()
        End Function

        Private Sub ExecuteScript(script As String)
            ComponentFireInformation(0, ComponentMetaData.Name, $"Executing Script '{script}'", "", 0, False)
            Dim cmd As Common.DbCommand = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), script, _mConn, CommandTimeout)
            If Not _mIsPackageUsingTransaction And Not _mTurnOffInternalTransaction Then
                cmd.Transaction = _mTrans
            End If
            cmd.ExecuteNonQuery()
        End Sub

        Private Sub ExecuteSetIdentityInsert()
            ComponentFireInformation(0, ComponentMetaData.Name, "Executing 'Set Identity Insert On'", "", 0, False)
            ' FixTableName formats the destination name before it is placed in the SET
            ' IDENTITY_INSERT statement.
            Dim cmd As Common.DbCommand = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), "set identity_insert " & SharedMethods.FixTableName(_mSelectedTableName) & " on", _mConn, CommandTimeout)
            If Not _mIsPackageUsingTransaction And Not _mTurnOffInternalTransaction Then
                cmd.Transaction = _mTrans
            End If
            cmd.ExecuteNonQuery()
        End Sub

        Private Sub ExecuteMergeStatement(enableIdentityInsert As Boolean, ByRef updatedRows As Long, ByRef insertedRows As Long)
            ' The merge text is rebuilt on every buffer from the same inputs that produced the
            ' separate statements, including all three run flags.
            Dim sql As String = _mTempTableHelper.CreateMergeStatement(_mSelectedTableName, _mColumnMappings, _mColumnUpdateMappings, _mUpdateMethod, enableIdentityInsert, _mPostUpdateColumn, _mRowFlagColumnSettings, _mRunInserts, _mRunUpdates, _mRunDeletes)
            ComponentFireInformation(0, ComponentMetaData.Name, sql, "", 0, False)
            Dim cmd As Common.DbCommand = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), sql, _mConn, CommandTimeout)
            If Not _mIsPackageUsingTransaction And Not _mTurnOffInternalTransaction Then
                cmd.Transaction = _mTrans
            End If


            ' The cast requires a SqlCommand. Fill reads the merge's result set, whose rows carry
            ' a "change" label and a "counts" value.
            Using dataAdapter As New SqlDataAdapter(DirectCast(cmd, SqlCommand))

                'Result set should only have one row. Set the insert and update properties
                Dim returnDs As New DataSet
                dataAdapter.Fill(returnDs)
                For Each row As DataRow In returnDs.Tables(0).Rows
                    Dim rowAction As String = row("change").ToString()
                    Dim actionCount As Integer = Convert.ToInt32(row("counts"), CultureInfo.InvariantCulture)

                    ' Only INSERT and UPDATE rows are read, and any other label is ignored. Rows
                    ' (INSERT, 5) and (UPDATE, 3) give insertedRows 5 and updatedRows 3; a
                    ' repeated label keeps the last value.
                    Select Case rowAction
                        Case "INSERT"
                            insertedRows = actionCount
                        Case "UPDATE"
                            updatedRows = actionCount
                    End Select

                Next
            End Using
        End Sub

        ''' <summary>
        ''' Adds this buffer's counts to the execution totals and writes the totals, not the
        ''' per-buffer values. Buffers that insert 100 and then 50 rows leave the insert variable at
        ''' 150.
        ''' </summary>
        Private Sub SetInsertAndUpdateProperties(updatedRows As Long, insertedRows As Long)
            Try

                _mCurrentRowsInserted += insertedRows
                _mCurrentRowsUpdated += updatedRows
                Dim insertRowCounterVariableNameProperty As [Wrapper].IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("INSERT_ROWS_COUNT_VARIABLE")
                Dim updateRowCounterVariableNameProperty As [Wrapper].IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("UPDATE_ROWS_COUNT_VARIABLE")

                UpdateCounterVariable(insertRowCounterVariableNameProperty, _mCurrentRowsInserted)
                ' The update counter variable is skipped whenever UPDATE_METHOD holds the value 1.
                If CInt(ComponentMetaData.CustomPropertyCollection("UPDATE_METHOD").Value) <> 1 Then
                    UpdateCounterVariable(updateRowCounterVariableNameProperty, _mCurrentRowsUpdated)
                End If
            Catch ex As Exception
                ErrorSupport.FireErrorWithArgs(-1073548540, False, "Could not update insert or update row count property: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the count only when the property names a real variable, skipping null, empty and
        ''' the "&lt;Select Variable&gt;" placeholder.
        ''' </summary>
        Private Sub UpdateCounterVariable(rowCounterVariableNameProperty As Wrapper.IDTSCustomProperty100, cnt As Long)
            'Update our rowcount variable if it was added and is valid
            If rowCounterVariableNameProperty IsNot Nothing AndAlso rowCounterVariableNameProperty.Value IsNot Nothing _
                   AndAlso Not String.IsNullOrEmpty(rowCounterVariableNameProperty.Value.ToString()) _
                   AndAlso rowCounterVariableNameProperty.Value.ToString() <> "<Select Variable>" Then

                SetVariable(rowCounterVariableNameProperty.Value.ToString(), cnt)
            End If
        End Sub

        ''' <summary>
        ''' Every informational message in this class passes through here and is raised only in
        ''' debug mode. That includes the generated SQL and the transaction notices.
        ''' </summary>
        Friend Sub ComponentFireInformation(informationCode As Integer, subComponent As String, description As String, helpFile As String, helpContext As Integer, ByRef fireAgain As Boolean) Implements IExtendedPipelineComponent.ComponentFireInformation
            If _mDebugMode Then
                ComponentMetaData.FireInformation(informationCode, subComponent, description, helpFile, helpContext, fireAgain)
            End If
        End Sub

        Public Overrides Sub PostExecute()
            ' Commits only a transaction the component began, and only when the last buffer
            ' succeeded or its failure was ignored. A failed send has already rolled back its buffer
            ' in SendDataToDestination.
            If Not _mIsPackageUsingTransaction AndAlso Not _mTurnOffInternalTransaction AndAlso _mBulkCopySuccessful Then
                ComponentFireInformation(0, ComponentMetaData.Name, "Committing Transaction", "", 0, False)
                _mTrans.Commit()
            End If
            ' The bulk writer is disposed whether or not a commit took place.
            _mBulkWriter.Dispose()
            MyBase.PostExecute()
        End Sub

        ''' <summary>
        ''' The order matters: properties and mappings must exist before the temp table helper uses
        ''' them; the temp table and statements are created before the transaction begins; and the
        ''' writers are initialized last, with the row flag settings.
        ''' </summary>
        Public Overrides Sub PreExecute()
            If (ComponentMetaData.Name.EndsWith("--DEBUG", StringComparison.Ordinal)) Then
                _mDebugMode = True
                DebugMode = True
            End If
            ' Buffer indexes are only available at execution time, so the column layout is
            ' captured here.
            _columnInfos = CreateColumnInfosArray()
            _columnsTable = CreateInputDataTable(_columnInfos)
            _mainOutputId = ComponentMetaData.OutputCollection(0).ID
            SetupModuleLevelProperties()

            SetupTempTableHelper()
            SetupTransaction()
            SetupBulkCopy()
        End Sub

        ''' <summary>
        ''' Finds the ErrorDescription column's buffer index, then initializes both writers with
        ''' identical settings.
        ''' </summary>
        Private Sub SetupBulkCopy()
            ComponentFireInformation(0, ComponentMetaData.Name, "Calling Bulkwriter.Init", "", 0, False)
            Try
                _errorRowDescriptionIndex = BufferManager.FindColumnByLineageID(
                   ComponentMetaData.InputCollection(0).Buffer,
                   ComponentMetaData.OutputCollection(0).OutputColumnCollection("ErrorDescription").LineageID)
            Catch
            End Try
            _mBulkWriter.Initialize(Me, "DestinationColumn", _mRowFlagColumnSettings, _errorRowDescriptionIndex)
            _mRowByRowBulkWriter.Initialize(Me, "DestinationColumn", _mRowFlagColumnSettings, _errorRowDescriptionIndex)

        End Sub

        ''' <summary>
        ''' The component begins its own transaction only when the package provides none and
        ''' TURN_OFF_INTERNAL_TRANSACTION is false. Under a package transaction it sets XACT_ABORT
        ''' ON on the connection instead.
        ''' </summary>
        Private Sub SetupTransaction()
            If Not _mIsPackageUsingTransaction Then
                If Not _mTurnOffInternalTransaction Then
                    ComponentFireInformation(0, ComponentMetaData.Name, "Beginning Transaction", "", 0, False)
                    _mTrans = _mConn.BeginTransaction()
                End If
            Else
                ComponentFireInformation(0, ComponentMetaData.Name, "Executing 'Set XACT_ABORT ON'", "", 0, False)
                SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), "Set XACT_ABORT ON", _mConn, CommandTimeout).ExecuteNonQuery()
            End If
        End Sub

        ''' <summary>
        ''' Copies every property needed at run time into fields, once per execution, so that
        ''' ProcessInput never reads them again. It resets the row counters first.
        ''' </summary>
        Private Sub SetupModuleLevelProperties()
            _mCurrentRowsInserted = 0
            _mCurrentRowsUpdated = 0
            Dim upsertMethodProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("UPSERT_METHOD")
            If upsertMethodProperty IsNot Nothing AndAlso upsertMethodProperty.Value IsNot Nothing Then
                _mUpsertMethod = CType(upsertMethodProperty.Value, UpsertMethod)
            End If

            ' Mappings must be built before SetupRowFlagMode, which checks them for key columns.
            _mColumnMappings = CreateColumnMappingsFromMetadata()

            _mColumnUpdateMappings = CreateUpdateMappingsFromMetadata()

            ' Row flag mode ignores ACTION_INSERT and ACTION_UPDATE and enables all three actions;
            ' SendDataToDestination narrows updates and deletes per buffer.
            If _mUpsertMethod = UpsertMethod.RowFlagCompare Then
                _mRunInserts = True
                _mRunUpdates = True
                _mRunDeletes = True
            Else
                Dim insertProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ACTION_INSERT")
                If insertProperty IsNot Nothing AndAlso insertProperty.Value IsNot Nothing Then
                    _mRunInserts = Convert.ToBoolean(insertProperty.Value, CultureInfo.InvariantCulture)
                End If
                Dim updateProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ACTION_UPDATE")
                If updateProperty IsNot Nothing AndAlso updateProperty.Value IsNot Nothing Then
                    _mRunUpdates = Convert.ToBoolean(updateProperty.Value, CultureInfo.InvariantCulture)
                End If
            End If

            Dim updateMethodProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("UPDATE_METHOD")
            If updateMethodProperty IsNot Nothing AndAlso updateMethodProperty.Value IsNot Nothing Then
                _mUpdateMethod = CType(updateMethodProperty.Value, UpsertUpdateMethod)
            End If

            Dim turnOffInternalTransactionProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("TURN_OFF_INTERNAL_TRANSACTION")
            If turnOffInternalTransactionProperty IsNot Nothing AndAlso turnOffInternalTransactionProperty.Value IsNot Nothing Then
                _mTurnOffInternalTransaction = Convert.ToBoolean(turnOffInternalTransactionProperty.Value, CultureInfo.InvariantCulture)
            End If

            If _mUpsertMethod = UpsertMethod.RowFlagCompare Then
                ' Runs after TURN_OFF_INTERNAL_TRANSACTION is read but only in row flag mode; in
                ' every other mode _mRowFlagColumnSettings stays Nothing.
                SetupRowFlagMode()

            End If
            _mUseMergeStatement = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("Use Merge Statement").Value, CultureInfo.InvariantCulture)


            Dim postUpdateColumnProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("POST_UPDATE_COLUMN")
            If postUpdateColumnProperty IsNot Nothing AndAlso postUpdateColumnProperty.Value IsNot Nothing Then
                _mPostUpdateColumn = postUpdateColumnProperty.Value.ToString()
            End If

            ' Same access mode rule as Validate. Here, though, a null property value throws rather
            ' than yielding an empty name.
            If CInt(ComponentMetaData.CustomPropertyCollection("AccessMode").Value) = 0 Then

                Dim selectedTableNameProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
                _mSelectedTableName = selectedTableNameProperty.Value.ToString()


            Else

                Dim selectedTableNameProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("OpenRowsetVariable")
                _mSelectedTableName = GetVariableValue(selectedTableNameProperty.Value.ToString()).ToString()

            End If

            ' Convert.ToString turns a null script into an empty string, and an empty script is
            ' skipped by ExecuteBeforeScript and ExecuteAfterScript.
            _beforeScript = Convert.ToString(ComponentMetaData.CustomPropertyCollection("Before Script").Value, CultureInfo.InvariantCulture)
            _afterScript = Convert.ToString(ComponentMetaData.CustomPropertyCollection("After Script").Value, CultureInfo.InvariantCulture)
            _failIfBeforeScriptFails = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("Fail Component If Before Script Throws Exception").Value, CultureInfo.InvariantCulture)
            _failIfAfterScriptFails = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("Fail Component If After Script Throws Exception").Value, CultureInfo.InvariantCulture)
        End Sub

        ''' <summary>
        ''' Creates the temp table, from the custom script or else generated from the mappings, then
        ''' builds the insert, update and delete statements once for the whole execution.
        ''' </summary>
        Private Sub SetupTempTableHelper()
            Dim useCustomTempTable As Boolean = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("Use Custom Temp Table").Value, CultureInfo.InvariantCulture)
            ComponentFireInformation(0, ComponentMetaData.Name, "Calling CreateTempTable", "", 0, False)
            _mTempTableHelper = New TempTableHelper(_mConn, GetConnectionManager("DestinationConnection"))

            If useCustomTempTable Then
                _mTempTableHelper.CreateTempTable(ComponentMetaData.CustomPropertyCollection("Custom Temp Table Definition").Value.ToString())
                _mTempTableHelper.GetTableColumnsSql(_mSelectedTableName, _mColumnMappings, _mRowFlagColumnSettings)
            Else
                _mTempTableHelper.CreateTempTable(_mSelectedTableName, _mColumnMappings, _mRowFlagColumnSettings)
            End If

            ' InsertStatement holds this value for the whole execution, except while an
            ' insert-only row-by-row replay swaps it out.
            InsertStatement = _mTempTableHelper.GetTempTableToLiveTableInsertStatement(_mSelectedTableName, _mColumnMappings, EnableIdentityInserts, _mRowFlagColumnSettings)
            ComponentFireInformation(0, ComponentMetaData.Name, $"Insert Statement: {InsertStatement}", "", 0, False)

            UpdateStatement = _mTempTableHelper.GetTempTableToLiveTableUpdateStatement(_mSelectedTableName, _mColumnMappings, _mColumnUpdateMappings, _mUpdateMethod, _mPostUpdateColumn, _mRowFlagColumnSettings)
            ComponentFireInformation(0, ComponentMetaData.Name, $"Update Statement: {UpdateStatement}", "", 0, False)

            DeleteStatement = _mTempTableHelper.GetTempTableToLiveTableDeleteStatement(_mSelectedTableName, _mColumnMappings, _mRowFlagColumnSettings)
            ComponentFireInformation(0, ComponentMetaData.Name, $"Delete Statement: {DeleteStatement}", "", 0, False)
        End Sub

        ''' <summary>
        ''' Builds the row flag settings from the ROW_FLAG_* properties. The flag values stay
        ''' strings, and the value type is taken from the input column's SSIS type.
        ''' </summary>
        Private Sub SetupRowFlagMode()
            Dim rowFlagColumn As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN")

            If rowFlagColumn IsNot Nothing AndAlso rowFlagColumn.Value IsNot Nothing Then
                _mRowFlagColumnSettings = New RowFlagColumnSettings()
                _mRowFlagColumnSettings.RowFlagColumn = rowFlagColumn.Value.ToString()
                ' IsKeyDefined is true when at least one mapping has IsKey set; it controls
                ' whether updates and deletes run.
                _mRowFlagColumnSettings.IsKeyDefined = _mColumnMappings.ToArray.Count(Function(x) x.IsKey) > 0
                Try
                    Dim t As DataType = ComponentMetaData.InputCollection(0).InputColumnCollection(_mRowFlagColumnSettings.RowFlagColumn).DataType

                    ' Integer types of any width map to Integer and string types map to String;
                    ' any other type leaves ValueType unset.
                    Select Case t
                        Case DataType.DT_I2, DataType.DT_I4, DataType.DT_I1, DataType.DT_I8
                            _mRowFlagColumnSettings.ValueType = GetType(Integer)

                        Case DataType.DT_STR, DataType.DT_WSTR
                            _mRowFlagColumnSettings.ValueType = GetType(String)
                        Case Else
                            ' do nothing.
                    End Select
                Catch
                    'input column not found. column will throw errors during validation. do nothing.
                End Try
                Dim insertValue As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN_INSERT_VALUE")
                If insertValue IsNot Nothing AndAlso insertValue.Value IsNot Nothing Then
                    _mRowFlagColumnSettings.InsertValue = insertValue.Value.ToString()
                End If

                Dim updateValue As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN_UPDATE_VALUE")
                If updateValue IsNot Nothing AndAlso updateValue.Value IsNot Nothing Then
                    _mRowFlagColumnSettings.UpdateValue = updateValue.Value.ToString()
                End If
                Dim deleteValue As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN_DELETE_VALUE")
                If deleteValue IsNot Nothing AndAlso deleteValue.Value IsNot Nothing Then
                    _mRowFlagColumnSettings.DeleteValue = deleteValue.Value.ToString()

                End If
                Dim rejectValue As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN_REJECT_VALUE")
                If rejectValue IsNot Nothing AndAlso rejectValue.Value IsNot Nothing Then
                    _mRowFlagColumnSettings.RejectValue = rejectValue.Value.ToString()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Checks the settings in order and returns the first problem: connection manager, table or
        ''' variable, saved mappings, then the row flag column. An empty string means all passed.
        ''' </summary>
        Private Function ValidateDesignTimeSettings() As String
            Dim cm As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = GetConnectionManager("DestinationConnection")
            'first, connection manager must be set
            Try
                ' GetConnectionManager may fail when no manager is assigned, so both an exception
                ' and an empty connection string yield the same message.
                If String.IsNullOrEmpty(cm.ConnectionString) Then
                    Return "You must select a connection manager."
                End If
            Catch
                Return "You must select a connection manager."
            End Try

            If CInt(ComponentMetaData.CustomPropertyCollection("AccessMode").Value) = 0 Then
                Dim tableName As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
                If Not DoesPropertyHaveValue(tableName) Then
                    Return "You must select a destination table"
                End If
            Else
                Dim varProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("OpenRowsetVariable")
                If Not DoesPropertyHaveValue(varProperty) Then
                    Return "You must select a destination table variable."
                End If
            End If
            'Next check to be sure there are column mappings
            Dim mappings As List(Of ColumnMapping) = CreateColumnMappingsFromMetadata()
            ' Zero mappings counts as unsaved, because nothing would be written.
            If mappings Is Nothing OrElse mappings.Count = 0 Then
                Return "The column mappings where not saved. You must map columns in the UI for Upsert to run."
            End If

            Dim selectedMethod As UpsertMethod = UpsertMethod.Standard
            Dim u As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("UPSERT_METHOD")
            If u IsNot Nothing AndAlso u.Value IsNot Nothing Then
                selectedMethod = CType(u.Value, UpsertMethod)
            End If
            If selectedMethod = UpsertMethod.RowFlagCompare Then

                Dim rowFlagColumn As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ROW_FLAG_COLUMN")
                If rowFlagColumn Is Nothing OrElse String.IsNullOrEmpty(rowFlagColumn.Value.ToString()) Then
                    Return "The Row Flag Column needs to be defined"

                End If
                ' The row flag column is searched among the upstream columns, so it does not need
                ' to be selected as an input column.
                Dim col As Wrapper.IDTSVirtualInputColumn100 = SharedMethods.FindUpstreamVirtualInputColumnByName(ComponentMetaData, rowFlagColumn.Value.ToString())
                If col Is Nothing Then
                    Return "The Row Flag Column [" & rowFlagColumn.Value.ToString & "] not found in the input columns"
                End If

            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' Read from COMMAND_TIMEOUT on every access and passed to each command. A missing or null
        ''' value gives 0, and a non-numeric value makes CInt throw.
        ''' </summary>
        Public ReadOnly Property CommandTimeout As Integer
            Get
                Dim commandTimeoutProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("COMMAND_TIMEOUT")
                Dim timeOut As Integer = 0
                If commandTimeoutProperty IsNot Nothing AndAlso commandTimeoutProperty.Value IsNot Nothing Then
                    timeOut = CInt(commandTimeoutProperty.Value)
                End If
                Return timeOut
            End Get
        End Property

        ''' <summary>
        ''' Read from the property on every access, so SetupTempTableHelper and each buffer's send
        ''' see the same current value.
        ''' </summary>
        Public ReadOnly Property EnableIdentityInserts As Boolean
            Get
                Return Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("ENABLE_IDENTITY_INSERT").Value, CultureInfo.InvariantCulture)
            End Get
        End Property

        ''' <summary>
        ''' Set once in SetupTempTableHelper; ExecuteRowByRowMerge replaces it temporarily during
        ''' insert-only replay.
        ''' </summary>
        Public Property InsertStatement As String

        ''' <summary>
        ''' SendDataToDestination reads its Length, so it must be set in PreExecute before the first
        ''' buffer.
        ''' </summary>
        Public Property UpdateStatement As String

        ''' <summary>
        ''' Run by ExecuteDeleteStatement, which SendDataToDestination calls only when deletes are
        ''' enabled.
        ''' </summary>
        Public Property DeleteStatement As String

    End Class
End Namespace
