' Deletes rows from a chosen destination table that match the rows flowing through a data flow
' transform, while passing those rows on unchanged through a synchronous output. At design time
' the component keeps exactly one input, one output and one runtime connection named
' "DestinationConnection", and it compares the input's external metadata columns with the
' destination table's schema. At run time, AcquireConnections stores the connection and records
' whether the package supplied a transaction. PreExecute then reads the custom properties, builds
' the column mappings, creates a temp table through mTempTableHelper, and either sets XACT_ABORT
' or begins its own transaction. Each ProcessInput call hands the buffer to mBulkWriter and runs
' the temp-to-live delete followed by a temp table truncate, and PostExecute commits the internal
' transaction. The calls must come in that order, because mConn, mTempTableHelper and mTrans are
' each assigned by an earlier step.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
Imports System.Data.Common
Imports System.Data.SqlClient
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities


Namespace DeleteBatch
    ''' <summary>
    ''' PerformUpgrade reads CurrentVersion back from this attribute by reflection, so raising it
    ''' makes any metadata saved under a lower version go through the upgrade path once.
    ''' </summary>
    <DtsPipelineComponent( _
         DisplayName:="TF Delete Batch Transform" _
       , Description:="The delete batch destination will take data from the source pipeline and perform a batch delete against the destination." _
       , UITypeName:="ZENMEFEN.TaskFactory.DeleteBatch.UI.DeleteBatchUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39" _
       , IconResource:="ZENMEFEN.TaskFactory.DeleteBatch.ico" _
       , CurrentVersion:=4 _
       , ComponentType:=ComponentType.Transform _
    )> Public Class DeleteBatchTransform
        Inherits BasePipelineComponent
        Implements IExtendedPipelineComponent

        ''' <summary>
        ''' Set in AcquireConnections and reset to Nothing in ReleaseConnections. Validate and
        ''' ReinitializeMetaData skip all schema work while it is Nothing, and PreExecute needs it
        ''' to create the temp table and to begin a transaction.
        ''' </summary>
        Private mConn As DbConnection = Nothing
        ''' <summary>
        ''' Returns mTrans, which is non-null only when PreExecute began an internal transaction,
        ''' that is, when the package supplied no transaction and TURN_OFF_INTERNAL_TRANSACTION is
        ''' False.
        ''' </summary>
        Public ReadOnly Property Transaction() As DbTransaction Implements IExtendedPipelineComponent.Transaction
            Get
                Return mTrans
            End Get
        End Property
        Private mTrans As DbTransaction = Nothing
        ''' <summary>
        ''' True once AcquireConnections has received a non-null transaction object. It decides
        ''' whether PreExecute sets XACT_ABORT or begins its own transaction, and whether failures
        ''' roll back mTrans.
        ''' </summary>
        Public ReadOnly Property UsingExternalTransaction() As Boolean Implements IExtendedPipelineComponent.UsingExternalTransaction
            Get
                Return mIsPackageUsingTransaction
            End Get
        End Property
        Public ReadOnly Property Connection() As DbConnection Implements IExtendedPipelineComponent.Connection
            Get
                Return mConn
            End Get
        End Property
        ''' <summary>
        ''' Built in PreExecute from the input metadata. The same list drives both the temp table's
        ''' creation and the delete statement, so the two stay in step.
        ''' </summary>
        Private mColumnMappings As List(Of ColumnMapping) = Nothing
        ''' <summary>
        ''' One entry per input column, holding that column's buffer index and name, filled by
        ''' CreateColumnInfosArray in input column order.
        ''' </summary>
        Private columnInfos() As ColumnInfo
        Private mSelectedTableName As String = String.Empty
        ''' <summary>
        ''' Created along with the component, initialized in PreExecute, run once per buffer in
        ''' ProcessInput and disposed in PostExecute.
        ''' </summary>
        Private mBulkWriter As New SqlPipelineBufferBulkCopyReader()
        Private mTempTableHelper As TempTableHelper
        Private mDebugMode As Boolean = False
        ''' <summary>
        ''' Reset to False at the start of each ProcessInput and set True only after that buffer's
        ''' delete and truncate both succeed. PostExecute therefore commits only if the most recent
        ''' buffer completed.
        ''' </summary>
        Private mBulkCopySuccessful As Boolean = False
        Private mIsPackageUsingTransaction As Boolean = False
        ''' <summary>
        ''' Loaded from TURN_OFF_INTERNAL_TRANSACTION in PreExecute. When it is True and the package
        ''' has no transaction, no transaction is begun and mTrans stays Nothing.
        ''' </summary>
        Private mTurnOffInternalTransaction As Boolean = False
        ''' <summary>
        ''' Needs PreExecute to have run first, because mTempTableHelper is assigned there. The
        ''' helper's temp name is stripped of its schema and bracketed, so a bare name X comes back
        ''' as "[X]".
        ''' </summary>
        Public ReadOnly Property TempTableName() As String Implements IExtendedPipelineComponent.TempTableName
            Get
                Dim tempTable As String = mTempTableHelper.GetTempTableName(mSelectedTableName)
                Return String.Format("[{0}]", mTempTableHelper.GetTableWithoutSchema(tempTable))
            End Get
        End Property
        ''' <summary>
        ''' Exposes the base class's shared type helpers through the interface, so code holding only
        ''' an IExtendedPipelineComponent can map buffer types.
        ''' </summary>
        Friend Function BufferTypeToDataRecordType(ByVal type As DataType) As System.Type Implements IExtendedPipelineComponent.BufferTypeToDataRecordType
            Return PipelineComponent.BufferTypeToDataRecordType(type)
        End Function
        Friend Function ConvertBufferDataTypeToFitManaged(ByVal dt As DataType, ByRef isLong As Boolean) As DataType Implements IExtendedPipelineComponent.ConvertBufferDataTypeToFitManaged
            Return PipelineComponent.ConvertBufferDataTypeToFitManaged(dt, isLong)
        End Function

#Region "Design Time Methods"
        ''' <summary>
        ''' Attaching a path needs no metadata change, because the input and its columns are
        ''' maintained by ProvideComponentProperties and ReinitializeMetaData.
        ''' </summary>
        Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)

        End Sub
        ''' <summary>
        ''' Removing the input is refused. The error is fired to the designer and then the same
        ''' HRESULT is thrown, so the single input from ProvideComponentProperties always survives.
        ''' </summary>
        Public Overrides Sub DeleteInput(ByVal inputID As Integer)
            Dim cancel As Boolean
            MyBase.ErrorSupport.FireError(-1071611888, cancel)
            Throw New PipelineComponentHResultException(-1071611888)
        End Sub
        ''' <summary>
        ''' Refused the same way as DeleteInput, which keeps the single synchronous output.
        ''' </summary>
        Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
            Dim cancel As Boolean
            MyBase.ErrorSupport.FireError(-1071611887, cancel)
            Throw New PipelineComponentHResultException(-1071611887)
        End Sub
        ''' <summary>
        ''' Adding an input is refused, because Validate accepts exactly one input.
        ''' </summary>
        Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As IDTSInput100
            Dim cancel As Boolean
            MyBase.ErrorSupport.FireError(-1071611890, cancel)
            Throw New PipelineComponentHResultException(-1071611890)
        End Function
        ''' <summary>
        ''' Adding an output is refused, because Validate accepts exactly one output.
        ''' </summary>
        Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputID As Integer) As IDTSOutput100
            Dim cancel As Boolean
            MyBase.ErrorSupport.FireError(-1071611889, cancel)
            Throw New PipelineComponentHResultException(-1071611889)
        End Function
        ''' <summary>
        ''' A non-null transaction means the package is running in a distributed transaction. The
        ''' flag set here later switches PreExecute from beginning its own transaction to only
        ''' setting XACT_ABORT.
        ''' </summary>
        Public Overrides Sub AcquireConnections(ByVal transaction As Object)
            If transaction Is Nothing = False Then
                mIsPackageUsingTransaction = True
            End If
            mConn = GetConnection(transaction, "DestinationConnection", True)
        End Sub
        Public Overrides Sub ReleaseConnections()
            If Not (mConn Is Nothing) Then
                Dim runConn As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection("DestinationConnection")

                If Not (TypeOf mConn Is DbConnection) Then
                    runConn.ConnectionManager.ReleaseConnection(mConn)
                Else
                    mConn.Close()
                End If
            End If
            ' Clearing the field makes Validate return early and ReinitializeMetaData do nothing
            ' until connections are acquired again.
            mConn = Nothing
        End Sub
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            ' Reads the version from the class attribute rather than a literal, so this method and
            ' the attribute cannot drift apart.
            Dim currentVersion = DirectCast(Attribute.GetCustomAttribute(Me.GetType(), GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute).CurrentVersion

            ' Metadata saved under any version below the current one receives COMMAND_TIMEOUT
            ' (default 60) and TURN_OFF_INTERNAL_TRANSACTION (default False), which are the same
            ' properties that CreateCustomProperties makes for new components.
            If ComponentMetaData.Version < currentVersion Then
                SharedMethods.CreateCustomProperty(ComponentMetaData, "COMMAND_TIMEOUT", String.Empty, 60, "", True)
                SharedMethods.CreateCustomProperty(ComponentMetaData, "TURN_OFF_INTERNAL_TRANSACTION", String.Empty, False, "", True)

                ' Only metadata from version 3 or lower also has its mappings moved out of the
                ' COLUMN_MAPPINGS property into column properties. Metadata at version 2 or 3
                ' therefore gets both steps.
                If ComponentMetaData.Version <= 3 Then
                    Me.UpdateColumnMappingsToColumnProperties("COLUMN_MAPPINGS")
                End If
            End If

            ' The version is stamped whether or not an upgrade ran, so calling this again on the
            ' same metadata only rewrites the same number.
            ComponentMetaData.Version = currentVersion
        End Sub
        Public Overrides Sub ProvideComponentProperties()
            ' Starts from an empty component so a reset always yields exactly one input, one
            ' output, three custom properties and one connection.
            RemoveAllInputsOutputsAndCustomProperties()
            ComponentMetaData.Name = "TF Delete Batch Transform"
            ComponentMetaData.Description = "The Delete Batch transform takes input data and runs batch deletes against the selected table."
            ComponentMetaData.ContactInfo = "support@taskvendor.example;http://www.taskvendor.example"

            CreateCustomProperties()
            ' The connection is named "DestinationConnection", the name every other method uses to
            ' look it up, and Validate reads it as index 0.
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
            Dim runtimeConnection As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.New()
            runtimeConnection.Name = "DestinationConnection"
            runtimeConnection.Description = "Connection for the destination"


            SetComponentVersion()

            Dim input As IDTSInput100 = ComponentMetaData.InputCollection.New()
            input.Name = "Input"
            ' Marking side effects keeps the component in the data flow even when nothing consumes
            ' its output, since the deletes are its real work.
            input.HasSideEffects = True
            ' The external metadata columns stand for the destination table's columns, and
            ' Validate and ReinitializeMetaData reconcile them against the live schema.
            input.ExternalMetadataColumnCollection.IsUsed = True
            input.ErrorOrTruncationOperation = "Error or Truncation"
            ' Any row error or truncation on the input fails the whole component instead of
            ' redirecting the row.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.New()
            output.Name = "Output"
            output.IsErrorOut = False
            ' Binding the output to the input's ID makes it synchronous, so rows pass through in
            ' the same buffer that ProcessInput receives.
            output.SynchronousInputID = ComponentMetaData.InputCollection(0).ID
            output.ExclusionGroup = 1

            ' Turns on per-input error dispositions such as the RD_FailComponent set above.
            ComponentMetaData.UsesDispositions = True
            ComponentMetaData.ValidateExternalMetadata = True
        End Sub
        ''' <summary>
        ''' Creates the three properties every new component needs. PerformUpgrade adds the last two
        ''' to older metadata with the same defaults.
        ''' </summary>
        Private Sub CreateCustomProperties()
            ' destination table name that we are sent data to
            SharedMethods.CreateCustomProperty(ComponentMetaData, "DESTINATION_TABLE_NAME", String.Empty, "", "", True)
            ' time until operations die on the table
            SharedMethods.CreateCustomProperty(ComponentMetaData, "COMMAND_TIMEOUT", String.Empty, 60, "", True)
            ' stops the component from running in a transaction-scope
            SharedMethods.CreateCustomProperty(ComponentMetaData, "TURN_OFF_INTERNAL_TRANSACTION", String.Empty, False, "", True)

        End Sub
        ''' <summary>
        ''' Checks run from cheap to costly: input and output counts, then the connection manager,
        ''' then settings, then the schema comparison. A schema mismatch only raises warnings, so a
        ''' table that drifted still validates.
        ''' </summary>
        Public Overrides Function Validate() As DTSValidationStatus
            'first check license
            Licensing.CheckLicense("IsDeleteBatchTransformEnabled")

            Try
                ' Exactly one input is required, matching what ProvideComponentProperties creates
                ' and the insert and delete overrides enforce.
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

                ' Index 0 is the "DestinationConnection" entry created in
                ' ProvideComponentProperties.
                If ComponentMetaData.RuntimeConnectionCollection(0).ConnectionManager Is Nothing Then
                    ComponentMetaData.FireError(7, "", "Please select a connection manager", "", 0, False)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If

                ' Don't check schema if connection is not there.
                If (mConn Is Nothing) Then
                    Return DTSValidationStatus.VS_ISVALID
                End If

                ' check any component settings
                Dim customErrors As String = ValidateDesignTimeSettings()
                ' Any non-empty message from ValidateDesignTimeSettings, such as a missing table
                ' or no saved mappings, marks the component broken.
                If (customErrors.Length > 0) Then
                    Dim cancel As Boolean
                    ComponentMetaData.FireError(9, ComponentMetaData.Name, customErrors, "", 0, cancel)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If

                ' Don't try and validate external metadata unless connections exist and
                ' are valid.  This can happen if HasExternalMetaDataChanged is called
                ' before Connections have been validated, which can occur after Acquire
                If (ComponentMetaData.AreInputColumnsValid = False) Then
                    ' Asks the designer to call ReinitializeMetaData, which rebuilds the input
                    ' against the destination schema.
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If

                ' Don't validate again at runtime unless desired
                If (ComponentMetaData.ValidateExternalMetadata = False) Then
                    Return MyBase.Validate()
                End If
                'get destination table
                Dim destinationTable As String = ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME").Value.ToString()

                Dim newColumnNames As New List(Of String)
                Dim missingColumnNames As New List(Of String)
                Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)
                'Get schema of destination table
                Dim outputMetadataTable As DataTable = GetDestinationSchemaTable(destinationTable, "DestinationConnection", mConn)


                'This loops checks for columns missing from the destination. These are bad. This column really should be deleted 
                'from the input. The error for it is not a validation error instead it is just a warning
                For Each column As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                    ' Single quotes are doubled for the DataTable filter syntax, so a column named
                    ' O'Brien becomes the filter ColumnName = 'O''Brien'.
                    Dim selection() As DataRow = outputMetadataTable.Select("ColumnName = '" & column.Name.Replace("'", "''") & "'")
                    If selection.Count = 0 Then
                        missingColumnNames.Add(column.Name)
                    End If
                Next

                ' Metadata columns that no longer exist in the destination only produce a warning.
                ' ReinitializeMetaData is what actually removes them.
                If missingColumnNames.Count > 0 Then
                    ComponentMetaData.FireWarning(9, ComponentMetaData.Name, String.Format("There are missing columns from the destination table '{0}'. These columns should be removed from the Delete Batch Transform metadata. The missing column(s) are '{1}'", destinationTable, String.Join(",", missingColumnNames.ToArray())), "", 0)
                End If

                ' Flattens the schema rows into a list of destination column names for the reverse
                ' check below.
                Dim outputColumnNames As List(Of String) = (From a In outputMetadataTable Select colName = a("ColumnName").ToString).ToList()

                'This loop checks for any columns in the destination that are missing from the input. This means that we must add those columns if we wish to run this
                For Each columnName In outputColumnNames
                    Dim columnFoundMatch As Boolean = False
                    For Each column As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                        ' The match ignores case, so a destination column "CustomerID" counts as
                        ' present when the metadata column is "customerid".
                        If column.Name.ToLower = columnName.ToLower Then
                            columnFoundMatch = True
                            Exit For
                        End If
                    Next
                    If columnFoundMatch = False Then
                        newColumnNames.Add(columnName)
                    End If
                Next
                ' Destination columns missing from the metadata also only warn.
                ' ReinitializeMetaData adds them as new external columns.
                If newColumnNames.Count > 0 Then
                    ComponentMetaData.FireWarning(9, ComponentMetaData.Name, String.Format("There are new columns from the destination table '{0}' that should to be added to the Delete Batch Transform. The new column(s) are '{1}'", destinationTable, String.Join(",", newColumnNames.ToArray())), "", 0)
                End If
                Return MyBase.Validate()
            Catch ex As Exception
                ' Any exception during validation, including schema read failures, is raised as
                ' an error and reports the component as broken.
                ErrorSupport.FireErrorWithArgs(-1073548540, False, ex.Message)
                Return DTSValidationStatus.VS_ISBROKEN
            End Try
        End Function
#End Region

#Region "Runtime Methods"
        ''' <summary>
        ''' Runs once per buffer. Each buffer gets its own load, delete and truncate, all inside the
        ''' single transaction begun in PreExecute when one is used.
        ''' </summary>
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)

            Try
                ' The flag is reset first so that a failure anywhere in this buffer leaves it
                ' False and PostExecute will not commit.
                mBulkCopySuccessful = False

                ' The output ID is passed so the bulk writer can relate the buffer to the
                ' synchronous output.
                mBulkWriter.Run(buffer, ComponentMetaData.OutputCollection(0).ID)

                SendDataToDestination()
                mBulkCopySuccessful = True
            Finally
                ' Sits in Finally so that the temp table is cleaned up on the last buffer even
                ' when this buffer failed. mTrans is Nothing here when no internal transaction was
                ' begun.
                If buffer.EndOfRowset Then
                    mTempTableHelper.CleanupTempTable(mSelectedTableName, mTrans)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Nothing is primed beyond the base call, because the synchronous output reuses the input
        ''' buffer.
        ''' </summary>
        Public Overrides Sub PrimeOutput(ByVal outputs As Integer, ByVal outputIDs() As Integer, ByVal buffers() As PipelineBuffer)
            ' Don't need to call BulkWriter.AddOutput() because there is no output buffer
            MyBase.PrimeOutput(outputs, outputIDs, buffers)
        End Sub
        Public Overrides Sub ReinitializeMetaData()
            'this component manipualltes the pipeline lineage IDs which is not allowed to be done off the runtime threads.
            'so the reinitilaize metadata must execute a refresh of the metadata AND delete columns from the input pipeline.

            'This portion attempts to find all INPUT columns that do not match the Metadata from the input. These should be removed.

            'Get schema of destination table


            'Remove extra columns before attempting to add new extra columns
            If mConn Is Nothing = False Then
                Dim selectedTableName As String = String.Empty
                Dim customProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
                ' A property without a value leaves the table name empty, which skips the refresh.
                If Me.DoesPropertyHaveValue(customProperty) Then
                    selectedTableName = customProperty.Value.ToString()
                End If
                If String.IsNullOrEmpty(selectedTableName) = False Then
                    Dim newColumnNames As New List(Of String)
                    Dim missingColumnNames As New List(Of String)
                    Dim outputMetadataTable As DataTable = GetDestinationSchemaTable(selectedTableName, "DestinationConnection", mConn)
                    Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)
                    'Next get all columns that exist on the destination but are not on the input
                    'Get all columns in text
                    Dim outputColumnNames As List(Of String) = (From a In outputMetadataTable Select colName = a("ColumnName").ToString).ToList()
                    'Check to make sure each column exists in output
                    For Each columnName In outputColumnNames
                        Dim columnFoundMatch As Boolean = False
                        For Each column As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                            If column.Name.ToLower = columnName.ToLower Then
                                columnFoundMatch = True
                                Exit For
                            End If
                        Next
                        If columnFoundMatch = False Then
                            newColumnNames.Add(columnName)
                        End If
                    Next


                    'find all matching so that we can update the data types of any columns whose types have changed
                    For Each inputColumn As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                        ' Each metadata column is looked up in the schema. A column with no match
                        ' is queued for removal, and a matched column is checked for type drift.
                        Dim selection() As DataRow = outputMetadataTable.Select("ColumnName = '" & inputColumn.Name.Replace("'", "''") & "'")
                        If selection.Count = 0 Then
                            missingColumnNames.Add(inputColumn.Name)
                        Else
                            Dim hasChanges As Boolean = False
                            Dim columnDataType As DataType
                            Dim length As Integer
                            Dim precision As Integer
                            Dim scale As Integer
                            Dim codePage As Integer
                            SharedMethods.GetDtsTypeFromDataRecord(selection(0), True, columnDataType, length, precision, scale, codePage)

                            ' A data type mismatch always counts as a change. Length counts only
                            ' for DT_NTEXT or DT_TEXT inputs, code page only for DT_TEXT, and
                            ' precision and scale only for numeric or decimal. For example, a
                            ' DT_WSTR column of length 50 against a destination length of 100 with
                            ' the same type is not flagged and keeps length 50.
                            If inputColumn.DataType <> columnDataType Then
                                hasChanges = True
                            End If
                            If inputColumn.Length <> length Then
                                If inputColumn.DataType = DataType.DT_NTEXT OrElse inputColumn.DataType = DataType.DT_TEXT Then
                                    hasChanges = True
                                End If
                            End If

                            If inputColumn.DataType = DataType.DT_TEXT Then
                                If inputColumn.CodePage <> codePage Then
                                    hasChanges = True
                                End If
                            End If

                            If inputColumn.DataType = DataType.DT_NUMERIC OrElse inputColumn.DataType = DataType.DT_DECIMAL Then
                                If inputColumn.Precision <> precision OrElse inputColumn.Scale <> scale Then
                                    hasChanges = True
                                End If
                            End If

                            ' Once any rule flags a change, all five attributes are copied from
                            ' the destination together, so type, length, precision, scale and code
                            ' page stay consistent.
                            If hasChanges = True Then
                                inputColumn.DataType = columnDataType
                                inputColumn.Length = length
                                inputColumn.Precision = precision
                                inputColumn.Scale = scale
                                inputColumn.CodePage = codePage
                            End If

                        End If
                    Next

                    'First Resolve missing columns. This current run of reinit just forwards those columns to the output
                    If newColumnNames.Count > 0 OrElse missingColumnNames.Count > 0 Then
                        If newColumnNames.Count > 0 Then
                            For Each columnName As String In newColumnNames
                                ' The name came from this same schema table, so the lookup
                                ' normally finds its row. Taking the name from the row keeps the
                                ' destination's exact spelling.
                                Dim selection() As DataRow = outputMetadataTable.Select("ColumnName = '" & columnName.Replace("'", "''") & "'")
                                If selection.Count > 0 Then
                                    'Add the new column(s) to the input metadata
                                    Dim inputColumnName As String = selection(0)("ColumnName").ToString
                                    Dim columnDataType As DataType
                                    Dim length As Integer
                                    Dim precision As Integer
                                    Dim scale As Integer
                                    Dim codePage As Integer
                                    SharedMethods.GetDtsTypeFromDataRecord(selection(0), True, columnDataType, length, precision, scale, codePage)

                                    ' Only an external metadata column is created here. No input
                                    ' column is mapped to it, so the user still has to map it.
                                    Dim newInputColumn As IDTSExternalMetadataColumn100 = input.ExternalMetadataColumnCollection.New()
                                    newInputColumn.Name = inputColumnName
                                    newInputColumn.DataType = columnDataType
                                    newInputColumn.Length = length
                                    newInputColumn.Precision = precision
                                    newInputColumn.Scale = scale
                                    newInputColumn.CodePage = codePage

                                End If
                            Next
                        End If

                        'Now propogate any columns that were deleted on the destination
                        If missingColumnNames.Count > 0 Then
                            ' The virtual input is needed by SetUsageType to change how the
                            ' upstream column is used.
                            Dim virtualInput As IDTSVirtualInput100 = input.GetVirtualInput()
                            For Each columnName As String In missingColumnNames
                                ' This lookup matches names exactly, unlike the case-insensitive
                                ' checks above.
                                Dim inputMetadataColumn As IDTSExternalMetadataColumn100 = (From col In input.ExternalMetadataColumnCollection.OfType(Of IDTSExternalMetadataColumn100)() Where col.Name = columnName).FirstOrDefault()
                                If inputMetadataColumn Is Nothing = False Then
                                    Dim inputColumn As IDTSInputColumn100 = Me.FindInputColumnByExternalID(inputMetadataColumn.ID)
                                    If inputColumn Is Nothing = False Then
                                        ' Unlinking the input column from the external column
                                        ' first, then marking it ignored, means the external
                                        ' column can be removed without leaving a dangling
                                        ' reference.
                                        inputColumn.ExternalMetadataColumnID = 0
                                        SetUsageType(input.ID, virtualInput, inputColumn.LineageID, DTSUsageType.UT_IGNORED)
                                    End If
                                    input.ExternalMetadataColumnCollection.RemoveObjectByID(inputMetadataColumn.ID)
                                End If
                            Next
                        End If
                    End If
                    ' Runs only when a connection and a table name are present, after the input's
                    ' external metadata has been brought in line with the schema.
                    MyBase.ReinitializeMetaData()
                End If
            End If
        End Sub
        'This method applies the changes to the destination database using a temporary table.
        '1. Clear Temp Table
        '2. Bulk Load Data to Temp Table
        '3. RUN Delete against dest table
        '4. Clear Temp Table
        Private Sub SendDataToDestination()
            ' Set before each step so the rethrown message names the step that failed. If the
            ' failure comes before the first step, the generic message is used.
            Dim failedStep As String = String.Empty
            ' The delete joins the live table to the temp table using mColumnMappings, the same
            ' mappings used when PreExecute created the temp table.
            Dim deleteStatement As String = mTempTableHelper.GetTempTableToLiveTableDeleteStatement(mSelectedTableName, mColumnMappings, Nothing)
            ' Shown only in debug mode, through ComponentFireInformation.
            ComponentFireInformation(0, ComponentMetaData.Name, String.Format("Delete Statement: {0}", deleteStatement), "", 0, False)
            Try
                Dim commandTimeoutProperty As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("COMMAND_TIMEOUT")
                ' Stays 0 when the property is missing or has no value, for example on metadata
                ' created before the property existed.
                Dim commandTimeout As Integer = 0
                If commandTimeoutProperty Is Nothing = False AndAlso commandTimeoutProperty.Value Is Nothing = False Then
                    commandTimeout = CType(commandTimeoutProperty.Value, Integer)
                End If

                failedStep = "Delete Statement"
                Dim insertToDestinationTableCmd As DbCommand = SharedMethods.GetCommand(MyBase.GetConnectionManager("DestinationConnection"), deleteStatement, mConn, commandTimeout)
                ' Commands are attached to mTrans only for the internal transaction. With a
                ' package transaction or the internal one turned off, they run on the connection
                ' as it is.
                If mIsPackageUsingTransaction = False And mTurnOffInternalTransaction = False Then
                    insertToDestinationTableCmd.Transaction = mTrans
                End If
                insertToDestinationTableCmd.ExecuteNonQuery()

                failedStep = "Truncate Temp Delete"
                Dim tempTableName As String = mTempTableHelper.GetTempTableName(mSelectedTableName)
                ' Emptying the temp table after the delete means the next buffer's rows are not
                ' matched again.
                Dim clearTempCommand As SqlCommand = SharedMethods.GetCommand(MyBase.GetConnectionManager("DestinationConnection"), String.Format("truncate table [{0}]", mTempTableHelper.GetTableWithoutSchema(tempTableName)), mConn, commandTimeout)
                If mIsPackageUsingTransaction = False And mTurnOffInternalTransaction = False Then
                    clearTempCommand.Transaction = mTrans
                End If
                clearTempCommand.ExecuteNonQuery()
            Catch ex As Exception
                ' Only the component's own transaction is rolled back. A package transaction is
                ' left for the package to resolve, and the exception is always rethrown.
                If mIsPackageUsingTransaction = False AndAlso mTrans Is Nothing = False Then
                    mTrans.Rollback()
                End If
                If failedStep.Length > 0 Then
                    Throw New Exception(String.Format("Failed running '{0}'. Error message was '{1}'", failedStep, ex.Message))
                Else
                    Throw New Exception(String.Format("Failed during sending data to destination: {0}", ex.Message))
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Messages are forwarded only when mDebugMode is set, which PreExecute does when the
        ''' component name ends in "--DEBUG", for example "Remove Orders--DEBUG".
        ''' </summary>
        Friend Sub ComponentFireInformation(ByVal informationCode As Integer _
                                            , ByVal subComponent As String _
                                            , ByVal description As String _
                                            , ByVal helpFile As String _
                                            , ByVal helpContext As Integer _
                                            , ByRef fireAgain As Boolean) Implements IExtendedPipelineComponent.ComponentFireInformation
            If mDebugMode Then
                ComponentMetaData.FireInformation(informationCode, subComponent, description, helpFile, helpContext, fireAgain)
            End If
        End Sub

        Public Overrides Sub PostExecute()
            ' Commits only the internal transaction, and only when the last ProcessInput set
            ' mBulkCopySuccessful. After a rollback in SendDataToDestination, the flag is still
            ' False at this point.
            If mIsPackageUsingTransaction = False AndAlso mTurnOffInternalTransaction = False AndAlso mBulkCopySuccessful Then
                ComponentFireInformation(0, ComponentMetaData.Name, "Committing Transaction", "", 0, False)
                mTrans.Commit()
            End If
            ' Disposed on every path through this method, whether or not a commit happened.
            mBulkWriter.Dispose()
            MyBase.PostExecute()
        End Sub
        Public Overrides Sub PreExecute()
            ' Debug mode has to be set first so the later progress messages in this method are
            ' shown.
            If ComponentMetaData.Name.EndsWith("--DEBUG") Then mDebugMode = True

            ' Buffer indexes are resolved once here rather than per row.
            CreateColumnInfosArray()

            mColumnMappings = CreateColumnMappingsFromMetadata()

            ComponentFireInformation(0, ComponentMetaData.Name, "Calling CreateOutputSchemaFromProperties", "", 0, False)

            ' A missing or empty property leaves mTurnOffInternalTransaction at its False default,
            ' so an internal transaction is used.
            Dim turnOffInternalTransactionProperty As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("TURN_OFF_INTERNAL_TRANSACTION")
            If turnOffInternalTransactionProperty Is Nothing = False AndAlso turnOffInternalTransactionProperty.Value Is Nothing = False Then
                mTurnOffInternalTransaction = Convert.ToBoolean(turnOffInternalTransactionProperty.Value)
            End If

            Dim selectedTableNameProperty As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
            ' Unlike the other properties, this value is read without a null check, so a table
            ' must already be selected. Validate enforces that.
            mSelectedTableName = selectedTableNameProperty.Value.ToString()

            ' The helper is built from mConn, so AcquireConnections must already have run. Every
            ' later temp table operation in this run goes through this instance.
            mTempTableHelper = New TempTableHelper(mConn, MyBase.GetConnectionManager("DestinationConnection"))

            ComponentFireInformation(0, ComponentMetaData.Name, "Calling CreateTempTable", "", 0, False)

            ' The temp table is created before any transaction is begun.
            mTempTableHelper.CreateTempTable(mSelectedTableName, mColumnMappings, Nothing)

            ' Inside a package transaction, XACT_ABORT ON makes SQL Server roll back the whole
            ' transaction on a run-time error, because this component will not roll back itself.
            If mIsPackageUsingTransaction Then
                Dim commandTimeoutProperty As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("COMMAND_TIMEOUT")
                Dim commandTimeout As Integer = 0
                If commandTimeoutProperty Is Nothing = False AndAlso commandTimeoutProperty.Value Is Nothing = False Then
                    commandTimeout = CType(commandTimeoutProperty.Value, Integer)
                End If

                ComponentFireInformation(0, ComponentMetaData.Name, "Executing 'Set XACT_ABORT ON'", "", 0, False)
                Dim setXactAbortOnCmd As DbCommand = SharedMethods.GetCommand(MyBase.GetConnectionManager("DestinationConnection"), "Set XACT_ABORT ON", mConn, commandTimeout)
                setXactAbortOnCmd.ExecuteNonQuery()
            Else

                If mTurnOffInternalTransaction = False Then
                    ComponentFireInformation(0, ComponentMetaData.Name, "Beginning Transaction", "", 0, False)
                    ' The transaction is begun on mConn. SendDataToDestination enlists its
                    ' commands in it, and PostExecute commits it.
                    mTrans = mConn.BeginTransaction()
                End If

            End If
            'Initialization should be based on IDs for columns
            'Pass in -1 as the output id. This component, there is no output Buffer, it sends data directly to the destination
            mBulkWriter.Initialize(Me, "DestinationColumn", Nothing, -1)
        End Sub
        Private Sub CreateColumnInfosArray()
            Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)
            ' Sized to the input column count. With zero columns, the upper bound -1 yields an
            ' empty array and the loop does not run.
            ReDim columnInfos(input.InputColumnCollection.Count - 1)
            For i As Integer = 0 To input.InputColumnCollection.Count - 1
                Dim info As New ColumnInfo
                ' Resolves each column's position in the input buffer by its lineage ID.
                info.BufferIndex = BufferManager.FindColumnByLineageID(input.Buffer, input.InputColumnCollection(i).LineageID)
                info.Name = input.InputColumnCollection(i).Name
                columnInfos(i) = info
            Next
        End Sub
        ''' <summary>
        ''' Returns the first problem found as a user-facing message, or an empty string when the
        ''' settings are usable. Validate treats any text as broken.
        ''' </summary>
        Private Function ValidateDesignTimeSettings() As String
            'Next Check UI Property values
            If SharedMethods.DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")) = False Then
                Return "You must select a table from the 'Destination Table' drop down."
            Else
                'Checks that a property with value has been stored for the column mappings custom property
                Dim columnMappings As List(Of ColumnMapping) = CreateColumnMappingsFromMetadata()
                ' Rebuilding the mappings here checks the same source PreExecute will use, so an
                ' empty result means the run would have nothing to match on.
                If columnMappings Is Nothing OrElse columnMappings.Count = 0 Then
                    Return "The column mappings where not saved. You must map columns in the UI for Delete Batch to run."
                End If
            End If
            Return String.Empty
        End Function
#End Region
    End Class
End Namespace
