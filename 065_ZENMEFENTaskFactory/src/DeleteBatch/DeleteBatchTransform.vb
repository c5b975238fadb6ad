' Deletes rows from a chosen destination table, one pipeline buffer at a time. Rows pass on
' unchanged through a synchronous output. Each buffer goes to a connection context manager, then a
' delete statement built from the table name and the column mappings runs, and the temp table is
' truncated. Calls must come in this order: AcquireConnections, PreExecute, ProcessInput for each
' buffer, PostExecute, ReleaseConnections. PreExecute needs the connection that AcquireConnections
' stores, and the same fields support three transaction modes: an external transaction from the
' runtime, an internal one begun in PreExecute and committed in PostExecute, or none when the
' turn-off property is set. At design time, Validate and ReinitializeMetaData compare the external
' metadata columns with the destination table's schema.
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports GarbeNix.TaskFactory

Namespace DeleteBatch
    ''' <summary>
    ''' PerformUpgrade reads CurrentVersion from this attribute through reflection, so raising it
    ''' makes saved metadata with a lower version run the upgrade steps.
    ''' </summary>
    <DtsPipelineComponent(DisplayName:="TF Delete Batch Transform", ComponentType:=ComponentType.Transform, Description:="The delete batch destination will take data from the source pipeline and perform a batch delete against the destination.", UITypeName:="ZENMEFEN.TaskFactory.DeleteBatch.UI.DeleteBatchUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", IconResource:="ZENMEFEN.TaskFactory.DeleteBatch.ico", CurrentVersion:=4)> _
    Public Class DeleteBatchTransform
        Inherits BasePipelineComponent
        Implements IExtendedPipelineComponent

        ''' <summary>
        ''' Our db connection.
        ''' </summary>
        ''' <remarks></remarks>
        Dim _conn As System.Data.Common.DbConnection = Nothing

        ''' <summary>
        ''' Our transaction for the adapter
        ''' </summary>
        ''' <remarks></remarks>
        Private _adapterTransaction As System.Data.Common.DbTransaction = Nothing

        ''' <summary>
        ''' Returns the internal transaction begun in PreExecute. It stays Nothing when the runtime
        ''' supplied an external transaction or when the internal one is turned off.
        ''' </summary>
        Public ReadOnly Property Transaction As System.Data.Common.DbTransaction Implements IExtendedPipelineComponent.Transaction
            Get
                ' Before PreExecute runs, this returns Nothing in every mode.
                Return _adapterTransaction
            End Get
        End Property

        ''' <summary>
        ''' These names are the keys into ComponentMetaData.CustomPropertyCollection and are stored
        ''' with the component's saved metadata, so renaming one stops existing values from being
        ''' found.
        ''' </summary>
        Private Const PROPERTY_NAME_COLUMN_MAPPINGS As String = "COLUMN_MAPPINGS"
        Private Const PROPERTY_NAME_DESTINATION_TABLE_NAME As String = "DESTINATION_TABLE_NAME"
        Private Const PROPERTY_NAME_COMMAND_TIMEOUT As String = "COMMAND_TIMEOUT"
        ''' <summary>
        ''' When this property is True, PreExecute begins no internal transaction, and the delete
        ''' and truncate commands run with no transaction assigned.
        ''' </summary>
        Private Const PROPERTY_NAME_TURN_OFF_INTERNAL_TRANSACTION As String = "TURN_OFF_INTERNAL_TRANSACTION"

        ''' <summary>
        ''' Built once in PreExecute and passed both to temp table creation and to delete statement
        ''' generation, so the two work from the same column list.
        ''' </summary>
        Private _mappings As List(Of ColumnMapping) = Nothing
        ''' <summary>
        ''' One entry per input column position, holding that column's name and buffer index;
        ''' CreateBufferInfoArray fills it.
        ''' </summary>
        Private _bufferInformation As BasePipelineComponent.ColumnInfo()
        Private _tableToUpdate As String = String.Empty
        ''' <summary>
        ''' Initialized at the end of PreExecute with this component, fed every buffer in
        ''' ProcessInput, and disposed in PostExecute.
        ''' </summary>
        Private _contextManager As New ConnectionContextManagement.ConnectionContextManagement()
        ''' <summary>
        ''' Created in PreExecute. TempTableName and SendToDestination both read it, so neither can
        ''' run before PreExecute.
        ''' </summary>
        Private _tempTable As TempTableHelper
        ''' <summary>
        ''' Set only when the component name ends with --DEBUG. It gates every message sent through
        ''' ComponentFireInformation.
        ''' </summary>
        Private _pipelineInfo As Boolean = False
        ''' <summary>
        ''' Set by AcquireConnections when the runtime passes a transaction and never reset in this
        ''' class. It picks the transaction mode for PreExecute, SendToDestination and PostExecute.
        ''' </summary>
        Private _usingExternalTransaction As Boolean = False
        Private _turnOffInternalTransaction As Boolean = False

        ''' <summary>
        ''' Other code that works with this component through IExtendedPipelineComponent reads these
        ''' properties to share its connection, transaction mode and temp table.
        ''' </summary>
        Public ReadOnly Property UsingExternalTransaction As Boolean Implements IExtendedPipelineComponent.UsingExternalTransaction
            Get
                Return _usingExternalTransaction
            End Get
        End Property

        Public ReadOnly Property Connection As System.Data.Common.DbConnection Implements IExtendedPipelineComponent.Connection
            Get
                Return _conn
            End Get
        End Property

        Public ReadOnly Property TempTableName As String Implements IExtendedPipelineComponent.TempTableName
            Get
                ' Strips the schema from the temp table name and wraps it in brackets, the same
                ' form the truncate command in SendToDestination builds.
                Dim tableName As String = _tempTable.GetTempTableName(_tableToUpdate)
                Return String.Format("[{0}]", _tempTable.GetTableWithoutSchema(tableName))
            End Get
        End Property

        ''' <summary>
        ''' Both conversions delegate to the static PipelineComponent helpers so they can be exposed
        ''' through IExtendedPipelineComponent.
        ''' </summary>
        Friend Function BufferTypeToDataRecordType(ByVal type As DataType) As Type Implements IExtendedPipelineComponent.BufferTypeToDataRecordType
            Return Microsoft.SqlServer.Dts.Pipeline.PipelineComponent.BufferTypeToDataRecordType(type)
        End Function

        Friend Function ConvertBufferDataTypeToFitManaged(ByVal dt As DataType, ByRef isLong As Boolean) As DataType Implements IExtendedPipelineComponent.ConvertBufferDataTypeToFitManaged
            Return Microsoft.SqlServer.Dts.Pipeline.PipelineComponent.ConvertBufferDataTypeToFitManaged(dt, isLong)
        End Function

        Public Overrides Sub OnInputPathAttached(inputID As Integer)

        End Sub


        ''' <summary>
        ''' ProvideComponentProperties fixes the layout at one input and one output. Adding or
        ''' removing either fires an error and then throws the same HResult, so the designer refuses
        ''' the change.
        ''' </summary>
        Public Overrides Sub DeleteInput(ByVal inputID As Integer)
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611888, cancel)
            Throw New PipelineComponentHResultException(-1071611888)
        End Sub

        Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611887, cancel)
            Throw New PipelineComponentHResultException(-1071611887)
        End Sub


        ''' <summary>
        ''' Adding an input is refused in the same way as deleting one.
        ''' </summary>
        Public Overrides Function InsertInput(ByVal insertPlacement As Wrapper.DTSInsertPlacement, ByVal inputID As Integer) As Wrapper.IDTSInput100
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611890, cancel)
            Throw New PipelineComponentHResultException(-1071611890)
        End Function

        Public Overrides Function InsertOutput(ByVal insertPlacement As Wrapper.DTSInsertPlacement, ByVal outputID As Integer) As Wrapper.IDTSOutput100
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611889, cancel)
            Throw New PipelineComponentHResultException(-1071611889)
        End Function

        ''' <summary>
        ''' A non-null transaction means the package runs inside a runtime transaction. That choice
        ''' is recorded before the connection is fetched.
        ''' </summary>
        Public Overrides Sub AcquireConnections(transaction As Object)
            ' Grab the connection from the runtime connection collection and get the managed
            ' connection
            If (transaction IsNot Nothing) Then
                _usingExternalTransaction = True
            End If

            ' The connection stays open for execution. Validate and ReinitializeMetaData also use
            ' it at design time and skip their schema work while it is Nothing.
            _conn = GetConnection(transaction, "DestinationConnection", True)
        End Sub

        Public Overrides Sub ReleaseConnections()

            ' release the connection on the runtime collection
            If _conn IsNot Nothing Then
                Dim runtimeConn As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection("DestinationConnection")

                ' release the managed connection
                If TypeOf _conn Is System.Data.Common.DbConnection Then
                    _conn.Close()
                Else
                    runtimeConn.ConnectionManager.ReleaseConnection(_conn)
                End If
            End If

            ' Clearing the field makes a later Validate return valid early instead of querying the
            ' destination schema.
            _conn = Nothing
        End Sub


        Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)
            ' Takes the target version from the class's own DtsPipelineComponent attribute, so
            ' that attribute is the only place the version is set.
            Dim currVersion As Integer = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute), False), Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute).CurrentVersion

            ' Metadata saved below the current version gets the command timeout property (default
            ' 60) and the turn-off-transaction property (default False).
            If ComponentMetaData.Version < currVersion Then

                '2.1
                CreateCustomProperty(ComponentMetaData, PROPERTY_NAME_COMMAND_TIMEOUT, String.Empty, 60, "", True)


                'Add new prop for PT-219 with default as False
                CreateCustomProperty(ComponentMetaData, PROPERTY_NAME_TURN_OFF_INTERNAL_TRANSACTION, String.Empty,
                         False, "", True)

                ' Only metadata from version 3 or older moves from the single COLUMN_MAPPINGS
                ' property to per-column properties. For example, version 2 is converted and
                ' version 4 is not.
                If ComponentMetaData.Version <= 3 Then
                    UpdateColumnMappingsToColumnProperties(PROPERTY_NAME_COLUMN_MAPPINGS)
                End If

            End If

            ' The version is stamped even when no upgrade step ran, so after one upgrade the steps
            ' do not run again for this metadata.
            ComponentMetaData.Version = currVersion
        End Sub

        Public Overrides Sub ProvideComponentProperties()
            ' Starts from an empty component so that calling this again does not stack duplicate
            ' inputs, outputs or properties.
            RemoveAllInputsOutputsAndCustomProperties()
            ComponentMetaData.Name = "TF Delete Batch Transform"
            ComponentMetaData.Description = "The Delete Batch transform takes input data and runs batch deletes against the selected table."
            ComponentMetaData.ContactInfo = "support@tfvendor.example;http://www.tfvendor.example"

            CreateCustomProperties()


            'Create Connections
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
            ' Validate reads RuntimeConnectionCollection(0), and the other methods look it up by
            ' the name DestinationConnection. Both refer to this single entry.
            Dim myRuntimeConnection As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.New()
            myRuntimeConnection.Name = "DestinationConnection"
            myRuntimeConnection.Description = "Connection for the destination"

            SetComponentVersion()

            ' create the input and outputs
            With ComponentMetaData.InputCollection.New
                .Name = "Input"
                ' HasSideEffects keeps the data flow engine from removing the component as unused
                ' when its output has no downstream path. The delete is the component's real work.
                .HasSideEffects = True
                .ExternalMetadataColumnCollection.IsUsed = True
                .ErrorOrTruncationOperation = "Error or Truncation"
                ' A row error fails the whole component rather than being redirected.
                .ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
            End With
            With ComponentMetaData.OutputCollection.New
                .Name = "Output"
                .IsErrorOut = False
                ' The output is synchronous with the input, so rows leave in the same buffer they
                ' arrived in.
                .SynchronousInputID = ComponentMetaData.InputCollection(0).ID
                .ExclusionGroup = 1
            End With

            ComponentMetaData.UsesDispositions = True
            ComponentMetaData.ValidateExternalMetadata = True
        End Sub

        Private Sub CreateCustomProperties()
            CreateCustomProperty(ComponentMetaData, PROPERTY_NAME_DESTINATION_TABLE_NAME, String.Empty, "", "", True)

            CreateCustomProperty(ComponentMetaData, PROPERTY_NAME_COMMAND_TIMEOUT, String.Empty, 60, "", True)

            'External setting to NOT use an internal transaction
            CreateCustomProperty(ComponentMetaData, PROPERTY_NAME_TURN_OFF_INTERNAL_TRANSACTION, String.Empty, False, "", True)
        End Sub

        ''' <summary>
        ''' Checks run from cheap to costly: the input and output layout, then the connection
        ''' manager, then, once a connection is held, the mappings, the input columns and a schema
        ''' comparison that only warns. Any exception inside the Try is reported and turns into
        ''' VS_ISBROKEN.
        ''' </summary>
        Public Overrides Function Validate() As Wrapper.DTSValidationStatus
            'Check License
            Licensing.CheckLicense("IsDeleteBatchTransformEnabled")

            Try

                '--------------------------------------------------------------------------
                ' Make sure we only have one input and one output to the destination.
                '--------------------------------------------------------------------------
                If ComponentMetaData.InputCollection.Count <> 1 Then
                    Dim cancel As Boolean
                    ComponentMetaData.FireError(7, ComponentMetaData.Name, "Incorrect number of inputs", "", 0, cancel)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If

                If ComponentMetaData.OutputCollection.Count <> 1 Then
                    Dim cancel As Boolean
                    ComponentMetaData.FireError(8, ComponentMetaData.Name, "Incorrect number of outputs", "", 0, cancel)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If

                ' Uses the first runtime connection, which ProvideComponentProperties creates as
                ' the only one.
                If ComponentMetaData.RuntimeConnectionCollection(0).ConnectionManager Is Nothing Then
                    Dim cancel As Boolean
                    ComponentMetaData.FireError(7, "", "Please select a connection manager", "", 0, cancel)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If

                ' Without an acquired connection the mapping and schema checks below are skipped,
                ' and the component is reported valid.
                If _conn Is Nothing Then
                    Return DTSValidationStatus.VS_ISVALID
                End If

                ' An empty message from CheckMappingValidation means the table and the mappings
                ' are both set.
                Dim checkMessage As String = CheckMappingValidation()
                If (checkMessage.Length > 0) Then
                    Dim cancel As Boolean
                    ComponentMetaData.FireError(9, ComponentMetaData.Name, checkMessage, "", 0, cancel)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If


                ' Returning VS_NEEDSNEWMETADATA lets the designer call ReinitializeMetaData to
                ' rebuild the columns.
                If Not ComponentMetaData.AreInputColumnsValid Then
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If


                ' When external metadata validation is switched off, the schema comparison below
                ' is skipped.
                If Not ComponentMetaData.ValidateExternalMetadata Then
                    Return MyBase.Validate()
                End If


                'Check for Missing Columns or New ColumnsFrom Destination that is not on the data flow, give the user a warning to update the advanced editor.
                '-------------------------------------------------------------------------------------------------------------------------------------------
                Dim tableName As String = ComponentMetaData.CustomPropertyCollection(PROPERTY_NAME_DESTINATION_TABLE_NAME).Value.ToString()
                Dim newColumns As New List(Of String)
                Dim missingColumns As New List(Of String)
                Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)
                ' Each row of this schema table describes one destination column. Both comparisons
                ' below read its ColumnName field.
                Dim destinationSchemaTable = GetDestinationSchemaTable(tableName, "DestinationConnection", _conn)

                'Missing Columns
                For Each BufferCol As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                    ' Single quotes in a column name are doubled for the DataTable filter, so the
                    ' expression stays well formed. For example, O'Key becomes 'O''Key'.
                    If destinationSchemaTable.Select("ColumnName = '" & BufferCol.Name.Replace("'", "''") & "'").Count = 0 Then
                        missingColumns.Add(BufferCol.Name)
                    End If
                Next

                If missingColumns.Count > 0 Then
                    ComponentMetaData.FireWarning(9, ComponentMetaData.Name, String.Format("There are missing columns from the destination table '{0}'. These columns should be removed from the Delete Batch Transform metadata. The missing column(s) are '{1}'", tableName, String.Join(",", missingColumns.ToArray()).ToString()), "", 0)
                End If


                'New Columns
                Dim SchemaColumns As List(Of DataRow) = (From c In destinationSchemaTable Select c).ToList()

                ' A schema column counts as new when no external column matches it, ignoring case.
                ' Columns whose type GetDtsTypeFromDataRecord rejects with
                ' UnexpectedColumnTypeException are left out of the warning.
                For Each col As DataRow In SchemaColumns
                    Dim exists As Boolean = False
                    Dim Colname As String = col.Item("ColumnName").ToString()

                    For Each BufferCol As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                        If BufferCol.Name.ToLower() = Colname.ToLower() Then
                            exists = True
                            Exit For
                        End If
                    Next

                    If Not exists Then
                        Try
                            Dim datatype As DataType
                            Dim length, precision, scale, codePage As Integer
                            SharedMethods.GetDtsTypeFromDataRecord(col, True, datatype, length, precision, scale, codePage)

                            newColumns.Add(Colname)

                        Catch ex As UnexpectedColumnTypeException

                        End Try

                    End If
                Next


                If newColumns.Count > 0 Then
                    ComponentMetaData.FireWarning(9, ComponentMetaData.Name, String.Format("There are new columns from the destination table '{0}' that should to be added to the Delete Batch Transform. The new column(s) are '{1}'", tableName, String.Join(",", newColumns.ToArray()).ToString()), "", 0)
                End If


                ' Both column checks only warn, so validation still falls through to the base
                ' class.
                Return MyBase.Validate()
            Catch ex As Exception
                ' Failures from the schema lookup or the checks are reported with their message
                ' instead of escaping from Validate.
                ErrorSupport.FireErrorWithArgs(-1073548540, False, ex.Message)
                Return DTSValidationStatus.VS_ISBROKEN
            End Try
        End Function

        ''' <summary>
        ''' _Init is False while a buffer is processed and becomes True only after SendToDestination
        ''' returns. PostExecute therefore commits only if the last call finished, and if no buffer
        ''' ever arrives it stays False and nothing is committed.
        ''' </summary>
        Public Overrides Sub ProcessInput(inputID As Integer, buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)
            _Init = False

            ' The buffer goes to the context manager before the delete runs. The delete runs once
            ' for every buffer received.
            _contextManager.ProcessInput(buffer, ComponentMetaData.OutputCollection(0).ID)

            SendToDestination()

            _Init = True
        End Sub

        Public Overrides Sub PrimeOutput(outputs As Integer, outputIDs() As Integer, buffers() As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)
            MyBase.PrimeOutput(outputs, outputIDs, buffers)
            Exit Sub
        End Sub

        ''' <summary>
        ''' Brings the external metadata columns into line with the destination table. Columns with
        ''' changed types are rewritten, new table columns are added, and columns gone from the
        ''' table are removed after their input columns are detached. Nothing happens without a
        ''' connection or a table name.
        ''' </summary>
        Public Overrides Sub ReinitializeMetaData()

            If _conn Is Nothing Then
                Exit Sub
            End If

            Dim tableName As String = String.Empty
            Dim tableProperty = ComponentMetaData.CustomPropertyCollection(PROPERTY_NAME_DESTINATION_TABLE_NAME)
            If DoesPropertyHaveValue(tableProperty) Then
                tableName = tableProperty.Value.ToString()
            End If

            If String.IsNullOrEmpty(tableName) Then
                Exit Sub
            End If

            '-------------------------------------------------------------------------------------------------------------------------------------------
            Dim newColumns As New List(Of String)
            Dim missingColumns As New List(Of String)
            Dim destinationSchemaTable = GetDestinationSchemaTable(tableName, "DestinationConnection", _conn)
            Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)

            'New Columns
            Dim SchemaColumns As List(Of String) = (From c In destinationSchemaTable Select ColumnName = c.Item("ColumnName").ToString()).ToList()

            ' Matching ignores case, so a table column named Id and an external column named ID
            ' count as the same.
            For Each col As String In SchemaColumns
                Dim exists As Boolean = False

                For Each BufferCol As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                    If BufferCol.Name.ToLower() = col.ToLower() Then
                        exists = True
                        Exit For
                    End If
                Next

                If Not exists Then
                    newColumns.Add(col)
                End If

            Next

            'Missing Columns
            For Each BufferCol As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                ' The same quote doubling as in Validate keeps the filter valid for names
                ' containing apostrophes.
                Dim exists() As DataRow = destinationSchemaTable.Select("ColumnName = '" & BufferCol.Name.Replace("'", "''") & "'")
                If exists.Count = 0 Then
                    missingColumns.Add(BufferCol.Name)
                Else

                    Dim colChanged As Boolean = False
                    Dim datatype As DataType
                    Dim length, precision, scale, codePage As Integer
                    SharedMethods.GetDtsTypeFromDataRecord(exists(0), True, datatype, length, precision, scale, codePage)

                    ' A type mismatch always counts as a change. Length counts only for DT_STR and
                    ' DT_WSTR, code page only for DT_STR, and precision or scale only for
                    ' DT_NUMERIC and DT_DECIMAL. For example, a DT_I4 column whose reported length
                    ' differs is left as it is.
                    If BufferCol.DataType <> datatype Then
                        colChanged = True
                    End If

                    If BufferCol.Length <> length Then
                        If BufferCol.DataType = DataType.DT_WSTR OrElse BufferCol.DataType = DataType.DT_STR Then
                            colChanged = True
                        End If
                    End If

                    If BufferCol.DataType = DataType.DT_STR Then
                        If BufferCol.CodePage <> codePage Then
                            colChanged = True
                        End If
                    End If

                    'NUMERIC OR DECIMAL
                    If BufferCol.DataType = DataType.DT_NUMERIC OrElse BufferCol.DataType = DataType.DT_DECIMAL Then
                        If BufferCol.Precision <> precision OrElse BufferCol.Scale <> scale Then
                            colChanged = True
                        End If
                    End If

                    ' On any change all five attributes are copied from the schema row, so values
                    ' such as an old length or code page do not remain.
                    If colChanged = True Then
                        BufferCol.DataType = datatype
                        BufferCol.Length = length
                        BufferCol.Precision = precision
                        BufferCol.Scale = scale
                        BufferCol.CodePage = codePage
                    End If

                End If


            Next
            '----------------------------------------------------------------------------------------------------

            'Add new Column, remove missing column, provide warning
            If missingColumns.Count > 0 OrElse newColumns.Count > 0 Then

                'Add new Column
                If newColumns.Count > 0 Then

                    For Each Columnname As String In newColumns
                        Dim col() As DataRow = destinationSchemaTable.Select("ColumnName = '" & Columnname.Replace("'", "''") & "'")

                        If col.Count > 0 Then

                            Dim newColName As String = col(0).Item("ColumnName").ToString
                            Dim datatype As DataType
                            Dim length, precision, scale, codePage As Integer
                            ' New columns get the attributes GetDtsTypeFromDataRecord derives from
                            ' the schema row, the same mapping used above for changed columns.
                            SharedMethods.GetDtsTypeFromDataRecord(col(0), True, datatype, length, precision, scale, codePage)

                            Dim newBufferCol As IDTSExternalMetadataColumn100 = input.ExternalMetadataColumnCollection.New()
                            newBufferCol.Name = newColName
                            newBufferCol.DataType = datatype
                            newBufferCol.Length = length
                            newBufferCol.Precision = precision
                            newBufferCol.Scale = scale
                            newBufferCol.CodePage = codePage

                        End If

                    Next
                End If


                'Remove Missing Column
                If missingColumns.Count > 0 Then
                    ' The virtual input is needed to mark a detached input column as ignored.
                    Dim vInput As IDTSVirtualInput100 = input.GetVirtualInput()
                    For Each colName As String In missingColumns

                        ' Unlike the comparisons above, this lookup matches the exact name. That
                        ' name came from the external column itself when missingColumns was
                        ' filled.
                        Dim externalCol = (From c In input.ExternalMetadataColumnCollection.OfType(Of IDTSExternalMetadataColumn100)() Where c.Name = colName).FirstOrDefault()
                        If externalCol IsNot Nothing Then
                            Dim inputCol = FindInputColumnByExternalID(externalCol.ID)
                            If inputCol IsNot Nothing Then
                                ' The input column is unlinked and set to ignored before its
                                ' external column is removed, so no input column is left pointing
                                ' at a removed ID.
                                inputCol.ExternalMetadataColumnID = 0

                                Dim vCol = SetUsageType(input.ID, vInput, inputCol.LineageID, DTSUsageType.UT_IGNORED)
                            End If
                            input.ExternalMetadataColumnCollection.RemoveObjectByID(externalCol.ID)
                        End If

                    Next
                End If

            End If

            MyBase.ReinitializeMetaData()

        End Sub

        ''' <summary>
        ''' Runs the generated delete and then truncates the temp table, assigning the internal
        ''' transaction to both commands when that mode is active. deleteStatement names the step in
        ''' progress so the rethrown message says which one failed. It is still empty only while the
        ''' timeout property is being read.
        ''' </summary>
        Private Sub SendToDestination()

            Dim deleteStatement As String = String.Empty
            ' The statement is built outside the Try, so a failure here is neither wrapped nor
            ' followed by a rollback.
            Dim deleteSql As String = _tempTable.GetTempTableToLiveTableDeleteStatement(_tableToUpdate, _mappings, Nothing, "")
            ComponentFireInformation(0, ComponentMetaData.Name, String.Format("Delete Statement: {0}", deleteSql), "", 0, False)
            Try

                '--------------------------------------------------------------
                ' Grab the properties we need
                '--------------------------------------------------------------
                Dim commandTimeoutProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection(PROPERTY_NAME_COMMAND_TIMEOUT)
                Dim commandTimeout As Integer = 0

                If commandTimeoutProperty IsNot Nothing Then
                    ' A missing property or a Nothing value leaves the timeout at 0. Otherwise the
                    ' value is cast to Integer, and a cast failure lands in the Catch.
                    Select Case commandTimeoutProperty.Value IsNot Nothing
                        Case True
                            commandTimeout = CType(commandTimeoutProperty.Value, Integer)
                        Case Else
                            commandTimeout = 0
                    End Select
                End If

                '--------------------------------------------------------------------------
                ' Take the temp table and send it over to the live table via delete batch.
                ' This could very well include the merge statement.
                '--------------------------------------------------------------------------
                deleteStatement = ("Delete Statement")
                Dim deleteCommand As System.Data.Common.DbCommand = GetCommand(GetConnectionManager("DestinationConnection"), deleteSql, _conn, commandTimeout)
                ' The command gets the internal transaction only in internal mode. With an
                ' external transaction, or with the turn-off property set, no transaction is
                ' assigned here.
                If _usingExternalTransaction = False And Not _turnOffInternalTransaction Then
                    deleteCommand.Transaction = _adapterTransaction
                End If
                Dim rowsAffected As Integer = deleteCommand.ExecuteNonQuery()

                '-------------------------------------------------------------------------------
                ' If something failed in the merge it probably isn't smart to truncate
                ' our temp table so here ya go.
                '---------------------------------------------------------------------------------
                deleteStatement = ("Truncate Temp Delete")
                Dim tempTableName As String = _tempTable.GetTempTableName(_tableToUpdate)
                ' The truncate runs only after the delete succeeded. A failed delete jumps to the
                ' Catch and leaves the temp table's rows in place. The cast requires GetCommand to
                ' return a SqlCommand for this connection manager.
                Dim truncateCommand As SqlClient.SqlCommand = CType(GetCommand(GetConnectionManager("DestinationConnection"), String.Format("truncate table [{0}]", _tempTable.GetTableWithoutSchema(tempTableName)), _conn, commandTimeout), SqlClient.SqlCommand)
                If _usingExternalTransaction = False And Not _turnOffInternalTransaction Then
                    truncateCommand.Transaction = CType(_adapterTransaction, SqlClient.SqlTransaction)
                End If
                truncateCommand.ExecuteNonQuery()

            Catch ex As Exception

                ' A rollback is attempted only on the internal transaction. A rollback failure
                ' becomes a warning, so the original error is still rethrown below.
                If Not _usingExternalTransaction Then
                    If _adapterTransaction IsNot Nothing Then
                        Try
                            _adapterTransaction.Rollback()
                        Catch rollBackException As Exception
                            ErrorSupport.FireWarningWithArgs(-1073548540, False, {"Could not rollback the transaction. Error was: " & rollBackException.Message})
                        End Try
                    End If
                End If

                ' The message names the failed step. For example, a failing truncate gives "Failed
                ' running 'Truncate Temp Delete'" followed by the underlying message.
                If deleteStatement.Length > 0 Then
                    Throw New Exception("Failed running '" & deleteStatement & "'. Error message was '" & ex.Message & "'")
                Else
                    Throw New Exception("Failed during sending data to destination: " & ex.Message)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Information messages go out only in debug mode, which keeps normal runs quiet.
        ''' </summary>
        Friend Sub ComponentFireInformation(informationCode As Integer, subComponent As String, description As String, helpFile As String, helpContext As Integer, ByRef fireAgain As Boolean) Implements IExtendedPipelineComponent.ComponentFireInformation
            If _pipelineInfo Then
                ComponentMetaData.FireInformation(informationCode, subComponent, description, helpFile, helpContext, fireAgain)
            End If
        End Sub


        ''' <summary>
        ''' Commits only the internal transaction, and only when the last ProcessInput completed. A
        ''' commit failure is reported as an error without throwing, and the context manager is
        ''' disposed whichever mode was used.
        ''' </summary>
        Public Overrides Sub PostExecute()

            If Not _usingExternalTransaction Then
                If Not _turnOffInternalTransaction Then
                    If _Init Then

                        ComponentFireInformation(0, ComponentMetaData.Name, "Committing Transaction", "", 0, False)

                        Try
                            _adapterTransaction.Commit()
                        Catch ex As Exception
                            ErrorSupport.FireErrorWithArgs(-1073548540, False, {"Could not commit the transaction. Error was: " & ex.Message})
                        End Try
                    End If
                End If
            End If

            _contextManager.Dispose()
            MyBase.PostExecute()
        End Sub

        Private _Init As Boolean = False
        ''' <summary>
        ''' Maps each input column position to its buffer index, looked up by lineage ID. With no
        ''' input columns the array is empty.
        ''' </summary>
        Private Sub CreateBufferInfoArray()

            'Setup buffer information
            With ComponentMetaData.InputCollection(0)
                ReDim _bufferInformation(.InputColumnCollection.Count - 1)

                For x As Integer = 0 To .InputColumnCollection.Count - 1
                    Dim colInfo As New BasePipelineComponent.ColumnInfo
                    colInfo.BufferIndex = MyClass.BufferManager.FindColumnByLineageID(.Buffer, .InputColumnCollection(x).LineageID)
                    colInfo.Name = .InputColumnCollection(x).Name
                    _bufferInformation(x) = colInfo
                Next
            End With
        End Sub

        Public Overrides Sub PreExecute()

            ' A name ending in --DEBUG turns on information messages for this run, for example
            ' "Remove Rows--DEBUG".
            If ComponentMetaData.Name.EndsWith("--DEBUG") Then
                _pipelineInfo = True
            End If

            ' Buffer lookups must be built here, once the input's buffer exists, and before any
            ' ProcessInput.
            CreateBufferInfoArray()

            ' Mappings are read from metadata once and reused for every buffer.
            _mappings = CreateColumnMappingsFromMetadata()
            ComponentFireInformation(0, ComponentMetaData.Name, "Calling CreateOutputSchemaFromProperties", "", 0, False)

            Dim turnOffProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection(PROPERTY_NAME_TURN_OFF_INTERNAL_TRANSACTION)
            If turnOffProperty IsNot Nothing AndAlso turnOffProperty.Value IsNot Nothing Then
                _turnOffInternalTransaction = Convert.ToBoolean(turnOffProperty.Value)
            End If

            ' The table name is read once and then used by TempTableName, the temp table and every
            ' delete statement.
            _tableToUpdate = ComponentMetaData.CustomPropertyCollection(PROPERTY_NAME_DESTINATION_TABLE_NAME).Value.ToString()
            ' Needs the connection from AcquireConnections, which is why PreExecute must come
            ' after it.
            _tempTable = New TempTableHelper(_conn, GetConnectionManager("DestinationConnection"))

            ComponentFireInformation(0, ComponentMetaData.Name, "Calling CreateTempTable", "", 0, False)
            ' The temp table is created before any internal transaction begins, so its creation is
            ' not part of that transaction.
            _tempTable.CreateTempTable(_tableToUpdate, _mappings, Nothing)
            ' In internal mode the transaction is begun here and committed in PostExecute. With
            ' the turn-off property set, nothing is begun.
            If Not _usingExternalTransaction Then
                If Not _turnOffInternalTransaction Then
                    ComponentFireInformation(0, ComponentMetaData.Name, "Beginning Transaction", "", 0, False)
                    _adapterTransaction = _conn.BeginTransaction()
                End If
            Else
                Dim commandTimeoutProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection(PROPERTY_NAME_COMMAND_TIMEOUT)
                Dim commandTimeout As Integer = 0
                If commandTimeoutProperty IsNot Nothing AndAlso commandTimeoutProperty.Value IsNot Nothing Then
                    commandTimeout = CType(commandTimeoutProperty.Value, Integer)
                End If

                ' With an external transaction, SET XACT_ABORT ON makes SQL Server roll back the
                ' whole transaction when a statement raises a run-time error. This component
                ' attempts no rollback of its own in that mode.
                ComponentFireInformation(0, ComponentMetaData.Name, "Executing 'Set XACT_ABORT ON'", "", 0, False)
                Dim setCommand As Integer = GetCommand(GetConnectionManager("DestinationConnection"), "Set XACT_ABORT ON", _conn, commandTimeout).ExecuteNonQuery()

            End If

            ' Initialized last, after the temp table and any transaction exist, so the context
            ' manager is ready before the first ProcessInput.
            _contextManager.Initialize(Me, "DestinationColumn", Nothing, -1)

        End Sub


        ''' <summary>
        ''' This method will validate the column mappings against possible columns.
        ''' </summary>
        ''' <returns></returns>
        Private Function CheckMappingValidation() As String

            ' validate against the original properties.
            If Not DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection(PROPERTY_NAME_DESTINATION_TABLE_NAME)) Then
                ' The table check comes first, because the delete statement and the temp table
                ' both depend on a table name.
                Return "You must select a table from the 'Destination Table' drop down."
            End If
            ' Mappings are rebuilt from metadata on every call. A Nothing or empty list is
            ' reported as an error.
            Dim checkMappings As List(Of ColumnMapping) = CreateColumnMappingsFromMetadata()
            If checkMappings Is Nothing OrElse checkMappings.Count = 0 Then
                Return "The column mappings where not saved. You must map columns in the UI for Delete Batch to run."
            End If


            ' Validate treats this empty result, tested by length, as passing.
            Return String.Empty
        End Function

    End Class
End Namespace
