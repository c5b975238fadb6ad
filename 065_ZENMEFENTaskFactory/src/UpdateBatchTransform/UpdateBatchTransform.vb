' Runs a batched UPDATE of a destination table from rows arriving on the component's single input.
' A synchronous output shares the input's buffer. At design time the component is fixed to one
' input and one output. It stores the table name, command timeout and transaction switch as custom
' properties, and it keeps the input's external metadata in line with the table's live schema
' during Validate and ReinitializeMetaData. At run time the host calls AcquireConnections and then
' PreExecute, which creates the temp table and either begins an internal transaction or sets
' XACT_ABORT when an external transaction is in use; each ProcessInput hands a buffer to the
' buffer manager, runs the temp-to-live update and empties the temp table, and PostExecute commits
' and disposes the buffer manager. The connection, transaction, mappings and temp table helper
' live in fields shared across these calls.
Imports System.Data.Common
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports GarbeNix.TaskFactory
Imports DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType

Namespace UpdateBatchTransform
    ''' <summary>
    ''' CurrentVersion is read back by reflection in PerformUpgrade, so raising it makes saved
    ''' components with a lower stored version run the upgrade steps there.
    ''' </summary>
    <DtsPipelineComponent(DisplayName:="TF Update Batch Transform", CurrentVersion:=3,
                      Description:="The update batch destination will take data from the source pipeline and perform a batch update into the destination.",
                      UITypeName:="ZENMEFEN.TaskFactory.UpdateBatchTransform.UI.UpdateBatchUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
                      ComponentType:=ComponentType.Transform,
                      IconResource:="ZENMEFEN.TaskFactory.UpdateBatch.ico")>
    Public Class UpdateBatchTransform
        Inherits BasePipelineComponent
        Implements IExtendedPipelineComponent

#Region " Private Members "
        ''' <summary>
        ''' The destination connection obtained in AcquireConnections. Validate and
        ''' ReinitializeMetaData skip their live schema checks while it is Nothing, and PreExecute
        ''' needs it to build the temp table helper and begin the transaction.
        ''' </summary>
        Private _connMgr As System.Data.Common.DbConnection = Nothing
        ''' <summary>
        ''' Begun in PreExecute only when no external transaction was passed in and
        ''' TURN_OFF_INTERNAL_TRANSACTION is false. Each batch's update and truncate enlist in it,
        ''' PostExecute commits it, and a failed batch rolls it back.
        ''' </summary>
        Private _tran As System.Data.Common.DbTransaction = Nothing
        ''' <summary>
        ''' Built once in PreExecute from the component metadata, so every ProcessInput call reuses
        ''' the same mappings instead of rebuilding them per buffer.
        ''' </summary>
        Private _columnMappings As List(Of ColumnMapping) = Nothing
        ''' <summary>
        ''' One entry per input column, pairing the column's name with its index in the input
        ''' buffer; filled by PrepareInputColumns.
        ''' </summary>
        Private _internalBufferToVariableMapping As ColumnInfo()
        ''' <summary>
        ''' Read from DESTINATION_TABLE_NAME in PreExecute; the temp table name is derived from it
        ''' both for the batch commands and for TempTableName.
        ''' </summary>
        Private _liveTableName As String = String.Empty
        ''' <summary>
        ''' Prepared in PreExecute, fed each incoming buffer in ProcessInput and disposed in
        ''' PostExecute.
        ''' </summary>
        Private _bufferManager As New InputBufferManager
        Private _tempTableHelper As TempTableHelper
        ''' <summary>
        ''' Set when the component name ends with "--DEBUG"; every message sent through
        ''' ComponentFireInformation is dropped while it is False.
        ''' </summary>
        Private _debugMode As Boolean = False
        ''' <summary>
        ''' Reset to False at the start of each ProcessInput and set back to True only when that
        ''' call's update and truncate both complete, so PostExecute commits only if the last buffer
        ''' succeeded.
        ''' </summary>
        Private _passedPreExec As Boolean = False
        ''' <summary>
        ''' True once AcquireConnections receives a non-Nothing transaction object; the component
        ''' then never begins, enlists, commits or rolls back its own transaction and instead turns
        ''' XACT_ABORT on.
        ''' </summary>
        Private _usingExternalTransaction As Boolean = False
        ''' <summary>
        ''' Mirrors TURN_OFF_INTERNAL_TRANSACTION, read in PreExecute; when True and no external
        ''' transaction exists, the batch commands run outside any transaction.
        ''' </summary>
        Private _removeInternalTransaction As Boolean = False

#End Region

#Region " Methods and properties to make the pipeline work better for 2008 to current "

        ' Do not remove this property! Used in services.
        Public ReadOnly Property UsingExternalTransaction() As Boolean Implements IExtendedPipelineComponent.UsingExternalTransaction
            Get
                ' Exposed through IExtendedPipelineComponent so callers can tell whether the
                ' host's transaction or this component's own one governs the writes.
                Return _usingExternalTransaction
            End Get
        End Property

        ''' <summary>
        ''' Stays Nothing when an external transaction is used or the internal transaction is turned
        ''' off.
        ''' </summary>
        Public ReadOnly Property Transaction() As System.Data.Common.DbTransaction Implements IExtendedPipelineComponent.Transaction
            Get
                Return _tran
            End Get
        End Property

        Public ReadOnly Property Connection() As System.Data.Common.DbConnection Implements IExtendedPipelineComponent.Connection
            Get
                Return _connMgr
            End Get
        End Property

        ''' <summary>
        ''' Only usable after PreExecute has created _tempTableHelper; the schema part is dropped
        ''' and the remaining name is wrapped in square brackets, the same form the truncate command
        ''' uses.
        ''' </summary>
        Public ReadOnly Property TempTableName As String Implements IExtendedPipelineComponent.TempTableName
            Get
                Dim temptablenamewithschema = _tempTableHelper.GetTempTableName(_liveTableName)
                Return "[" & _tempTableHelper.GetTableWithoutSchema(temptablenamewithschema) & "]"
            End Get
        End Property

        ''' <summary>
        ''' Shadows the base class's shared helpers so they can be reached through the
        ''' IExtendedPipelineComponent interface; both simply delegate to the PipelineComponent
        ''' versions.
        ''' </summary>
        Friend Shadows Function BufferTypeToDataRecordType(ByVal type As DataType) As Type Implements IExtendedPipelineComponent.BufferTypeToDataRecordType
            Return PipelineComponent.BufferTypeToDataRecordType(type)
        End Function

        Friend Shadows Function ConvertBufferDataTypeToFitManaged(ByVal dt As DataType, ByRef isLong As Boolean) As DataType Implements IExtendedPipelineComponent.ConvertBufferDataTypeToFitManaged
            Return PipelineComponent.ConvertBufferDataTypeToFitManaged(dt, isLong)
        End Function

#End Region

#Region " Connection Handling "

        ''' <summary>
        ''' Any non-Nothing transaction object from the host counts as an external transaction; this
        ''' is the only place the flag is set.
        ''' </summary>
        Public Overrides Sub AcquireConnections(ByVal transaction As Object)
            If transaction IsNot Nothing Then
                _usingExternalTransaction = True
            End If

            ' Looked up by the name DestinationConnection, which must match the runtime connection
            ' created in ProvideComponentProperties.
            _connMgr = GetConnection(transaction, "DestinationConnection", True)
        End Sub
        ''' <summary>
        ''' Closes the destination connection and clears the field, which makes Validate and
        ''' ReinitializeMetaData skip their live schema work until the next AcquireConnections.
        ''' </summary>
        Public Overrides Sub ReleaseConnections()
            If _connMgr IsNot Nothing Then
                Dim cm As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection("DestinationConnection")
                If TypeOf _connMgr Is DbConnection Then
                    _connMgr.Close()
                Else
                    cm.ConnectionManager.ReleaseConnection(_connMgr)
                End If
            End If
            _connMgr = Nothing
        End Sub
#End Region

#Region " Design Time "

        ''' <summary>
        ''' Inputs and outputs are fixed at one each. Every attempt to delete or insert one fires an
        ''' error and throws, so the designer cannot change the layout built in
        ''' ProvideComponentProperties.
        ''' </summary>
        Public Overrides Sub DeleteInput(ByVal inputID As Integer)
            Dim fireAgain As Boolean
            ErrorSupport.FireError(-1071611888, fireAgain)
            Throw New PipelineComponentHResultException(-1071611888)
        End Sub
        Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
            Dim fireAgain As Boolean
            ErrorSupport.FireError(-1071611887, fireAgain)
            Throw New PipelineComponentHResultException(-1071611887)
        End Sub
        Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As IDTSInput100
            Dim fireAgain As Boolean
            ErrorSupport.FireError(-1071611890, fireAgain)
            Throw New PipelineComponentHResultException(-1071611890)
        End Function
        Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputID As Integer) As IDTSOutput100
            Dim fireAgain As Boolean
            ErrorSupport.FireError(-1071611889, fireAgain)
            Throw New PipelineComponentHResultException(-1071611889)
        End Function

        ''' <summary>
        ''' Rebuilds the component from scratch. Existing inputs, outputs, custom properties and
        ''' runtime connections are removed before the fixed layout is recreated.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()
            RemoveAllInputsOutputsAndCustomProperties()
            ComponentMetaData.Name = "TF Update Batch Transform"
            ComponentMetaData.Description = "The Update Batch transform takes input data and runs batch updates against the selected table."
            ComponentMetaData.ContactInfo = "TF Update Batch Transform; Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.example-software.example;support@example-software.example"

            ' Add custom properties
            CreateCustomProperties()

            ' Add runtime connection
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
            ' Named DestinationConnection because AcquireConnections, ReleaseConnections and the
            ' runtime commands all look the connection up by that exact name.
            Dim conn As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.New
            conn.Name = "DestinationConnection"
            conn.Description = "Connection for the destination"
            SetComponentVersion()

            ' Add input
            Dim input As IDTSInput100 = ComponentMetaData.InputCollection.New
            input.Name = "Input"
            ' HasSideEffects keeps the data flow engine from dropping this input as unused, since
            ' the component writes to the database even when nothing reads its output.
            input.HasSideEffects = True
            ' External metadata columns describe the destination table; Validate and
            ' ReinitializeMetaData compare them with the table's live schema.
            input.ExternalMetadataColumnCollection.IsUsed = True
            input.ErrorOrTruncationOperation = "Error or Truncation" 'Setting the Truncation name helps coerces the error output; otherwise it uses a generated name.
            ' By default a row error fails the component rather than being redirected.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.New()
            output.Name = "Output"
            output.IsErrorOut = False
            ' Synchronous to the only input, so rows leave on the same buffer they arrive in, and
            ' no separate output buffer is built.
            output.SynchronousInputID = ComponentMetaData.InputCollection(0).ID
            output.ExclusionGroup = 1

            ' ValidateExternalMetadata is what lets Validate go on to the live schema comparison
            ' instead of returning the base result early.
            ComponentMetaData.UsesDispositions = True
            ComponentMetaData.ValidateExternalMetadata = True

        End Sub
        ''' <summary>
        ''' Creates the custom properties read elsewhere: the table name checked in Validate,
        ''' COMMAND_TIMEOUT with a default of 60, and the internal transaction switch, off by
        ''' default.
        ''' </summary>
        Private Sub CreateCustomProperties()
            SharedMethods.CreateCustomProperty(ComponentMetaData, "DESTINATION_TABLE_NAME", String.Empty, "", "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "COMMAND_TIMEOUT", String.Empty, 60, "", True)
            Dim customProperty = SharedMethods.CreateCustomProperty(ComponentMetaData, "TURN_OFF_INTERNAL_TRANSACTION", String.Empty, False, "", True)
        End Sub

        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            ' The target version always equals the attribute's CurrentVersion. A package saved at
            ' version 2 gets the transaction property added and its COLUMN_MAPPINGS converted,
            ' then is stamped 3, while a version 3 package only has its version reassigned.
            Dim desiredVersion As Integer = DirectCast(Attribute.GetCustomAttribute(Me.[GetType](), GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute).CurrentVersion
            If Me.ComponentMetaData.Version < desiredVersion Then
                SharedMethods.CreateCustomProperty(ComponentMetaData, "TURN_OFF_INTERNAL_TRANSACTION", String.Empty, False, "", True)

                ' Legacy support for columnmappingscollection
                If Me.ComponentMetaData.Version <= 2 Then
                    ' Moves mappings stored in the legacy COLUMN_MAPPINGS property into column
                    ' properties.
                    UpdateColumnMappingsToColumnProperties("COLUMN_MAPPINGS")
                End If
            End If

            ' Change version
            Me.ComponentMetaData.Version = desiredVersion
        End Sub
        ''' <summary>
        ''' Checks run from layout, through connection manager selection, saved mappings and input
        ''' column state, to a comparison with the table's live schema that only raises warnings.
        ''' The licence check sits outside the Try, so it is not turned into VS_ISBROKEN here, while
        ''' any exception inside the Try is.
        ''' </summary>
        Public Overrides Function Validate() As DTSValidationStatus

            'Require license before running
            Licensing.CheckLicense("IsUpdateBatchTransformEnabled")

            Try
                ' A wrong count fires an error but does not return, so validation continues with
                ' the remaining checks.
                If ComponentMetaData.InputCollection.Count <> 1 Then
                    ErrorSupport.FireErrorWithArgs(-1073548540, False, "Incorrect number of inputs. Only one is allowed")
                End If

                If ComponentMetaData.OutputCollection.Count <> 1 Then
                    ErrorSupport.FireErrorWithArgs(-1073548540, False, "Incorrect number of outputs. Only one is allowed")
                End If

                ' Is connection manager selected
                If ComponentMetaData.RuntimeConnectionCollection(0).ConnectionManager Is Nothing Then
                    ComponentMetaData.FireError(7, "", "Please select a connection manager", "", 0, False)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If
                ' With no acquired connection the mapping and schema checks are skipped and the
                ' component reports valid.
                If _connMgr Is Nothing Then
                    Return DTSValidationStatus.VS_ISVALID
                End If

                ' An empty string means both the table name and at least one mapping are present.
                Dim errorMessage As String = GetCheckColumnMappingsErrorMessage()
                If errorMessage.Length > 0 Then
                    ErrorSupport.FireErrorWithArgs(-1073548540, False, errorMessage)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If

                ' Do we need new metadata
                If Not ComponentMetaData.AreInputColumnsValid Then
                    ' VS_NEEDSNEWMETADATA prompts the designer to call ReinitializeMetaData.
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If

                ' Do we need new metadata (all input columns have been removed)
                If ComponentMetaData.InputCollection(0).InputColumnCollection.Count = 0 Then
                    ' When every input column has been removed, invalid columns are cleared before
                    ' new metadata is requested.
                    ComponentMetaData.RemoveInvalidInputColumns()
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If


                ' Do we need new metadata
                If Not ComponentMetaData.ValidateExternalMetadata Then
                    ' With external metadata validation off, the live schema comparison below is
                    ' skipped entirely.
                    Return MyBase.Validate()
                End If

                ' Compare to see if the fieldnames and datatypes match up now, otherwise remove unmatched ones
                ' ### External Metadata Column Validation ###
                Dim liveTableName As String = ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME").Value.ToString()
                Dim missingExternalColumns As New List(Of String)
                Dim newInputColumns As New List(Of String)

                Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)

                ' Check if the table was changed and is missing an external column.
                Dim liveTableDataTable As DataTable = GetDestinationSchemaTable(liveTableName, "DestinationConnection", _connMgr)

                For Each column As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                    ' Single quotes in the name are doubled for the DataTable filter syntax, so a
                    ' column named Cost's is matched with 'Cost''s'.
                    Dim rows() As DataRow = liveTableDataTable.Select("ColumnName = '" + column.Name.Replace("'", "''") + "'")
                    If rows.Count = 0 Then
                        missingExternalColumns.Add(column.Name)
                    End If
                Next

                ' Columns present in metadata but absent from the table only produce a warning
                ' here; ReinitializeMetaData is what removes them. For example, with metadata A,B
                ' and table B,C, A is reported missing and C is reported new if its type converts.
                If missingExternalColumns.Count > 0 Then
                    ComponentMetaData.FireWarning(9, ComponentMetaData.Name, String.Format("There are missing columns from the destination table '{0}'. These columns should be removed from the Update Batch metadata. The missing column(s) are '{1}'", liveTableName, String.Join(",", missingExternalColumns.ToArray())), String.Empty, 0)
                End If

                ' Check if the table was changed and has newly added columns that need to be retrieved before we continue processing.
                Dim liveTableRows As List(Of DataRow) = (From row As DataRow In liveTableDataTable Select row).ToList()

                ' Names are compared in lower case, so Amount and AMOUNT count as the same column.
                For Each row As DataRow In liveTableRows

                    Dim liveTableColName As String = row("ColumnName").ToString()
                    Dim foundColumn As Boolean = False
                    For Each bufferCol As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                        If bufferCol.Name.ToLower() = liveTableColName.ToLower() Then
                            foundColumn = True
                            Exit For
                        End If
                    Next
                    If Not foundColumn Then
                        Try
                            Dim dtstype As DataType
                            Dim length As Integer
                            Dim precision As Integer
                            Dim scale As Integer
                            Dim codepage As Integer
                            ' The converted values are discarded. The call only tests whether the
                            ' column's type maps to a data flow type, and columns that throw
                            ' UnexpectedColumnTypeException are left out of the new-column
                            ' warning.
                            SharedMethods.GetDtsTypeFromDataRecord(row, True, dtstype, length, precision, scale, codepage)
                            newInputColumns.Add(liveTableColName)
                        Catch exDataTypeConversionException As UnexpectedColumnTypeException
                            ' No need to raise anything.  We will fire a warning below saying that these columns
                            ' cannot be retrieved/used in the Update Batch transform.
                        End Try
                    End If

                Next
                If newInputColumns.Count > 0 Then
                    ComponentMetaData.FireWarning(9, ComponentMetaData.Name, String.Format("There are new columns from the destination table '{0}' that should to be added to the Update Batch Transform. The new column(s) are '{1}'", liveTableName, String.Join(",", newInputColumns.ToArray())), String.Empty, 0)
                End If

                ' The custom checks either passed or only warned, so the base class has the final
                ' say.
                Return MyBase.Validate()
            Catch ex As Exception
                ErrorSupport.FireErrorWithArgs(-1073548540, False, ex.Message)
                Return DTSValidationStatus.VS_ISBROKEN
            End Try
        End Function
#End Region

#Region " Runtime "
        ''' <summary>
        ''' Each buffer is its own batch. After the buffer manager takes the buffer, the live table
        ''' is updated from the temp table and the temp table is truncated. If that throws,
        ''' _passedPreExec stays False and PostExecute will not commit.
        ''' </summary>
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
            _passedPreExec = False
            _bufferManager.AddInputBuffer(buffer, ComponentMetaData.OutputCollection(0).ID)
            CreateAndExecuteTempTableToLiveTableUpdateStatement()
            _passedPreExec = True
        End Sub

        ' There is a known issue where the column mappings will fail if the input columns change.
        ' So we need to rebuild the columnmappings if that happens.
        Public Overrides Sub ReinitializeMetaData()
            ' Works only with a live connection and a saved table name; otherwise nothing changes,
            ' and the base ReinitializeMetaData is not called either.
            If _connMgr IsNot Nothing Then
                ' Validate table name is available and verify column mappings

                Dim liveTableName As String = String.Empty
                Dim liveTableProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
                If DoesPropertyHaveValue(liveTableProperty) Then
                    liveTableName = liveTableProperty.Value.ToString()
                End If

                If Not String.IsNullOrEmpty(liveTableName) Then
                    Dim missingBufferColumns As New List(Of String)
                    Dim missingExternalColumns As New List(Of String)

                    Dim liveTableDataTable As DataTable = GetDestinationSchemaTable(liveTableName, "DestinationConnection", _connMgr)
                    Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)

                    ' Live table columns with no external metadata column of the same name,
                    ' compared case-insensitively, are collected first and added after the type
                    ' pass.
                    Dim inputColumnNames As List(Of String) = (From row As DataRow In liveTableDataTable Select colName = row("ColumnName").ToString()).ToList()
                    For Each columnName As String In inputColumnNames
                        Dim foundBufferColumn As Boolean = False
                        For Each bufferCol As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                            If bufferCol.Name.ToLower() = columnName.ToLower() Then
                                foundBufferColumn = True
                                Exit For
                            End If
                        Next
                        If foundBufferColumn = False Then
                            ' Collect and add this column back at the end of this function.
                            missingBufferColumns.Add(columnName)
                        End If
                    Next
                    ' Check if input column table datatypes have changed
                    For Each bufferCol As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                        ' An external column the table no longer has is recorded for removal and
                        ' skipped by the type comparison.
                        Dim rows() As DataRow = liveTableDataTable.Select("ColumnName = '" + bufferCol.Name.Replace("'", "''") + "'")
                        If rows.Count = 0 Then
                            missingExternalColumns.Add(bufferCol.Name)
                            Continue For
                        End If

                        ' A column is refreshed only when something that matters for its type
                        ' differs: the data type, the length for DT_STR and DT_WSTR, the code page
                        ' for DT_STR, and precision or scale for DT_NUMERIC and DT_DECIMAL. A
                        ' DT_WSTR of length 50 whose table column grew to 100 gets length 100,
                        ' while a length difference on a DT_I4 is ignored.
                        Dim updateExternal As Boolean = False

                        Dim dtsType As DataType
                        Dim length As Integer
                        Dim precision As Integer
                        Dim scale As Integer
                        Dim codepage As Integer
                        Try
                            ' A column whose live type cannot be converted keeps its current
                            ' metadata.
                            SharedMethods.GetDtsTypeFromDataRecord(rows(0), True, dtsType, length, precision, scale, codepage)
                            If bufferCol.DataType <> dtsType Then updateExternal = True
                            If bufferCol.Length <> length Then
                                If bufferCol.DataType = DataType.DT_WSTR OrElse bufferCol.DataType = DataType.DT_STR Then
                                    updateExternal = True
                                End If
                            End If
                            If bufferCol.DataType = DataType.DT_STR Then
                                If bufferCol.CodePage <> codepage Then updateExternal = True
                            End If
                            If bufferCol.DataType = DataType.DT_NUMERIC OrElse bufferCol.DataType = DataType.DT_DECIMAL Then
                                ' Numeric or decimal must match precision and scale.
                                If bufferCol.Precision <> precision OrElse bufferCol.Scale <> scale Then updateExternal = True
                            End If
                            ' All five attributes are overwritten together so the column matches
                            ' the converted live type exactly.
                            If updateExternal Then
                                bufferCol.DataType = dtsType
                                bufferCol.Length = length
                                bufferCol.Precision = precision
                                bufferCol.Scale = scale
                                bufferCol.CodePage = codepage
                            End If
                        Catch exDataTypeConversionException As UnexpectedColumnTypeException
                            ' No need to raise anything. These columns
                            ' cannot be updated in the Update Batch transform.
                        End Try
                    Next

                    If missingBufferColumns.Count > 0 OrElse missingExternalColumns.Count > 0 Then
                        If missingBufferColumns.Count > 0 Then
                            For Each columnName As String In missingBufferColumns
                                ' The row is looked up again to get its type details, and the new
                                ' column takes its name from that row.
                                Dim rows() As DataRow = liveTableDataTable.Select("ColumnName = '" + columnName.Replace("'", "''") + "'")
                                If rows.Count > 0 Then
                                    Try
                                        Dim liveTableColName As String = rows(0)("ColumnName").ToString()
                                        Dim length As Integer
                                        Dim dt As DataType
                                        Dim precision As Integer
                                        Dim scale As Integer
                                        Dim codepage As Integer
                                        SharedMethods.GetDtsTypeFromDataRecord(rows(0), True, dt, length, precision, scale, codepage)

                                        ' Re-add the column metadata for the new column
                                        Dim bufferCol As IDTSExternalMetadataColumn100 = input.ExternalMetadataColumnCollection.New
                                        bufferCol.Name = liveTableColName
                                        bufferCol.DataType = dt
                                        bufferCol.Length = length
                                        bufferCol.Precision = precision
                                        bufferCol.Scale = scale
                                        bufferCol.CodePage = codepage
                                    Catch exDataTypeConversionException As UnexpectedColumnTypeException
                                        ' Do nothing.
                                    End Try

                                End If
                            Next

                        End If
                        If missingExternalColumns.Count > 0 Then
                            Dim inputColumns As IDTSVirtualInput100 = input.GetVirtualInput
                            For Each externalCol As String In missingExternalColumns
                                Dim newExternalCol As String = externalCol
                                ' The exact match finds the column because the name was copied
                                ' from this same collection.
                                Dim bufferCol As IDTSExternalMetadataColumn100 = input.ExternalMetadataColumnCollection.OfType(Of IDTSExternalMetadataColumn100)().Where(Function(external) external.Name = newExternalCol).FirstOrDefault()
                                If Not bufferCol Is Nothing Then
                                    ' Any input column mapped to the vanished column is unlinked
                                    ' and set to UT_IGNORED before the external column is removed,
                                    ' so no input column keeps an ID pointing at a column that no
                                    ' longer exists.
                                    Dim inputColumn As IDTSInputColumn100 = FindInputColumnByExternalID(bufferCol.ID)
                                    If Not inputColumn Is Nothing Then
                                        inputColumn.ExternalMetadataColumnID = 0
                                        SetUsageType(input.ID, inputColumns, inputColumn.LineageID, DTSUsageType.UT_IGNORED)
                                    End If

                                    input.ExternalMetadataColumnCollection.RemoveObjectByID(bufferCol.ID)
                                End If

                            Next
                        End If

                    End If
                    ' Reached whenever a table name is set, whether or not anything changed above.
                    MyBase.ReinitializeMetaData()
                End If
            End If
        End Sub

#End Region

#Region " Util Functions "

        ''' <summary>
        ''' Runs one batch: the live table is updated from the temp table, then the temp table is
        ''' emptied. executedCommand records which step was running, so a failure message can name
        ''' it.
        ''' </summary>
        Private Sub CreateAndExecuteTempTableToLiveTableUpdateStatement()

            ' Update the live table from the temp table, similar to an upsert but without the insert.
            Dim tempTableToLiveTableUpdateScript As String = _tempTableHelper.GetTempTableToLiveTableUpdateStatement(_liveTableName, _columnMappings, Nothing, Enums.UpsertUpdateMethod.BulkUpdate, "", Nothing, "")

            ' Only shown in debug mode, because ComponentFireInformation drops the message
            ' otherwise.
            ComponentFireInformation(0, ComponentMetaData.Name, String.Format("Update Statement: {0}", tempTableToLiveTableUpdateScript), "", 0, False)


            Dim executedCommand As String = String.Empty

            Dim commandTimeoutProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("COMMAND_TIMEOUT")
            ' A missing property or missing value leaves the timeout at 0.
            Dim commandTimeout As Integer = 0
            If Not commandTimeoutProperty Is Nothing Then
                If Not commandTimeoutProperty.Value Is Nothing Then commandTimeout = CType(commandTimeoutProperty.Value, Integer)
            End If 'If cmd timeout is default set it to 0

            Try
                executedCommand = "Update SQL Statement"

                Dim insertDataFirstCmd As DbCommand = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), tempTableToLiveTableUpdateScript, _connMgr, commandTimeout)
                ' The update joins the internal transaction only under the same two flags
                ' PreExecute checked before beginning it.
                If Not _usingExternalTransaction And Not _removeInternalTransaction Then
                    insertDataFirstCmd.Transaction = _tran
                End If
                insertDataFirstCmd.ExecuteNonQuery()

                executedCommand = "Truncate Temp Delete"
                ' Empty the temp table.
                Dim tempTableNameWithSchema As String = _tempTableHelper.GetTempTableName(_liveTableName)
                ' The command is cast to SqlCommand, so this step expects a SqlClient connection;
                ' the temp table name is bracketed after its schema is dropped.
                Dim deleteTempTable As System.Data.SqlClient.SqlCommand = DirectCast(SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), String.Format("truncate table [{0}]", _tempTableHelper.GetTableWithoutSchema(tempTableNameWithSchema)), _connMgr, commandTimeout), System.Data.SqlClient.SqlCommand)
                If Not _usingExternalTransaction And Not _removeInternalTransaction Then
                    deleteTempTable.Transaction = DirectCast(_tran, System.Data.SqlClient.SqlTransaction)
                End If
                Dim result3 As Integer = deleteTempTable.ExecuteNonQuery()

            Catch ex As Exception
                ' Only the internal transaction is rolled back, and when it was turned off _tran
                ' is Nothing and nothing is rolled back. A rollback failure becomes a warning, so
                ' the batch's error is still the one thrown.
                If Not _usingExternalTransaction AndAlso _tran IsNot Nothing Then
                    Try
                        _tran.Rollback()
                    Catch exRollback As Exception
                        ErrorSupport.FireWarningWithArgs(-1073548540, False, New Object() {"Could not rollback the transaction. Error was: " & exRollback.Message})
                    End Try
                End If
                ' The new exception carries only the original message, prefixed with the step
                ' name, for example "Failed running 'Truncate Temp Delete'".
                If executedCommand.Length > 0 Then
                    Throw New Exception("Failed running '" & executedCommand & "'. Error message was '" & ex.Message & "'")
                Else
                    Throw New Exception("Failed during sending data to destination: " & ex.Message)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Implements the interface's information call but forwards the message only in debug mode,
        ''' keeping normal runs quiet.
        ''' </summary>
        Friend Sub ComponentFireInformation(ByVal informationCode As Integer, ByVal subComponent As String, ByVal description As String, ByVal helpFile As String, ByVal helpContext As Integer, ByRef fireAgain As Boolean) Implements IExtendedPipelineComponent.ComponentFireInformation
            If _debugMode Then
                ComponentMetaData.FireInformation(informationCode, subComponent, description, helpFile, helpContext, fireAgain)
            End If

        End Sub
#End Region

#Region " Internal Methods "

        ''' <summary>
        ''' Commits only the internal transaction, and only when the last ProcessInput finished its
        ''' update and truncate. A commit failure fires an error instead of throwing, so the buffer
        ''' manager is still disposed and the base PostExecute still runs.
        ''' </summary>
        Public Overrides Sub PostExecute()
            If Not _usingExternalTransaction Then
                If Not _removeInternalTransaction Then
                    If _passedPreExec Then
                        ComponentFireInformation(0, ComponentMetaData.Name, "Committing Transaction", "", 0, False)
                        Try
                            _tran.Commit()
                        Catch ex As Exception
                            ErrorSupport.FireErrorWithArgs(-1073548540, False, "Could not commit the transaction. Error was: " & ex.Message)
                        End Try
                    End If
                End If

            End If

            _bufferManager.Dispose()

            MyBase.PostExecute()
        End Sub
        ''' <summary>
        ''' Order matters. Input columns and mappings are prepared before the temp table is created
        ''' from those mappings, the temp table is created before any internal transaction begins,
        ''' and the buffer manager is prepared last.
        ''' </summary>
        Public Overrides Sub PreExecute()
            ' Naming the component with a trailing --DEBUG turns on the information messages for
            ' the whole run.
            If ComponentMetaData.Name.EndsWith("--DEBUG") Then
                _debugMode = True
                ' Debug options
            End If

            ' Read values once during PreExecute and assign to input variables
            PrepareInputColumns()

            ' Assign values retrieved in AcquireConnections, Validate, or PrepareInputColumns to member class variables.
            ' This is important so these values are not recalculated during ProcessInput.
            _columnMappings = CreateColumnMappingsFromMetadata()
            Dim turnOffInternalTransactionProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("TURN_OFF_INTERNAL_TRANSACTION")
            If Not turnOffInternalTransactionProperty Is Nothing Then
                ' Convert.ToBoolean accepts the stored value whether it is held as a Boolean or as
                ' a string such as "True".
                If Not turnOffInternalTransactionProperty.Value Is Nothing Then _removeInternalTransaction = Convert.ToBoolean(turnOffInternalTransactionProperty.Value)
            End If

            ComponentFireInformation(0, ComponentMetaData.Name, "Calling CreateOutputSchemaFromProperties", "", 0, False)
            Dim liveTableNameProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
            ' Precondition: DESTINATION_TABLE_NAME holds a value; Validate reports an error when
            ' it does not.
            _liveTableName = liveTableNameProperty.Value.ToString()

            ' Needs _connMgr from AcquireConnections; the helper is then used by every batch in
            ' ProcessInput and by TempTableName.
            _tempTableHelper = New TempTableHelper(_connMgr, GetConnectionManager("DestinationConnection"))
            ComponentFireInformation(0, ComponentMetaData.Name, "Calling CreateTempTable", "", 0, False)
            _tempTableHelper.CreateTempTable(_liveTableName, _columnMappings, Nothing)


            If Not _usingExternalTransaction Then
                If Not _removeInternalTransaction Then
                    ' Start a transaction for perf boost
                    ComponentFireInformation(0, ComponentMetaData.Name, "Beginning Transaction", "", 0, False)
                    ' When TURN_OFF_INTERNAL_TRANSACTION is True and no external transaction
                    ' exists, neither this nor XACT_ABORT happens.
                    _tran = _connMgr.BeginTransaction()
                End If
            Else
                ' Set XACT_ABORT. This causes any error to immediately rollback the TRANSACTION.
                ' THIS IS EXTREMELY IMPORTANT. If the transaction isn't rolled back immediately
                ' by SQL Server upon error, we risk putting the transaction into an open
                ' state. This will unnecessarily lock portions of the database and will not 
                ' release the tempdb space used for this transaction. In testing it was noted
                ' that parallel packages running at the same time would fill up the tempdb space.
                ' This is also important for rollbacks at the DBMS level which is done by Destination Load
                ' running under the context of a connection manager. This is about 3x faster than 
                ' rolling back at the ADO.NET connection level. However, when calling a rollback manually
                ' at the ADO.NET level with a transaction, the transaction will immediately be rolled 
                ' back by SQL Server and this line is not necessary. 
                ' MS Docs link to XACT_ABORT: msdn.microsoft.com/en-us/library/ms188792.aspx
                Dim commandTimeoutProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("COMMAND_TIMEOUT")
                ' Same timeout rule as the batch commands: 0 unless COMMAND_TIMEOUT holds a value.
                Dim commandTimeout As Integer = 0
                If Not commandTimeoutProperty Is Nothing Then
                    If Not commandTimeoutProperty.Value Is Nothing Then commandTimeout = CType(commandTimeoutProperty.Value, Integer)
                End If 'If cmd timeout is default set it to 0

                ComponentFireInformation(0, ComponentMetaData.Name, "Executing 'Set XACT_ABORT ON'", "", 0, False)
                ' Runs at once on the shared connection, so the setting applies to every later
                ' command sent on that session.
                SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), "Set XACT_ABORT ON", _connMgr, commandTimeout).ExecuteNonQuery()
            End If

            _bufferManager.PreExecute(Me, "DestinationColumn", Nothing, -1)
        End Sub
        ''' <summary>
        ''' Builds the index map once, before any buffer arrives. With no input columns, the ReDim
        ''' to -1 leaves an empty array.
        ''' </summary>
        Private Sub PrepareInputColumns()
            Dim destInput As IDTSInput100 = ComponentMetaData.InputCollection(0)
            ReDim _internalBufferToVariableMapping(destInput.InputColumnCollection.Count - 1)
            For i As Integer = 0 To destInput.InputColumnCollection.Count - 1
                Dim c As ColumnInfo = New ColumnInfo()
                ' Buffer positions are found by lineage ID, since a column's index in the input
                ' collection need not match its position in the buffer.
                c.BufferIndex = BufferManager.FindColumnByLineageID(destInput.Buffer, destInput.InputColumnCollection(i).LineageID)
                c.Name = destInput.InputColumnCollection(i).Name

                _internalBufferToVariableMapping(i) = c
            Next
        End Sub

        ''' <summary>
        ''' Returns an empty string when the setup is usable, otherwise the first problem found. A
        ''' missing table name is reported before missing mappings, and a Nothing mapping list
        ''' counts the same as an empty one.
        ''' </summary>
        Private Function GetCheckColumnMappingsErrorMessage() As String
            Dim liveTableNameProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
            If Not DoesPropertyHaveValue(liveTableNameProperty) Then
                Return "You must select a table from the 'Table to update' drop down."
            End If

            Dim columnMappings As List(Of ColumnMapping) = CreateColumnMappingsFromMetadata()
            If columnMappings Is Nothing OrElse columnMappings.Count = 0 Then
                Return "The column mappings where not saved. You must map columns in the UI for Update Batch to run."
            End If

            Return String.Empty
        End Function

#End Region

    End Class

End Namespace
