Imports Microsoft.SqlServer.Dts
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Imports System.Data.Common
Imports System.Data.SqlClient
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities

Namespace UpdateBatchTransform


    ''' <summary>
    ''' A synchronous transform that passes rows through unchanged. Each buffer is bulk copied into
    ''' a temp table, then used to update DESTINATION_TABLE_NAME, optionally inside its own
    ''' transaction.
    ''' </summary>
    <DtsPipelineComponent(DisplayName:="TF Update Batch Transform", _
        Description:="The update batch destination will take data from the source pipeline and perform a batch update into the destination.", _
        UITypeName:="ZENMEFEN.TaskFactory.UpdateBatchTransform.UI.UpdateBatchUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
        IconResource:="ZENMEFEN.TaskFactory.UpdateBatch.ico", _
        CurrentVersion:=3, _
        ComponentType:=ComponentType.Transform)> _
    Public Class UpdateBatchTransform
        Inherits BasePipelineComponent
        Implements IExtendedPipelineComponent


        ''' <summary>
        ''' Obtained in AcquireConnections and cleared in ReleaseConnections.
        ''' </summary>
        Private mConn As DbConnection = Nothing
        ''' <summary>
        ''' Assigned only in PreExecute, when there is no package transaction and the internal
        ''' transaction is not turned off.
        ''' </summary>
        Private mTrans As DbTransaction = Nothing
        Private mColumnMappings As List(Of ColumnMapping) = Nothing
        Private columnInfos As BasePipelineComponent.ColumnInfo() 'This is the column info structure before it goes to the column mappings collection

        Private mSelectedTableName As String = String.Empty


        Private mBulkWriter As New SqlPipelineBufferBulkCopyReader
        Private mTempTableHelper As TempTableHelper

        Private mDebugMode As Boolean = False
        ''' <summary>
        ''' Describes only the most recent buffer. A commit in PostExecute depends on the last
        ''' ProcessInput call having finished without error.
        ''' </summary>
        Private mBulkCopySuccessful As Boolean = False

        ''' <summary>
        ''' Set only when AcquireConnections receives a transaction object, and never set back to
        ''' False here.
        ''' </summary>
        Private mIsPackageUsingTransaction As Boolean = False
        Private mTurnOffInternalTransaction As Boolean = False

        Public ReadOnly Property UsingExternalTransaction As Boolean Implements IExtendedPipelineComponent.UsingExternalTransaction
            Get
                Return mIsPackageUsingTransaction
            End Get
        End Property

        Public ReadOnly Property Transaction As DbTransaction Implements IExtendedPipelineComponent.Transaction
            Get
                Return mTrans
            End Get
        End Property

        Public ReadOnly Property Connection As DbConnection Implements IExtendedPipelineComponent.Connection
            Get
                Return mConn
            End Get
        End Property


        ''' <summary>
        ''' Temp table name without schema, wrapped in brackets.
        ''' </summary>
        ''' <value>The bracketed name of the temp table</value>
        ''' <returns>The bracketed name of the temp table</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TempTableName() As String Implements IExtendedPipelineComponent.TempTableName
            Get
                ' The schema is stripped and the name bracketed, giving the form [name].
                Dim tempTable As String = mTempTableHelper.GetTempTableName(mSelectedTableName)
                Return String.Format("[{0}]", mTempTableHelper.GetTableWithoutSchema(tempTable))
            End Get
        End Property


        Friend Function BufferTypeToDataRecordType(ByVal type As Runtime.Wrapper.DataType) As Type Implements IExtendedPipelineComponent.BufferTypeToDataRecordType
            Return MyBase.BufferTypeToDataRecordType(type)
        End Function

        Friend Function ConvertBufferDataTypeToFitManaged(ByVal dt As Runtime.Wrapper.DataType, ByRef isLong As Boolean) As Runtime.Wrapper.DataType Implements IExtendedPipelineComponent.ConvertBufferDataTypeToFitManaged
            Return MyBase.ConvertBufferDataTypeToFitManaged(dt, isLong)
        End Function

        Public Overrides Sub AcquireConnections(ByVal transaction As Object)
            ' A transaction object here means the package supplies the transaction. That switches
            ' off the internal transaction and enables XACT_ABORT in PreExecute.
            If Not transaction Is Nothing Then
                'Yes there is a transaction
                mIsPackageUsingTransaction = True
            End If

            mConn = GetConnection(transaction, "DestinationConnection", True)
        End Sub

        Public Overrides Sub ReleaseConnections()
            If Not (mConn Is Nothing) Then
                Dim runTimeConn As IDTSRuntimeConnection100 = Me.ComponentMetaData.RuntimeConnectionCollection("DestinationConnection")

                If TypeOf mConn Is DbConnection Then
                    mConn.Close()
                Else
                    runTimeConn.ConnectionManager.ReleaseConnection(mConn)
                End If
            End If
            ' Clearing the connection makes Validate treat later calls as design time.
            mConn = Nothing
        End Sub


        ''' <summary>
        ''' The component has exactly one input and one output. Deleting or inserting either fires
        ''' an error and throws.
        ''' </summary>
        Public Overrides Sub DeleteInput(ByVal inputID As Integer)
            Dim pbCancel As Boolean

            ErrorSupport.FireError(-1071611888, pbCancel)

            Throw New PipelineComponentHResultException(-1071611888)
        End Sub

        Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
            Dim pbCancel As Boolean

            ErrorSupport.FireError(-1071611887, pbCancel)

            Throw New PipelineComponentHResultException(-1071611887)
        End Sub


        Public Overrides Function InsertInput(ByVal insertPlacement As Wrapper.DTSInsertPlacement, ByVal inputID As Integer) As Wrapper.IDTSInput100
            Dim pbCancel As Boolean

            ErrorSupport.FireError(-1071611890, pbCancel)

            Throw New PipelineComponentHResultException(-1071611890)
        End Function

        Public Overrides Function InsertOutput(ByVal insertPlacement As Wrapper.DTSInsertPlacement, ByVal outputID As Integer) As Wrapper.IDTSOutput100
            Dim pbCancel As Boolean

            ErrorSupport.FireError(-1071611889, pbCancel)

            Throw New PipelineComponentHResultException(-1071611889)
        End Function


        Public Overrides Sub ProvideComponentProperties()
            RemoveAllInputsOutputsAndCustomProperties()

            'Set the basic information
            ComponentMetaData.Name = "TF Update Batch Transform"
            ComponentMetaData.Description = "The Update Batch transform takes input data and runs batch updates against the selected table."
            ComponentMetaData.ContactInfo = "TF Update Batch Transform; Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example"

            'Create the custom properties
            CreateCustomProperties()

            'Create the connection manager
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
            Dim connDest As IDTSRuntimeConnection100
            connDest = ComponentMetaData.RuntimeConnectionCollection.[New]()
            ' This name is looked up by string throughout the class, so it must match everywhere.
            connDest.Name = "DestinationConnection"
            connDest.Description = "Connection for the destination"

            SetComponentVersion()

            'Create the input
            Dim input As IDTSInput100 = ComponentMetaData.InputCollection.[New]()
            input.Name = "Input"
            ' Keeps the pipeline from dropping the component when nothing consumes its output,
            ' since the update itself is the useful work.
            input.HasSideEffects = True
            ' External metadata holds the destination table's columns, which Validate and
            ' ReinitializeMetaData compare against the live table.
            input.ExternalMetadataColumnCollection.IsUsed = True
            'set the default to failure for what was once an optional property(synchronous input)
            input.ErrorOrTruncationOperation = "Error or Truncation"
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection().[New]()
            output.Name = "Output"
            output.IsErrorOut = False
            ' Synchronous output: rows pass through in the same buffer, so the input must be
            ' created before this line.
            output.SynchronousInputID = ComponentMetaData.InputCollection(0).ID
            output.ExclusionGroup = 1

            ComponentMetaData.UsesDispositions = True
            ComponentMetaData.ValidateExternalMetadata = True
        End Sub


        ''' <summary>
        ''' These property names are read back by string in Validate, PreExecute and
        ''' SendDataToDestination.
        ''' </summary>
        Private Sub CreateCustomProperties()
            'We want to store the destination table name so that during Update Batch's next execution cycle we will
            'need to use this table for our update batch statement
            SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "DESTINATION_TABLE_NAME", String.Empty, "", "", True)

            'This will store the command timeout of the upsert SQL. We will use this value when we execute our update
            SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "COMMAND_TIMEOUT", String.Empty, 60, "", True)

            SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "TURN_OFF_INTERNAL_TRANSACTION", String.Empty, False, "", True)

        End Sub


        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            ' Read from the DtsPipelineComponent attribute on this class, which is 3.
            Dim currentVersion As Integer = DirectCast(Attribute.GetCustomAttribute(Me.GetType(), GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute).CurrentVersion
            If (Me.ComponentMetaData.Version < currentVersion) Then
                'Earlier version

                'V2 introduced turn off internal transaction
                SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "TURN_OFF_INTERNAL_TRANSACTION", String.Empty, False, "", True)

                ' Metadata from version 2 or earlier keeps its mappings in the COLUMN_MAPPINGS
                ' property, so they are converted to column properties here.
                If (Me.ComponentMetaData.Version <= 2) Then
                    UpdateColumnMappingsToColumnProperties("COLUMN_MAPPINGS")
                End If
            End If
            ' The version is stamped even when no upgrade step ran.
            Me.ComponentMetaData.Version = currentVersion
        End Sub


        Public Overrides Function Validate() As Wrapper.DTSValidationStatus
            ' Called before the Try, so a licensing failure is not turned into VS_ISBROKEN by the
            ' Catch below.
            Licensing.CheckLicense("IsUpdateBatchTransformEnabled")

            Try
                'We override this from the base so we can validate all custom ones

                If ComponentMetaData.InputCollection.Count <> 1 Then
                    'Should have exactly 1 input
                    ErrorSupport.FireErrorWithArgs(-1073548540, False, "Incorrect number of inputs. Only one is allowed")
                End If


                If (ComponentMetaData.OutputCollection.Count <> 1) Then
                    ErrorSupport.FireErrorWithArgs(-1073548540, False, "Incorrect number of outputs. Only one is allowed")
                End If


                'ensure that we have a connection manager selected in design mode
                If ComponentMetaData.RuntimeConnectionCollection(0).ConnectionManager Is Nothing Then
                    ComponentMetaData.FireError(7, "", "Please select a connection manager", "", 0, False)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If

                'If we are in design mode then just skip this validation
                If Me.mConn Is Nothing Then
                    Return Pipeline.Wrapper.DTSValidationStatus.VS_ISVALID
                End If


                'Dont try to interact with the Connection Object if it is Nothing.
                'if it's not nothing, we can use it to read the source table
                Dim retVal As String = ValidateDesignTimeSettings()
                ' An empty string means the design-time settings are complete.
                If retVal.Length > 0 Then
                    ErrorSupport.FireErrorWithArgs(-1073548540, False, retVal)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If


                'the input columns must be valid
                If Me.ComponentMetaData.AreInputColumnsValid = False Then
                    'if the column is mapped, but _AreInputColumnsValid_ = false then the referenced       
                    'column is invalid, invalid columns should be removed
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If

                'If we are using a passthru columns we want to reinitialize meta data 
                If Me.ComponentMetaData.InputCollection(0).InputColumnCollection.Count = 0 Then
                    Me.ComponentMetaData.RemoveInvalidInputColumns()
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If

                ' When external metadata validation is off, the comparison against the destination
                ' table is skipped entirely.
                If Not Me.ComponentMetaData.ValidateExternalMetadata Then
                    'DONT CHECK ANYTHING
                    Return MyBase.Validate()
                End If


                Dim destinationTable As String = Me.ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME").Value.ToString()

                Dim missingColumns As New List(Of String)
                Dim newColumns As New List(Of String)


                Dim input As Wrapper.IDTSInput100
                input = Me.ComponentMetaData.InputCollection(0)

                'Returns only the column information for the selected destination table if it still exists
                Dim tableColumns As DataTable = Me.GetDestinationSchemaTable(destinationTable, "DestinationConnection", mConn)

                For Each externalColumn As Wrapper.IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                    ' Single quotes are doubled for the DataTable.Select filter expression. For
                    ' example, O'Brien becomes 'O''Brien'.
                    Dim numberOfRows As Integer = tableColumns.Select("ColumnName = '" & externalColumn.Name.Replace("'", "''") & "'").Count
                    If numberOfRows = 0 Then
                        ' Column exists in the component metadata, but not in the destination table
                        missingColumns.Add(externalColumn.Name)
                    End If
                Next

                If missingColumns.Count > 0 Then
                    ' Schema drift only raises warnings here. ReinitializeMetaData is what
                    ' actually adds or removes the columns.
                    ComponentMetaData.FireWarning(9, Me.ComponentMetaData.Name, String.Format("There are missing columns from the destination table '{0}'. These columns should be removed from the Update Batch metadata. The missing column(s) are '{1}'", destinationTable, String.Join(",", missingColumns.ToArray())), "", 0)
                End If


                ' Now look for columns that exist in the table, but not in the metadata
                Dim tableColumnNames As List(Of String) = (From row As DataRow In tableColumns Select (row("ColumnName").ToString)).ToList()
                For Each columnName As String In tableColumnNames
                    'Does a column in the table exist in our metadata
                    Dim found As Boolean = False
                    For Each externalColumn As Wrapper.IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                        ' Names are compared case-insensitively by lowering both sides.
                        If externalColumn.Name.ToLower = columnName.ToLower Then
                            found = True
                            Exit For
                        End If
                    Next

                    If found = False Then
                        newColumns.Add(columnName)
                    End If
                Next

                If newColumns.Count > 0 Then
                    ComponentMetaData.FireWarning(9, Me.ComponentMetaData.Name, String.Format("There are new columns from the destination table '{0}' that should to be added to the Update Batch Transform. The new column(s) are '{1}'", destinationTable, String.Join(",", newColumns.ToArray())), "", 0)
                End If


                Return MyBase.Validate()
            Catch ex As Exception
                ErrorSupport.FireErrorWithArgs(-1073548540, False, ex.Message)
                Return DTSValidationStatus.VS_ISBROKEN
            End Try


        End Function


        ''' <summary>
        ''' Each buffer runs in full: bulk load into the temp table, update the live table, then
        ''' truncate the temp table. The flag is reset first, so a failed buffer leaves it False and
        ''' PostExecute will not commit.
        ''' </summary>
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
            Try
                'set our flag to false
                mBulkCopySuccessful = False

                'Send this buffer to the writer so it can get stuffed into a datatable
                mBulkWriter.Run(buffer, ComponentMetaData.OutputCollection(0).ID)

                'We want to be able to send data to the destination if we can reload a datatable with data
                'Start the bulk copy
                SendDataToDestination()

                'Set this to true
                mBulkCopySuccessful = True

            Finally
                'If this is the last buffer then clean up the temp table
                If (buffer.EndOfRowset) Then
                    ' Runs on the last buffer even when the buffer failed. mTrans is Nothing
                    ' whenever the internal transaction is not in use.
                    Me.mTempTableHelper.CleanupTempTable(mSelectedTableName, Me.mTrans)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Brings the external metadata in line with the destination table. It adds the table's new
        ''' columns, updates changed types, and removes columns the table no longer has, unlinking
        ''' any input column mapped to them.
        ''' </summary>
        Public Overrides Sub ReinitializeMetaData()
            'If my connection is nothing, I can't run the rest of this method successfully
            If Not mConn Is Nothing Then
                'First check to make sure we actually have a table selected
                Dim destinationTable As String = String.Empty
                Dim tableCustomProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
                If DoesPropertyHaveValue(tableCustomProp) Then destinationTable = tableCustomProp.Value.ToString()


                If Not String.IsNullOrEmpty(destinationTable) Then
                    'First make sure that the columns are up to date in the metadata
                    Dim missingColumns As New List(Of String)
                    Dim newColumns As New List(Of String)


                    'Returns only the column information for the selected destination table if it still exists
                    Dim tableColumns As DataTable = Me.GetDestinationSchemaTable(destinationTable, "DestinationConnection", mConn)

                    'Get our other inputs
                    Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)

                    ' Now look for columns that exist in the table, but not in the metadata
                    Dim tableColumnNames As List(Of String) = (From row As DataRow In tableColumns Select (row("ColumnName").ToString)).ToList()
                    For Each columnName As String In tableColumnNames
                        'Does a column in the table exist in our metadata
                        Dim found As Boolean = False
                        For Each externalColumn As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                            If externalColumn.Name.ToLower = columnName.ToLower Then
                                found = True
                                Exit For
                            End If
                        Next

                        If found = False Then
                            newColumns.Add(columnName)
                        End If
                    Next


                    For Each externalColumn As IDTSExternalMetadataColumn100 In input.ExternalMetadataColumnCollection
                        ' Find the corresponding rows from the table schema
                        Dim rows As DataRow() = tableColumns.Select("ColumnName = '" & externalColumn.Name.Replace("'", "''") & "'")
                        If rows.Count = 0 Then
                            ' Column exists in the component metadata, but not in the destination table
                            missingColumns.Add(externalColumn.Name)
                        Else
                            Dim typeChanged As Boolean = False
                            'Convert these data types to usable values
                            Dim length As Integer, precision As Integer, scale As Integer, codepage As Integer
                            Dim columnDataType As Runtime.Wrapper.DataType
                            SharedMethods.GetDtsTypeFromDataRecord(rows(0), True, columnDataType, length, precision, scale, codepage)
                            If externalColumn.DataType <> columnDataType Then
                                typeChanged = True
                            End If
                            ' The length, code page and precision/scale checks test the column's
                            ' current type. A mismatch in them triggers an update only when that
                            ' type is one of the listed ones.
                            If externalColumn.Length <> length Then
                                If externalColumn.DataType = DataType.DT_STR OrElse externalColumn.DataType = DataType.DT_WSTR Then
                                    typeChanged = True
                                End If
                            End If
                            If externalColumn.DataType = DataType.DT_TEXT OrElse externalColumn.DataType = DataType.DT_STR Then
                                If externalColumn.CodePage <> codepage Then
                                    typeChanged = True
                                End If
                            End If
                            If externalColumn.DataType = DataType.DT_NUMERIC OrElse externalColumn.DataType = DataType.DT_DECIMAL Then
                                If externalColumn.Precision <> precision OrElse externalColumn.Scale <> scale Then
                                    typeChanged = True
                                End If
                            End If
                            ' Any single difference overwrites all five attributes together with
                            ' the values read from the table schema.
                            If typeChanged Then
                                externalColumn.DataType = columnDataType
                                externalColumn.Length = length
                                externalColumn.Precision = precision
                                externalColumn.Scale = scale
                                externalColumn.CodePage = codepage
                            End If
                        End If
                    Next

                    ' Nothing is added or removed unless the table and the metadata differ.
                    If newColumns.Count > 0 OrElse missingColumns.Count > 0 Then
                        If newColumns.Count > 0 Then
                            'New columns added - add them into external meta data
                            Dim newCol As IDTSExternalMetadataColumn100
                            For Each columnName As String In newColumns
                                Dim rows As DataRow() = tableColumns.Select("ColumnName = '" & columnName.Replace("'", "''") & "'")
                                ' Guards against the name vanishing between the schema read and
                                ' this lookup.
                                If rows.Count > 0 Then
                                    ' The name is taken from the schema row, so a new column keeps
                                    ' the table's own casing.
                                    Dim name As String = rows(0)("ColumnName").ToString()
                                    Dim length As Integer, precision As Integer, scale As Integer, codepage As Integer
                                    Dim columnDataType As Runtime.Wrapper.DataType
                                    SharedMethods.GetDtsTypeFromDataRecord(rows(0), True, columnDataType, length, precision, scale, codepage)
                                    newCol = input.ExternalMetadataColumnCollection.[New]()
                                    newCol.Name = name
                                    newCol.DataType = columnDataType
                                    newCol.Length = length
                                    newCol.Precision = precision
                                    newCol.Scale = scale
                                    newCol.CodePage = codepage
                                End If
                            Next
                        End If

                        If missingColumns.Count > 0 Then
                            Dim vInput As Wrapper.IDTSVirtualInput100 = input.GetVirtualInput()
                            Dim rogueColumn As Wrapper.IDTSExternalMetadataColumn100

                            For Each strCol As String In missingColumns
                                ' An exact, case-sensitive match is enough here, because these
                                ' names were taken from this same collection above.
                                rogueColumn = input.ExternalMetadataColumnCollection.OfType(Of IDTSExternalMetadataColumn100)().Where(Function(c) c.Name = strCol).FirstOrDefault()

                                If Not rogueColumn Is Nothing Then
                                    Dim bufColumn As Wrapper.IDTSInputColumn100 = FindInputColumnByExternalID(rogueColumn.ID)
                                    If Not bufColumn Is Nothing Then
                                        ' The input column is unlinked and set to ignored before
                                        ' its external column is removed, so no input column is
                                        ' left pointing at a removed ID.
                                        bufColumn.ExternalMetadataColumnID = 0
                                        SetUsageType(input.ID, vInput, bufColumn.LineageID, DTSUsageType.UT_IGNORED)
                                    End If

                                    'remove the column from the external metadata column collection
                                    input.ExternalMetadataColumnCollection.RemoveObjectByID(rogueColumn.ID)
                                End If
                            Next
                        End If
                    End If
                    ' Runs whenever a table is selected, even if no column changed.
                    MyBase.ReinitializeMetaData()
                End If
            End If
        End Sub

        Private Sub SendDataToDestination()
            ' The statement is rebuilt for every buffer from the current mappings.
            Dim updateBatchStatement As String = mTempTableHelper.GetTempTableToLiveTableUpdateStatement(mSelectedTableName, mColumnMappings, Nothing, Enums.UpsertUpdateMethod.BulkUpdate, "", Nothing)

            'Fire a message letting us know the statement
            ComponentFireInformation(0, ComponentMetaData.Name, String.Format("Update Statement: {0}", updateBatchStatement), "", 0, False)

            ' Holds the step that was running, so the rethrown message can say whether the update
            ' or the truncate failed.
            Dim stepName As String = String.Empty
            Dim commandTimeoutCustomProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("COMMAND_TIMEOUT")
            Dim commandTimeout As Integer = 0
            If (Not commandTimeoutCustomProp Is Nothing) _
                AndAlso (Not commandTimeoutCustomProp.Value Is Nothing) Then
                commandTimeout = CInt(commandTimeoutCustomProp.Value)
            End If

            Try
                stepName = "Update SQL Statement"
                '************************
                'Execute the update batch statement
                '************************
                Dim updateCommand As DbCommand = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), updateBatchStatement, mConn, commandTimeout)

                'We'll need to assign the transaction only when we are using our internal transaction
                'And we want to turn it on when calling our update.
                If (mIsPackageUsingTransaction = False) _
                    And (mTurnOffInternalTransaction = False) Then
                    updateCommand.Transaction = mTrans
                End If

                updateCommand.ExecuteNonQuery()

                ' The temp table is emptied after every buffer, so the next buffer's update joins
                ' only against that buffer's rows.
                stepName = "Truncate Temp Delete"
                'Truncate the Temp Table
                Dim tempTable As String = mTempTableHelper.GetTempTableName(mSelectedTableName)
                Dim truncateTempTableCommand As SqlCommand = SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), _
                                                                        String.Format("truncate table [{0}]", mTempTableHelper.GetTableWithoutSchema(tempTable)), _
                                                                        mConn, commandTimeout)

                'We'll need to assign the transaction only when we are using our internal transaction
                'And we want to turn it on when calling our update.
                If (mIsPackageUsingTransaction = False) _
                    And (mTurnOffInternalTransaction = False) Then
                    truncateTempTableCommand.Transaction = mTrans
                End If

                truncateTempTableCommand.ExecuteNonQuery()

            Catch ex As Exception
                'Rollback the transaction
                If (mIsPackageUsingTransaction = False) AndAlso (Not mTrans Is Nothing) Then
                    mTrans.Rollback()
                End If

                If stepName.Length > 0 Then
                    Throw New Exception(String.Concat("Failed running '", stepName, "'. Error message was '", ex.Message, "'"))
                Else
                    Throw New Exception("Failed during sending data to destination: " + ex.Message)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Silent unless debug mode was switched on in PreExecute.
        ''' </summary>
        Friend Sub ComponentFireInformation(ByVal informationCode As Integer, ByVal subComponent As String, ByVal description As String, ByVal helpFile As String, ByVal helpContext As Integer, ByRef fireAgain As Boolean) Implements IExtendedPipelineComponent.ComponentFireInformation
            If mDebugMode Then
                ComponentMetaData.FireInformation(informationCode, subComponent, description, helpFile, helpContext, fireAgain)
            End If
        End Sub

        Public Overrides Sub PostExecute()
            ' Only a transaction this component began is committed. With a package transaction, or
            ' with TURN_OFF_INTERNAL_TRANSACTION set, committing is left to the package or to
            ' autocommit.
            If (Not mIsPackageUsingTransaction) AndAlso (Not mTurnOffInternalTransaction) Then
                If mBulkCopySuccessful Then
                    ComponentFireInformation(0, ComponentMetaData.Name, "Committing Transaction", "", 0, False)
                    mTrans.Commit()
                End If
            End If

            mBulkWriter.Dispose()
            MyBase.PostExecute()
        End Sub


        Public Overrides Sub PreExecute()
            ' Information messages are emitted only when the component name ends with "--DEBUG".
            If ComponentMetaData.Name.EndsWith("--DEBUG") Then
                mDebugMode = True
            End If

            ' Buffer indexes can only be resolved at run time, so the array is rebuilt on every
            ' execution.
            CreateColumnInfosArray()

            'IF WE DONT RECREATE THE COLUMN MAPPING IN THE PREEXECUTE WE END UP WITH SOME WEIRD ERRORS AFTER PACKAGE LOAD.
            'BECAUSE OF THIS NOW WE RECREATE IT HERE AGAIN
            mColumnMappings = CreateColumnMappingsFromMetadata()

            Dim turnOffTransProp As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("TURN_OFF_INTERNAL_TRANSACTION")
            If (Not turnOffTransProp Is Nothing) AndAlso (Not turnOffTransProp.Value Is Nothing) Then
                mTurnOffInternalTransaction = Convert.ToBoolean(turnOffTransProp.Value)
            End If


            ComponentFireInformation(0, ComponentMetaData.Name, "Calling CreateOutputSchemaFromProperties", "", 0, False)

            'Get the selected destination table
            Dim tableCustomProp As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
            ' Throws if the property is Nothing. ValidateDesignTimeSettings rejects that case
            ' before execution.
            mSelectedTableName = tableCustomProp.Value.ToString()


            'Prepare for our temp table
            mTempTableHelper = New TempTableHelper(mConn, GetConnectionManager("DestinationConnection"))

            ComponentFireInformation(0, ComponentMetaData.Name, "Calling CreateTempTable", "", 0, False)

            'Create the temp table
            mTempTableHelper.CreateTempTable(mSelectedTableName, mColumnMappings, Nothing)

            '**************************
            'Transaction processing
            '**************************
            If mIsPackageUsingTransaction = False Then
                If mTurnOffInternalTransaction = False Then
                    ComponentFireInformation(0, ComponentMetaData.Name, "Beginning Transaction", "", 0, False)
                    mTrans = mConn.BeginTransaction()
                End If
            Else
                Dim commandTimeoutCustomProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("COMMAND_TIMEOUT")
                Dim commandTimeout As Integer = 0
                If (Not commandTimeoutCustomProp Is Nothing) _
                    AndAlso (Not commandTimeoutCustomProp.Value Is Nothing) Then
                    commandTimeout = CInt(commandTimeoutCustomProp.Value)
                End If

                ComponentFireInformation(0, ComponentMetaData.Name, "Executing 'Set XACT_ABORT ON'", "", 0, False)
                ' With a package transaction there is no DbTransaction of our own. XACT_ABORT ON
                ' makes SQL Server roll back the whole transaction on a runtime error, instead of
                ' just failing the single statement.
                SharedMethods.GetCommand(GetConnectionManager("DestinationConnection"), "Set XACT_ABORT ON", mConn, commandTimeout).ExecuteNonQuery()
            End If

            'Init our bulk load class. We will use this later to load the source data.
            mBulkWriter.Initialize(Me, "DestinationColumn", Nothing, -1)
        End Sub

        ''' <summary>
        ''' Zero input columns gives ReDim(0 To -1), which is an empty array, not an error.
        ''' </summary>
        Private Sub CreateColumnInfosArray()
            Dim input As Wrapper.IDTSInput100 = ComponentMetaData.InputCollection(0)

            'This is the column info structure before it goes to the column mappings collection
            ReDim columnInfos(0 To input.InputColumnCollection.Count - 1)
            For x As Integer = 0 To input.InputColumnCollection.Count - 1
                Dim newColumn As New ColumnInfo
                ' Maps each input column's lineage ID to its position in the pipeline buffer.
                newColumn.BufferIndex = BufferManager.FindColumnByLineageID(input.Buffer, input.InputColumnCollection(x).LineageID)
                newColumn.Name = input.InputColumnCollection(x).Name
                columnInfos(x) = newColumn
            Next
        End Sub

        ''' <summary>
        ''' Returns the first missing setting as a message, or an empty string when the table and
        ''' column mappings are present.
        ''' </summary>
        Private Function ValidateDesignTimeSettings() As String
            Dim tableCustomProp As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME")
            If Not DoesPropertyHaveValue(tableCustomProp) Then
                Return "You must select a table from the 'Table to update' drop down."
            End If

            ' Mappings are rebuilt from metadata, the same way PreExecute builds them.
            Dim lstColumnMappings As List(Of ColumnMapping) = CreateColumnMappingsFromMetadata()
            If lstColumnMappings Is Nothing OrElse lstColumnMappings.Count = 0 Then
                Return "The column mappings where not saved. You must map columns in the UI for Update Batch to run."
            End If

            Return String.Empty
        End Function


    End Class

End Namespace
