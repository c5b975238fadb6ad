' Writes pipeline rows to a Salesforce object by insert, update, delete or upsert. Rows go either
' through per-call web service requests (normal mode) or through Salesforce bulk jobs. Design-time
' members build one input, an error output and a success output, and rebuild the input's external
' columns from a describe of the destination object. At run time AcquireConnections must supply
' the service first; PreExecute then caches buffer indexes, external-id mappings and
' assignment-rule headers, and ProcessInput collects rows until BatchSize is reached before
' sending them. Each batch's results are matched back to buffer rows by position, so every row is
' routed to the success output, the error output or a component failure, and PostExecute clears
' per-run state and disposes the bulk job.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.TaskFactory.SalesForce.Service
Imports ZENMEFEN.TaskFactory.SalesForceConnectionManager.SalesForceConnection
Imports GarbeNix.TaskFactory.DelimitedFileReader

Namespace SalesForceDestination
    ''' <summary>
    ''' PerformUpgrade reads CurrentVersion back from this attribute through reflection, so raising
    ''' it needs a matching upgrade block there.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    <DtsPipelineComponent(DisplayName:="TF SalesForce Destination", _
        Description:="The SalesForce Destination will insert data into the selected SalesForce.com table." _
        , IconResource:="ZENMEFEN.TaskFactory.salesforcedestination.ico" _
        , ComponentType:=ComponentType.DestinationAdapter, UITypeName:= _
        "ZENMEFEN.TaskFactory.SalesForceDestination.UI.SalesForceDestinationUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
        CurrentVersion:=11)> Public Class SalesForceDestination
        Inherits BasePipelineComponent

        ''' <summary>
        ''' Declared WithEvents so mBulkJob_LogInfo receives the job's LogInfo events. One job is
        ''' created lazily on the first bulk-mode row and reused for every later buffer until
        ''' PostExecute disposes it.
        ''' </summary>
        Private WithEvents _bulkJob As SalesForceBulkJob

        ''' <summary>
        ''' Set in PreExecute when the component name ends with "--DEBUG". It gates every
        ''' information trace and makes ProcessInput report the full exception text.
        ''' </summary>
        Private _mDebugMode As Boolean = False
        ''' <summary>
        ''' Set only by AcquireConnections and left Nothing when connecting fails, which
        ''' ReinitializeMetaData and Validate check for.
        ''' </summary>
        Private _mService As SforceService
        ''' <summary>
        ''' Buffer index of the error output's ErrorDescription column, resolved in PreExecute. A
        ''' value of -1 means it was not found, and then redirected errors are neither described nor
        ''' directed.
        ''' </summary>
        Private _mErrorIndex As Integer = -1
        ''' <summary>
        ''' Parallel with _mInputIds: element i holds the Salesforce field name of the same mapped
        ''' column whose buffer index sits at element i there, so both arrays must always be indexed
        ''' together.
        ''' </summary>
        Private _mInputNames() As String
        ''' <summary>
        ''' Keyed by Salesforce field name. It holds only mapped reference columns whose ExternalID
        ''' property is non-empty, and it changes how their values are sent in both modes.
        ''' </summary>
        Private _mExternalIdFields As Dictionary(Of String, FieldExternalId)
        Private _mInputIds() As Integer
        ''' <summary>
        ''' Buffer index of the error output's Id column; each result's Id is written there before
        ''' the row is directed, and -1 skips the write.
        ''' </summary>
        Private _mIndexId As Integer = -1
        ''' <summary>
        ''' Rows per normal-mode service call, read from BatchSize in PreExecute. Validate limits it
        ''' to 1 through 200 in normal mode and 1 through 10000 in the bulk modes.
        ''' </summary>
        Private _mBatchSize As Integer = 0

        ''' <summary>
        ''' Used only as a factory for the XmlElement values that GetSobjectToInsert places in each
        ''' sObject; it is created in PreExecute and released in PostExecute.
        ''' </summary>
        Private _mXmlDoc As XmlDocument
        ''' <summary>
        ''' Copied from the UseLegacyOutputMode property. When True, ProcessSaveResult never directs
        ''' successful rows to the success output.
        ''' </summary>
        Private _useLegacyOutputMode As Boolean = False
        ''' <summary>
        ''' Buffer index of the success output's SalesForceId column, resolved by
        ''' SetupSuccessOutputVars.
        ''' </summary>
        Private _successOutputIndexColumnId As Integer = -1

        ''' <summary>
        ''' Id of the success output. It stays -1 in legacy mode or when the lookup fails, and -1
        ''' suppresses all success routing.
        ''' </summary>
        Private _successOutputId As Integer = -1
        ''' <summary>
        ''' Buffer index of the success output's RowResult column, filled with the INSERTED, UPDATED
        ''' or DELETED label.
        ''' </summary>
        Private _rowResultColumnIndex As Integer = -1

        ''' <summary>
        ''' Describes how a reference field is addressed through an external id. Normal mode nests a
        ''' type element and an external-id element under a relationship element, and bulk mode uses
        ''' "RelationshipName.ExternalId" as the CSV column header.
        ''' </summary>
        Private Structure FieldExternalId
            Public RelationshipName As String
            Public ReferenceType As String
            Public ExternalId As String
        End Structure

        ''' <summary>
        ''' ProcessSaveResult chooses a member from the runtime type of the first result, to decide
        ''' which result class every element is cast to.
        ''' </summary>
        Private Enum SalesForceResultEnum
            SaveResult = 1
            DeleteResult = 2
            UpsertResult = 3
        End Enum

        ''' <summary>
        ''' Compared with BatchStatus.State. InProgress and Queued keep MonitorBatchUntilDone
        ''' polling, Completed leads to reading results, and Failed or Not Processed raise an
        ''' exception.
        ''' </summary>
        Const BatchProcessingStatus As String = "InProgress"
        Const BatchNotProcessedStatus As String = "Not Processed"
        Const BatchedQueuedStatus As String = "Queued"
        Const BatchCompletedStatus As String = "Completed"
        Const BatchFailedStatus As String = "Failed"


        ''' <summary>
        ''' Zero-based column positions in the bulk batch result CSV read by
        ''' GetSaveResultFromBatchResults: Id, success flag, created flag and error text.
        ''' </summary>
        Const CsvResultIdColumn As Int32 = 0
        Const CsvResultSuccessColumn As Int32 = 1
        Const CsvResultCreatedColumn As Int32 = 2
        Const CsvResultErrorColumn As Int32 = 3

        ''' <summary>
        ''' Existing metadata is removed first, so the component always starts with exactly one
        ''' input, the error output at OutputCollection index 0 and the success output at index 1.
        ''' PreExecute, SetupSuccessOutputVars and Validate all rely on that order and count.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()

            MyBase.ProvideComponentProperties()

            MyBase.RemoveAllInputsOutputsAndCustomProperties()
            ' ValidateExternalMetadata lets Validate ask for new metadata when the external
            ' columns are empty. UsesDispositions enables the input's error row disposition that
            ' ProcessSalesforceErrors switches on.
            ComponentMetaData.ValidateExternalMetadata = True
            ComponentMetaData.UsesDispositions = True

            ComponentMetaData.Name = "TF SalesForce Destination"
            ComponentMetaData.ContactInfo = "SalesForce.com Destination;GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.vendor.example;support@vendor.example"

            SetComponentVersion()

            ' The runtime connection must keep the name SALESFORCE, because AcquireConnections
            ' looks it up by that name.
            Dim results As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.[New]()
            results.Name = "SALESFORCE"
            results.Description = "Connection to the SalesForce.com account"

            ' Properties marked CPET_NOTIFY can be driven by property expressions. Their names are
            ' the keys that the property getters, PreExecute and PerformUpgrade look up, so a
            ' rename must be made in all of those places.
            Dim customProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
            customProperty.Name = "DestinationObjectName"
            customProperty.Value = ""
            customProperty.Description = "The name of the SalesForce.com object where the data will be inserted."
            customProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            Dim batchSizeProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
            batchSizeProperty.Name = "BatchSize"
            ' 200 is both the default and the largest value Validate accepts in normal mode.
            batchSizeProperty.Value = 200
            batchSizeProperty.Description = "The number of records that will be inserted in each batch"

            Dim actionProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            actionProperty.Name = "Action"
            actionProperty.Value = Enums.SalesForceActionTypesEnum.Insert
            actionProperty.Description = "The action performed against the selected destination object"
            ' The TypeConverter lets the designer show enum names while the value is stored as a
            ' number, which the Action property converts back with CInt.
            actionProperty.TypeConverter = GetType(Enums.SalesForceActionTypesEnum).AssemblyQualifiedName
            actionProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            Dim externalIdProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            externalIdProperty.Name = "UpsertExternalID"
            externalIdProperty.Value = ""
            externalIdProperty.Description = "The externalid column from the selected salesforce object used in the upsert process"
            externalIdProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            Dim AssignmentRule As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            AssignmentRule.Name = "AssignmentRule"
            AssignmentRule.Value = ""
            AssignmentRule.Description = "The assignment rule for lead, case and account objects"
            AssignmentRule.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            Dim assignmentRuleIdProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            assignmentRuleIdProperty.Name = "AssignmentRuleId"
            assignmentRuleIdProperty.Value = String.Empty
            assignmentRuleIdProperty.Description = "The assignment rule id for lead, case and account objects"
            assignmentRuleIdProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            Dim destModes As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            destModes.Name = "DestinationMode"
            destModes.Value = Enums.SalesForceDestinationMode.Normal
            destModes.Description = "Choose if data should be sent normally or with bulk insert"
            destModes.TypeConverter = GetType(Enums.SalesForceDestinationMode).AssemblyQualifiedName
            destModes.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            ' New components default to False here, whereas UpgradeToV6 adds the same property as
            ' True for older packages.
            Dim useAlternateOutputProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
            useAlternateOutputProperty.Name = "UseLegacyOutputMode"
            useAlternateOutputProperty.Value = False
            useAlternateOutputProperty.Description = "Use multiple outputs and separate success results from error output"
            useAlternateOutputProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            Dim bulkUsesFileAsZipTemporaryBuffer As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            bulkUsesFileAsZipTemporaryBuffer.Name = "Use File Based Buffer In Bulk Zip Mode"
            bulkUsesFileAsZipTemporaryBuffer.Description = "Set this option to true to store the temporary zip file created to send to SalesForce on disk instead of in memory"
            bulkUsesFileAsZipTemporaryBuffer.Value = False
            bulkUsesFileAsZipTemporaryBuffer.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            Dim bulkJobConcurrencyModeProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            bulkJobConcurrencyModeProp.Name = "Bulk Mode Job Concurrency Mode (Parallel or Serial)"
            bulkJobConcurrencyModeProp.Description = "This sets the processing mode of the salesforce bulk api job. Parallel is the default and should be left as parallel unless you have a reason to select Serial"
            bulkJobConcurrencyModeProp.Value = SalesForceBulkJob.ConcurrencyModeEnum.Parallel
            bulkJobConcurrencyModeProp.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            bulkJobConcurrencyModeProp.TypeConverter = GetType(SalesForceBulkJob.ConcurrencyModeEnum).AssemblyQualifiedName

            Dim monitorMode As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
            monitorMode.Name = "Monitor the bulk batch and wait for results"
            monitorMode.Description = "Use this setting if you want to monitor each batch for the results of the rows being transferred. If this option is not selected, the ID outputted to the success output is the batch id."
            monitorMode.Value = False
            monitorMode.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY


            ' Empty by default; the value is passed unchanged to the bulk job as its temporary
            ' directory.
            Dim bulkTemporaryDir As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
            bulkTemporaryDir.Name = "Bulk Mode Temporary Directory"
            bulkTemporaryDir.Description = "Set this property to override the temporary directory (default of the current users personal folder) of where the zip files are created in bulkzip mode"
            bulkTemporaryDir.Value = String.Empty
            bulkTemporaryDir.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            Dim input As IDTSInput100 = ComponentMetaData.InputCollection.[New]()
            input.Name = "SalesForce Destination Input"
            ' HasSideEffects keeps the engine from removing the component from the data flow when
            ' nothing downstream consumes its outputs.
            input.HasSideEffects = True

            input.ExternalMetadataColumnCollection.IsUsed = True
            ' Failed rows fail the component by default; ProcessSalesforceErrors redirects them
            ' only when the disposition is changed to redirect.
            input.ErrorOrTruncationOperation = "Insert"
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            ' Called before the success output is created, which places the error output at index
            ' 0. The last argument puts it in exclusion group 1 together with the success output.
            AddErrorOutput("Salesforce Destination Error Output", input.ID, 1)

            Dim OutputError As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
            Dim errorIdCol = OutputError.OutputColumnCollection.New()
            Dim errorDescriptionCol = OutputError.OutputColumnCollection.New()
            errorIdCol.Name = "Id"
            errorIdCol.SetDataTypeProperties(DataType.DT_WSTR, 18, 0, 0, 0)

            ' The 1024-character width matches the Left truncation applied to error descriptions
            ' in ProcessSalesforceErrors.
            errorDescriptionCol.Name = "ErrorDescription"
            errorDescriptionCol.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)


            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
            output.Name = "SalesForce Destination Success Output"
            ' The success output is synchronous with the input and shares exclusion group 1 with
            ' the error output. Each buffer row is therefore directed to at most one of them, by
            ' DirectRow or DirectErrorRow, rather than copied.
            output.SynchronousInputID = input.ID
            output.ExclusionGroup = 1

            Dim SuccessIDColumn = output.OutputColumnCollection.New()
            SuccessIDColumn.Name = "SalesForceId"
            SuccessIDColumn.SetDataTypeProperties(DataType.DT_WSTR, 18, 0, 0, 0)

            ' RowResult receives INSERTED, UPDATED or DELETED from ProcessSaveResult; each label
            ' fits the 10-character width.
            Dim RowResultColumn = output.OutputColumnCollection.New()
            RowResultColumn.Name = "RowResult"
            RowResultColumn.SetDataTypeProperties(DataType.DT_WSTR, 10, 0, 0, 0)

        End Sub

        ''' <summary>
        ''' Reads the custom property on every access instead of caching it, so a value changed by
        ''' an expression is seen by later calls. CInt turns the stored number back into the enum.
        ''' </summary>
        Friend ReadOnly Property Action() As Enums.SalesForceActionTypesEnum
            Get
                Return CInt(ComponentMetaData.CustomPropertyCollection("Action").Value)
            End Get
        End Property

        Friend ReadOnly Property UseFileAsBuffer() As Boolean
            Get
                Return Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("Use File Based Buffer In Bulk Zip Mode").Value)
            End Get
        End Property

        Friend ReadOnly Property SalesforceBulkJobConcurrencyMode() As SalesForceBulkJob.ConcurrencyModeEnum
            Get
                Return CInt(ComponentMetaData.CustomPropertyCollection("Bulk Mode Job Concurrency Mode (Parallel or Serial)").Value)
            End Get
        End Property

        ''' <summary>
        ''' When False, SendBulkDataToSalesForce does not wait for the batch and reports every sent
        ''' row as successful with an empty Id.
        ''' </summary>
        Friend ReadOnly Property SalesforceBulkJobMonitorJob As Boolean
            Get
                Return Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("Monitor the bulk batch and wait for results").Value)
            End Get
        End Property

        Friend ReadOnly Property BulkModeTemporaryDirectory() As String
            Get
                Return ComponentMetaData.CustomPropertyCollection("Bulk Mode Temporary Directory").Value.ToString()
            End Get
        End Property

        ''' <summary>
        ''' ProcessInput and CreateBulkSalesforceJob compare this value to pick the normal path, the
        ''' bulk path or zip packaging.
        ''' </summary>
        Friend ReadOnly Property DestinationMode() As Enums.SalesForceDestinationMode
            Get
                Return CInt(ComponentMetaData.CustomPropertyCollection("DestinationMode").Value)
            End Get
        End Property

        ''' <summary>
        ''' Read with the invariant culture. It names the field used to match existing records for
        ''' upserts, in both RunUpsert and bulk job initialization.
        ''' </summary>
        Friend ReadOnly Property UpsertExternalId() As String
            Get
                Return Convert.ToString(ComponentMetaData.CustomPropertyCollection("UpsertExternalID").Value, CultureInfo.InvariantCulture)
            End Get
        End Property

        ''' <summary>
        ''' Clearing _mService first means any failure below leaves the component without a service,
        ''' which later calls treat as no connection. Each failure fires an error event and then
        ''' throws, so execution cannot proceed.
        ''' </summary>
        Public Overrides Sub AcquireConnections(ByVal transaction As Object)

            _mService = Nothing
            Dim connectionManagerProperty As IDTSRuntimeConnection100
            Dim cancel As Boolean
            Try
                connectionManagerProperty = ComponentMetaData.RuntimeConnectionCollection("SALESFORCE")
            Catch ex As Exception
                ErrorSupport.FireErrorWithArgs(-1071611878, cancel, "SALESFORCE")
                Throw New PipelineComponentHResultException(-1071611878)
            End Try
            ' Resolves the connection manager behind the runtime connection; if none is found, the
            ' error is reported with the connection manager id captured above.
            Dim connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = ZENMEFEN.TaskFactory.SalesForceConnectionManager.SharedMethods.GetConnectionManagerFromRuntimeCollection("SALESFORCE", ComponentMetaData)

            If connectionManager Is Nothing Then
                ErrorSupport.FireErrorWithArgs(-1071611877, cancel, connectionManagerProperty.ConnectionManagerID)
                Throw New PipelineComponentHResultException(-1071611877)
            End If

            Dim scc As ZENMEFEN.TaskFactory.SalesForceConnectionManager.SalesForceConnection = ZENMEFEN.TaskFactory.SalesForceConnectionManager.SharedMethods.GetConnectionFromConnectionManager(connectionManager)
            If _mDebugMode = True Then
                ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - Attemping to connect.", "", 0, False)
            End If

            Try
                ' The connection returns a general object that is cast to the service proxy. Query
                ' and send calls elsewhere cast it again to GzipSforceService.
                _mService = CType(scc.Connect(), SforceService)
            Catch ex As Exception
                ' The inner exception's message is appended when there is one, so both texts reach
                ' the error event.
                Dim msg As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    msg = String.Format(CultureInfo.InvariantCulture, "Exception message: {0}. Inner Exception Message {1}.", msg, ex.InnerException.Message)
                End If
                Dim connectCancel As Boolean
                ErrorSupport.FireErrorWithArgs(-1073548540, connectCancel, msg)
                Throw New PipelineComponentHResultException(-1071611876)
            End Try
        End Sub

        ''' <summary>
        ''' Joins the names of all external-id fields with "|". For fields A (external id), B (not)
        ''' and C (external id), the result is "A|C". The separator is added only after existing
        ''' text, so there is no leading or trailing pipe, and Nothing or a list without external
        ''' ids gives an empty string.
        ''' </summary>
        Private Shared Function GetExternalIDFields(ByVal fields As Field()) As String
            Dim result As String = String.Empty
            If fields IsNot Nothing Then
                Dim lFields As Field() = fields
                For Each lField As Field In lFields
                    If lField.externalId = True Then
                        If Not String.IsNullOrEmpty(result) Then result &= "|"
                        result &= lField.name
                    End If
                Next
            End If

            Return result
        End Function

        ''' <summary>
        ''' Rebuilds the input's external columns from a fresh describe of the destination object
        ''' and then reselects the upstream columns. It needs both DestinationObjectName and an
        ''' acquired connection. Current mappings are captured before the collections are cleared
        ''' and are passed to RemapColumnMappings after the rebuild.
        ''' </summary>
        Public Overrides Sub ReinitializeMetaData()
            MyBase.ReinitializeMetaData()
            Dim objectName As String = ComponentMetaData.CustomPropertyCollection("DestinationObjectName").Value
            If String.IsNullOrEmpty(objectName) Then
                ' Failed to get new metadata
                Dim cancel As Boolean
                ErrorSupport.FireErrorWithArgs(-1071607640, cancel, "DestinationObjectName", ComponentMetaData.IdentificationString)
                Throw New PipelineComponentHResultException(-1071607640)
            End If

            If _mService Is Nothing Then
                Throw New Exception("A salesforce connection has not been selected. The reinitialization of metadata has been cancelled.")
            Else
                ' still use mapped columns 
                Dim columnMappings As List(Of ExternalColumnMapping) = GetCurrentColumnMappings()

                Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)
                ' Clearing both collections drops every link between input and external columns;
                ' the mappings saved just above are the only remaining record of them.
                input.InputColumnCollection.RemoveAll()
                input.ExternalMetadataColumnCollection.RemoveAll()
                Dim getFields As Field() = _mService.describeSObject(objectName).fields
                For a As Integer = 0 To getFields.Length - 1
                    Dim field As Field = getFields(a)
                    ' Keeps only fields the chosen action can write. Insert needs createable
                    ' fields, update keeps the id field plus updateable fields, delete keeps only
                    ' the id field, and upsert keeps external-id, createable or updateable fields.
                    ' Skipped fields get no external column and so cannot be mapped.
                    Select Case Action
                        Case Enums.SalesForceActionTypesEnum.Insert
                            If field.createable = False Then Continue For
                        Case Enums.SalesForceActionTypesEnum.Update
                            If field.type <> fieldType.id AndAlso field.updateable = False Then Continue For
                        Case Enums.SalesForceActionTypesEnum.Delete
                            If field.type <> fieldType.id Then Continue For
                        Case Enums.SalesForceActionTypesEnum.Upsert
                            If field.externalId = False AndAlso field.createable = False AndAlso field.updateable = False Then Continue For
                    End Select

                    Dim dtstype As DataType = Nothing
                    Dim Dtslength As Integer = 0
                    Dim DtsPrecision As Integer = 0
                    Dim DtsScale As Integer = 0
                    Dim DtsCodePage As Integer = 0
                    ' Fills the five ByRef variables with the pipeline type, length, precision,
                    ' scale and code page that match the Salesforce field type.
                    ZENMEFEN.TaskFactory.SalesForceConnectionManager.SalesForceConnection.GetDtsTypeFromField(field, dtstype, Dtslength, DtsPrecision, DtsScale, DtsCodePage)

                    Dim extColumn As IDTSExternalMetadataColumn100 = input.ExternalMetadataColumnCollection.New()
                    extColumn.Name = field.name
                    extColumn.DataType = dtstype
                    extColumn.Length = Dtslength
                    extColumn.Precision = DtsPrecision
                    extColumn.Scale = DtsScale
                    extColumn.CodePage = DtsCodePage

                    ' Only reference fields get the extra custom properties that let a user
                    ' address the related record through an external id instead of its Salesforce
                    ' Id.
                    If Not field.type = fieldType.reference Then Continue For

                    Dim relationshipNameProperty As IDTSCustomProperty100 = extColumn.CustomPropertyCollection.New()
                    relationshipNameProperty.Name = "RelationshipName"
                    ' Falls back to the first referenced object name when the field has no
                    ' relationship name. This value becomes the element name in normal mode, or
                    ' the CSV header prefix in bulk mode, once an external id is chosen.
                    relationshipNameProperty.Value = IIf(field.relationshipName Is Nothing, field.referenceTo(0), field.relationshipName)

                    Dim referencedTypeProperty As IDTSCustomProperty100 = extColumn.CustomPropertyCollection.New()

                    referencedTypeProperty.Name = "ReferenceType"
                    referencedTypeProperty.Value = field.referenceTo(0)

                    Dim externalIdProperty As IDTSCustomProperty100 = extColumn.CustomPropertyCollection.New()

                    externalIdProperty.Name = "ExternalID"
                    ' Stays empty until a value is chosen; SetupFromMappedColumns ignores the
                    ' column's external-id handling while it is empty.
                    externalIdProperty.Value = String.Empty
                    Dim availableRefFieldsProp As IDTSCustomProperty100 = extColumn.CustomPropertyCollection.New()
                    availableRefFieldsProp.Name = "AvailableRefFields"
                    ' Issues a separate describe call on the referenced object for every reference
                    ' field, storing its external-id fields in the pipe-separated form built by
                    ' GetExternalIDFields.
                    availableRefFieldsProp.Value = GetExternalIDFields(_mService.describeSObject(field.referenceTo(0)).fields)

                Next

                ' Every upstream column is reselected and linked by name to the new external
                ' columns before the saved mappings are restored.
                SetupInputColumnsFromVirtualInputColumns(input)
                RemapColumnMappings(columnMappings)
            End If

        End Sub

        ''' <summary>
        ''' Whenever an upstream path is attached, all of its columns are selected and linked by
        ''' name.
        ''' </summary>
        Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
            SetupInputColumnsFromVirtualInputColumns(ComponentMetaData.InputCollection.GetObjectByID(inputID))
        End Sub

        ''' <summary>
        ''' Selects each virtual column as a read-only input column and links it to the external
        ''' column with exactly the same name. When no such column exists, the lookup throws, the
        ''' exception is swallowed and the column stays unlinked, so GetMappedInputColumns skips it.
        ''' </summary>
        Private Sub SetupInputColumnsFromVirtualInputColumns(ByVal inputMain As IDTSInput100)
            Dim pVI As IDTSVirtualInput100 = inputMain.GetVirtualInput()

            For Each vColumn As IDTSVirtualInputColumn100 In pVI.VirtualInputColumnCollection

                Dim inputColumn As IDTSInputColumn100 = SetUsageType(inputMain.ID, pVI, vColumn.LineageID, DTSUsageType.UT_READONLY)

                Try
                    Dim externalMetadata As IDTSExternalMetadataColumn100 = inputMain.ExternalMetadataColumnCollection(inputColumn.Name)
                    inputColumn.ExternalMetadataColumnID = externalMetadata.ID

                Catch
                End Try

            Next

        End Sub

        ''' <summary>
        ''' Prepares all per-run state before rows arrive and requires AcquireConnections to have
        ''' set _mService. Missing error output columns are ignored and leave their indexes at -1.
        ''' </summary>
        Public Overrides Sub PreExecute()

            MyBase.PreExecute()

            If ComponentMetaData.Name.EndsWith("--DEBUG", StringComparison.OrdinalIgnoreCase) Then _mDebugMode = True

            Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)
            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)

            Try
                ' Output index 0 is the error output created first in ProvideComponentProperties.
                ' Because the outputs are synchronous, their columns live in the input buffer and
                ' are found there by lineage id.
                _mErrorIndex = BufferManager.FindColumnByLineageID(input.Buffer, output.OutputColumnCollection("ErrorDescription").LineageID)
            Catch ex As Exception
            End Try

            Try
                _mIndexId = BufferManager.FindColumnByLineageID(input.Buffer, output.OutputColumnCollection("Id").LineageID)
            Catch ex As Exception
            End Try

            Dim mappedInputColumns As List(Of IDTSInputColumn100) = GetMappedInputColumns()
            Dim count As Integer = mappedInputColumns.Count

            ' When nothing is mapped, count is zero and both arrays are empty.
            SetupFromMappedColumns(input, mappedInputColumns, count)

            _mXmlDoc = New XmlDocument()
            _mBatchSize = Convert.ToInt32(ComponentMetaData.CustomPropertyCollection("BatchSize").Value)

            Dim objectName As String = ComponentMetaData.CustomPropertyCollection("DestinationObjectName").Value

            ' Lead and Case use a named assignment rule; Account uses a territory assignment rule,
            ' and only for updates.
            If objectName.Equals("LEAD", StringComparison.OrdinalIgnoreCase) OrElse objectName.Equals("CASE", StringComparison.OrdinalIgnoreCase) Then
                SetupAssignmentRules(objectName)
            End If

            If objectName.Equals("ACCOUNT", StringComparison.OrdinalIgnoreCase) And Action = Enums.SalesForceActionTypesEnum.Update Then
                SetupTerritoryAssignmentRules(objectName)
            End If


            ' With allOrNone False, Salesforce saves the valid records of a call and reports
            ' failures per record, which is what lets ProcessSaveResult route each row on its own.
            Dim def As New AllOrNoneHeader()
            def.allOrNone = False
            _mService.AllOrNoneHeaderValue = def

            SetupSuccessOutputVars()

        End Sub

        ''' <summary>
        ''' Escapes backslashes before quotes so that the backslash added for a quote is not
        ''' doubled. For example, it's becomes it\'s, whereas escaping quotes first would give
        ''' it\\'s and end the literal early.
        ''' </summary>
        Private Shared Function EscapeSoqlLiteral(ByVal value As String) As String
            Return value.Replace("\", "\\").Replace("'", "\'")
        End Function

        ''' <summary>
        ''' Looks up the Id stored in AssignmentRuleId among the object's territory assignment
        ''' rules. A found Id goes into the header; otherwise the header asks for the default rule.
        ''' An empty Id leaves the service without a header, and no path raises an error.
        ''' </summary>
        Private Sub SetupTerritoryAssignmentRules(ByVal objectName As String)
            If Not ComponentMetaData.CustomPropertyCollection("AssignmentRuleId") Is Nothing Then
                Dim assignmentRuleId As String = ComponentMetaData.CustomPropertyCollection("AssignmentRuleId").Value
                Dim assignmentRuleName As String = ComponentMetaData.CustomPropertyCollection("AssignmentRule").Value

                If Not String.IsNullOrEmpty(assignmentRuleId) Then
                    ' if they set it to empty then we want to skip
                    Dim assignmentRuleHeader As AssignmentRuleHeader = New AssignmentRuleHeader()
                    If _mDebugMode Then
                        ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - Setting Territory Assignment Rule To " & assignmentRuleId, "", 0, False)
                        ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - Executing query - " & String.Format(CultureInfo.InvariantCulture, "select Id from ObjectTerritory2AssignmentRule where Id = '{0}' and objectType = '{1}'", EscapeSoqlLiteral(assignmentRuleId), objectName), "", 0, False)
                    End If

                    ' The debug trace above is built from the same query template, so keep the two
                    ' identical when editing.
                    Dim qr = CType(_mService, GzipSforceService).RunQuery(String.Format(CultureInfo.InvariantCulture, "select Id from ObjectTerritory2AssignmentRule where Id = '{0}' and objectType = '{1}'", EscapeSoqlLiteral(assignmentRuleId), objectName)) 'do query to ensure that it exists
                    If qr.size = 0 Then
                        If _mDebugMode Then
                            ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - Assignment Rule Named '" & assignmentRuleName & "' with Id '" & assignmentRuleId & "' does not exist. Using current active assignment rule", "", 0, False)
                        End If
                        assignmentRuleHeader.useDefaultRule = New System.Nullable(Of Boolean)(True)
                    Else
                        assignmentRuleHeader.assignmentRuleId = qr.records(0).Id
                    End If

                    ' The header is stored on the service instance, so it accompanies every later
                    ' call made through it during this run.
                    _mService.AssignmentRuleHeaderValue = assignmentRuleHeader 'do not throw error
                End If
            End If
        End Sub

        ''' <summary>
        ''' Follows the same flow as SetupTerritoryAssignmentRules, except that AssignmentRule holds
        ''' a rule name looked up by Name and object type. The literal "[No Assignment Rule]" is
        ''' treated like an empty value and skips the header.
        ''' </summary>
        Private Sub SetupAssignmentRules(ByVal objectName As String)
            If Not ComponentMetaData.CustomPropertyCollection("AssignmentRule") Is Nothing Then
                Dim assignmentRuleId As String = ComponentMetaData.CustomPropertyCollection("AssignmentRule").Value
                If Not String.IsNullOrEmpty(assignmentRuleId) AndAlso assignmentRuleId <> "[No Assignment Rule]" Then
                    ' if they set it to empty then we want to skip
                    Dim assignmentRuleHeader As AssignmentRuleHeader = New AssignmentRuleHeader()
                    If _mDebugMode Then
                        ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - Setting Assignment Rule To " & assignmentRuleId, "", 0, False)
                        ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - Executing query - " & String.Format(CultureInfo.InvariantCulture, "select Id from AssignmentRule where Name = '{0}' and SobjectType = '{1}'", EscapeSoqlLiteral(assignmentRuleId), objectName), "", 0, False)
                    End If

                    Dim qr = CType(_mService, GzipSforceService).RunQuery(String.Format(CultureInfo.InvariantCulture, "select Id from AssignmentRule where Name = '{0}' and SobjectType = '{1}'", EscapeSoqlLiteral(assignmentRuleId), objectName)) 'do query to ensure that it exists

                    If qr.size = 0 Then
                        If _mDebugMode Then
                            ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - Assignment Rule '" & assignmentRuleId & "' does not exist. Using current active assignment rule", "", 0, False)
                        End If
                        assignmentRuleHeader.useDefaultRule = New System.Nullable(Of Boolean)(True)
                    Else
                        ' The first returned record is used; if several rules share the name,
                        ' whichever the query lists first wins.
                        assignmentRuleHeader.assignmentRuleId = qr.records(0).Id
                    End If

                    _mService.AssignmentRuleHeaderValue = assignmentRuleHeader 'do not throw error
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the per-run column maps in the order of the mapped-column list, sizing both
        ''' arrays to count so that index i refers to the same column in each. A column enters
        ''' _mExternalIdFields only when its ExternalID property is set; its ReferenceType and
        ''' RelationshipName are then read from the same external column.
        ''' </summary>
        Private Sub SetupFromMappedColumns(ByVal input As IDTSInput100, ByVal mappedInputColumns As List(Of IDTSInputColumn100), ByVal count As Integer)
            ReDim _mInputNames(count - 1)
            ReDim _mInputIds(count - 1)

            _mExternalIdFields = New Dictionary(Of String, FieldExternalId)
            For i As Integer = 0 To count - 1
                Dim column As IDTSInputColumn100 = mappedInputColumns(i)

                Dim externalColumn As IDTSExternalMetadataColumn100 = input.ExternalMetadataColumnCollection.GetObjectByID(column.ExternalMetadataColumnID)

                _mInputNames(i) = externalColumn.Name
                ' Turns the column's lineage id into its buffer position, which is the index
                ' ProcessInput uses to read values.
                _mInputIds(i) = BufferManager.FindColumnByLineageID(input.Buffer, column.LineageID)

                Dim externalIdColumn As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(externalColumn.CustomPropertyCollection, "ExternalID")

                If externalIdColumn Is Nothing OrElse String.IsNullOrEmpty(externalIdColumn.Value) Then
                    Continue For
                End If

                Dim externalId As New FieldExternalId()
                externalId.ExternalId = externalIdColumn.Value
                externalId.ReferenceType = SharedMethods.GetCustomPropertyInCollection(externalColumn.CustomPropertyCollection, "ReferenceType").Value
                externalId.RelationshipName = SharedMethods.GetCustomPropertyInCollection(externalColumn.CustomPropertyCollection, "RelationshipName").Value
                ' Dictionary.Add throws if two mapped columns resolve to the same external column
                ' name.
                _mExternalIdFields.Add(externalColumn.Name, externalId)

            Next

        End Sub

        ''' <summary>
        ''' Resolves the success output id and its two column indexes. Legacy mode returns early,
        ''' and any exception is swallowed, so in both cases _successOutputId keeps its initial -1
        ''' and no row reaches the success output.
        ''' </summary>
        Private Sub SetupSuccessOutputVars()
            Try

                _useLegacyOutputMode = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("UseLegacyOutputMode").Value)

                If _useLegacyOutputMode = True Then
                    Return ' no need to setup
                End If

                Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)
                ' Index 1 is the success output, as created in ProvideComponentProperties or
                ' UpgradeToV6.
                Dim successOutput As IDTSOutput100 = ComponentMetaData.OutputCollection(1)


                If input Is Nothing OrElse successOutput Is Nothing Then
                    Return
                End If

                _successOutputId = successOutput.ID
                _successOutputIndexColumnId = BufferManager.FindColumnByLineageID(input.Buffer, successOutput.OutputColumnCollection("SalesForceId").LineageID)

                _rowResultColumnIndex = BufferManager.FindColumnByLineageID(input.Buffer, successOutput.OutputColumnCollection("RowResult").LineageID)

            Catch

            End Try
        End Sub

        ''' <summary>
        ''' A column counts as mapped when it is linked to an external column, either by
        ''' SetupInputColumnsFromVirtualInputColumns or by the user; unlinked columns have an id of
        ''' 0.
        ''' </summary>
        Private Function GetMappedInputColumns() As List(Of IDTSInputColumn100)
            Dim returnValue As List(Of IDTSInputColumn100) = New List(Of IDTSInputColumn100)
            For Each inputColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                ' if it has an external column associated with it
                ' then it has been mapped
                If inputColumn.ExternalMetadataColumnID > 0 Then
                    returnValue.Add(inputColumn)
                End If
            Next
            Return returnValue
        End Function

        ''' <summary>
        ''' Releases the per-run arrays and the XML factory and disposes the bulk job, so the next
        ''' execution builds a fresh one in CreateBulkSalesforceJob.
        ''' </summary>
        Public Overrides Sub PostExecute()
            MyBase.PostExecute()

            _mInputNames = Nothing
            _mInputIds = Nothing
            _mXmlDoc = Nothing

            If Not _bulkJob Is Nothing Then
                _bulkJob.Dispose()
                _bulkJob = Nothing
            End If

        End Sub


        ''' <summary>
        ''' Converts the current buffer row into an sObject whose Any array holds one element per
        ''' mapped field, in _mInputNames order. Null values are listed in fieldsToNull instead, and
        ''' their slots in the array stay Nothing. Images become base64, text blobs become strings,
        ''' dates use fixed patterns, and all other values are converted with the invariant culture.
        ''' </summary>
        Private Function GetSobjectToInsert(ByVal buffer As PipelineBuffer) As sObject
            If _mDebugMode Then
                ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - Calling GetsObjectToInsert", "", 0, False)
            End If

            Dim so As New sObject
            Dim NumFields As Integer = _mInputNames.Length
            Dim xmlElements(NumFields - 1) As XmlElement
            Dim fieldsToNull As New ArrayList()
            For i As Integer = 0 To NumFields - 1
                Dim te As XmlElement
                Dim inputName As String = _mInputNames(i)
                Dim bufferColumnIndex As Integer = _mInputIds(i)

                ' Both checks are made, so a value that reads back as DBNull is also treated as
                ' null.
                If Not buffer.IsNull(bufferColumnIndex) AndAlso Not buffer(bufferColumnIndex).Equals(DBNull.Value) Then
                    Dim value As String
                    Dim rawValue As Object = buffer(bufferColumnIndex)

                    Dim blobColumn As BlobColumn = TryCast(rawValue, BlobColumn)

                    If blobColumn IsNot Nothing Then
                        Select Case blobColumn.ColumnInfo.DataType
                            Case DataType.DT_IMAGE
                                ' Binary blob content is sent as base64 text.
                                value = Convert.ToBase64String(blobColumn.GetBlobData(0, CInt(blobColumn.Length)))
                                Exit Select
                            Case DataType.DT_TEXT, DataType.DT_NTEXT
                                value = buffer.GetString(bufferColumnIndex)
                                Exit Select
                            Case Else
                                Throw New Exception("Unhandled long data.")
                        End Select
                    Else

                        Select Case buffer.GetColumnInfo(bufferColumnIndex).DataType
                            Case DataType.DT_DATE, DataType.DT_DBTIMESTAMP
                                ' T and Z are not format specifiers here and are emitted
                                ' literally; the time is written as read from the buffer, with no
                                ' time zone conversion.
                                value = Convert.ToDateTime(buffer.GetDateTime(bufferColumnIndex)).ToString("yyyy-MM-ddTHH:mm:ssZ", CultureInfo.InvariantCulture)

                            Case DataType.DT_DBDATE
                                ' "s" produces the sortable yyyy-MM-ddTHH:mm:ss form.
                                value = Convert.ToDateTime(rawValue).ToString("s")

                            Case Else
                                value = Convert.ToString(rawValue, CultureInfo.InvariantCulture)
                        End Select
                    End If

                    ' For a reference field with an external id, the element is named after the
                    ' relationship and contains a type element for the referenced object plus a
                    ' child named after the external-id field that holds the value. For
                    ' relationship Account, type Account, external id Code and value 42, this
                    ' gives <Account><type>Account</type><Code>42</Code></Account>.
                    If _mExternalIdFields.ContainsKey(inputName) Then
                        Dim externalId As FieldExternalId = _mExternalIdFields(inputName)
                        te = _mXmlDoc.CreateElement(externalId.RelationshipName)
                        Dim type As XmlElement = _mXmlDoc.CreateElement("type")
                        type.InnerText = externalId.ReferenceType
                        te.AppendChild(type)
                        Dim xid As XmlElement = _mXmlDoc.CreateElement(externalId.ExternalId)
                        xid.InnerText = value
                        te.AppendChild(xid)

                    Else
                        te = _mXmlDoc.CreateElement(inputName)
                        te.InnerText = value
                        ' InnerText escapes the value, and the pattern then deletes hexadecimal
                        ' character references such as &#x1;, &#xD;, &#x1F; or &#x7F;. References
                        ' for tab (9) and line feed (A) are not matched and are kept.
                        te.InnerXml = Regex.Replace(te.InnerXml, "&#x(0?[0-8B-F]|1[0-9A-F]|7F);", "") 'remove all invalid xml
                    End If
                    xmlElements(i) = te

                Else
                    fieldsToNull.Add(inputName)
                End If

            Next

            so.Any = xmlElements
            ' The service is told to clear the fields named here; their slots in Any remain
            ' Nothing.
            so.fieldsToNull = CType(fieldsToNull.ToArray(GetType(String)), String())
            Return so
        End Function

        ''' <summary>
        ''' Builds one sObject per row and sends the list whenever it reaches _mBatchSize.
        ''' SendDataToSalesForce clears the list, so it refills from empty. The remainder is sent
        ''' with -1, so the buffer position is not restored afterwards. With BatchSize 200 and 450
        ''' rows, the calls send 200, 200 and 50 records, and the function returns 450.
        ''' </summary>
        Private Function ProcessNormalMode(ByVal buffer As PipelineBuffer) As UInt32
            Dim sObjectList As New ArrayList
            Dim returnValue As UInt32 = 0

            Dim objectName As String = ComponentMetaData.CustomPropertyCollection("DestinationObjectName").Value

            While buffer.NextRow()
                Dim record As sObject = GetSobjectToInsert(buffer)
                record.type = objectName
                sObjectList.Add(record)

                If sObjectList.Count >= _mBatchSize Then

                    ' Passing CurrentRow lets ProcessSaveResult, which moves the cursor back over
                    ' the batch to direct its rows, return it here before NextRow continues.
                    returnValue += SendDataToSalesForce(buffer, sObjectList, buffer.CurrentRow)

                End If
            End While


            'process left over records from the buffer i.e < _mBatchSize
            returnValue += SendDataToSalesForce(buffer, sObjectList, -1)

            Return returnValue

        End Function

        ''' <summary>
        ''' Batches like ProcessNormalMode, but each row is added to the bulk job as an array of raw
        ''' values, and the job itself counts pending records. The job is created only when a row
        ''' arrives, so an empty buffer sends nothing. The final call with -1 flushes whatever is
        ''' still pending.
        ''' </summary>
        Private Function ProcessBulkMode(ByVal buffer As PipelineBuffer) As UInt32
            Dim totalRecordsProcessed As UInt32 = 0

            Dim batchSize As Integer = Convert.ToInt32(ComponentMetaData.CustomPropertyCollection("BatchSize").Value)
            Dim inputCount As Integer = _mInputNames.Length

            Dim objectName As String = ComponentMetaData.CustomPropertyCollection("DestinationObjectName").Value

            ' A single array is allocated and refilled for every row.
            Dim row(inputCount - 1) As Object
            Dim bulkJob As SalesForceBulkJob = Nothing

            While buffer.NextRow()
                If bulkJob Is Nothing Then
                    bulkJob = CreateBulkSalesforceJob()
                End If

                For rowNumber As Integer = 0 To inputCount - 1
                    Dim bufferColumnIndex As Integer = _mInputIds(rowNumber)
                    Dim value As Object = buffer(bufferColumnIndex)
                    Dim blobColumn As BlobColumn = TryCast(value, BlobColumn)

                    If blobColumn IsNot Nothing Then
                        Select Case blobColumn.ColumnInfo.DataType
                            Case DataType.DT_IMAGE
                                ' Attachments keep their bytes as a byte array; every other object
                                ' gets base64 text.
                                If Not objectName.ToUpper(CultureInfo.InvariantCulture) = "ATTACHMENT" Then
                                    value = Convert.ToBase64String(blobColumn.GetBlobData(0, Convert.ToInt32(blobColumn.Length)))
                                Else
                                    ' Note its not clear if the bulk api supports in setting base64 string for attachments
                                    ' in regular mode we must get it as a byte array, so for consistency we will just assume the same for bulk mode
                                    ' until a user requests the feature to be changed
                                    value = blobColumn.GetBlobData(0, Convert.ToInt32(blobColumn.Length))
                                End If
                                Exit Select
                            Case DataType.DT_TEXT, DataType.DT_NTEXT
                                value = buffer.GetString(bufferColumnIndex)
                                Exit Select
                            Case Else
                                Throw New Exception("Unhandled long data.")
                        End Select
                    Else
                        ' Non-blob values keep their native buffer type, unlike normal mode, which
                        ' converts each one to a string.
                        value = buffer(bufferColumnIndex)
                    End If

                    row(rowNumber) = value
                Next

                bulkJob.AddRowDataToJob(row)

                ' Sends as soon as the job's pending count reaches BatchSize, passing CurrentRow
                ' so the read loop can resume after results are routed.
                If CType(bulkJob.RecordsCount, Long) >= batchSize Then
                    totalRecordsProcessed += SendBulkDataToSalesForce(buffer, buffer.CurrentRow)
                End If
            End While

            Return totalRecordsProcessed + SendBulkDataToSalesForce(buffer, -1)

        End Function

        ''' <summary>
        ''' Sends the pending rows as one batch and returns how many were sent, or 0 when there is
        ''' no job or nothing pending. With monitoring on, it waits for completion and parses the
        ''' result CSV. With monitoring off, it builds one SaveResult with an empty Id per record,
        ''' so each row is routed as a success with a blank Id.
        ''' </summary>
        Private Function SendBulkDataToSalesForce(ByVal buffer As PipelineBuffer, ByVal currentRow As Integer) As UInt32
            Dim RecordsToInsert As UInt32 = 0
            If Not _bulkJob Is Nothing AndAlso CType(_bulkJob.RecordsCount, Long) > 0 Then
                RecordsToInsert = _bulkJob.RecordsCount
                Dim batchId As String = _bulkJob.SendBatch()
                ' The upper bound is RecordsToInsert - 1, which gives exactly one slot per sent
                ' record.
                Dim results() As Object = New Object(Convert.ToInt32(RecordsToInsert - 1)) {}

                If SalesforceBulkJobMonitorJob Then
                    Dim state As BatchStatus = MonitorBatchUntilDone(batchId)
                    If state.State = BatchCompletedStatus Then
                        Dim retValue As String = _bulkJob.GetBatchResults(batchId)
                        results = GetSaveResultFromBatchResults(retValue)
                    ElseIf state.State = BatchFailedStatus OrElse state.State = BatchNotProcessedStatus Then
                        ' Failed and Not Processed batches end the run with an exception, which
                        ' ProcessInput turns into error events.
                        Throw New SalesForceBulkJobFailedException(String.Format(CultureInfo.InvariantCulture, "The bulk job failed with a status of '{0}'. Status message returned from salesforce was '{1}'.", state.State, state.StateMessage))
                    End If
                Else
                    For i As Integer = 0 To Convert.ToInt32(RecordsToInsert - 1)
                        results(i) = New SaveResult()
                        CType(results(i), SaveResult).id = String.Empty
                    Next
                End If

                ProcessSaveResult(buffer, results, currentRow)

            End If

            Return RecordsToInsert

        End Function

        ''' <summary>
        ''' Turns the bulk result CSV into one result object per record, in result order. It picks
        ''' SaveResult, UpsertResult or DeleteResult from Action, so ProcessSaveResult sees the same
        ''' types as in normal mode. Flags are true only for the exact lowercase text "true". A
        ''' failed record gets a single Error carrying the CSV error text, with its status code left
        ''' at its default; a successful one gets the Id.
        ''' </summary>
        Private Function GetSaveResultFromBatchResults(ByVal results As String) As Object()
            Dim sr As New StringReader(results)
            Dim dr As New DelimitedReader(sr, True, ","c)
            Dim ret As New List(Of Object)
            While dr.ReadNextRecord()
                Select Case Action
                    Case Enums.SalesForceActionTypesEnum.Insert, Enums.SalesForceActionTypesEnum.Update
                        Dim sr2 As New SaveResult()
                        sr2.success = dr(CsvResultSuccessColumn) = "true"
                        If Not sr2.success Then
                            Dim sfe As New [Error]()
                            sfe.message = dr(CsvResultErrorColumn)
                            sr2.errors = New [Error]() {sfe}
                        Else
                            sr2.id = dr(CsvResultIdColumn)
                        End If
                        ret.Add(sr2)

                    Case Enums.SalesForceActionTypesEnum.Upsert
                        Dim ur As New UpsertResult()
                        ur.created = dr(CsvResultCreatedColumn) = "true"
                        ur.success = dr(CsvResultSuccessColumn) = "true"
                        If Not ur.success Then
                            Dim sfe As New [Error]()
                            sfe.message = dr(CsvResultErrorColumn)
                            ur.errors = New [Error]() {sfe}
                        Else
                            ur.id = dr(CsvResultIdColumn)
                        End If
                        ret.Add(ur)

                    Case Enums.SalesForceActionTypesEnum.Delete
                        Dim dr2 As New DeleteResult()
                        dr2.success = dr(CsvResultSuccessColumn) = "true"
                        If Not dr2.success Then
                            Dim sfe As New [Error]()
                            sfe.message = dr(CsvResultErrorColumn)
                            dr2.errors = New [Error]() {sfe}
                        Else
                            dr2.id = dr(CsvResultIdColumn)
                        End If
                        ret.Add(dr2)
                End Select
            End While
            Return ret.ToArray
        End Function

        ''' <summary>
        ''' Creates and initializes the bulk job on first use and returns the same instance
        ''' afterwards. Column headers follow _mInputNames order, which must match the order in
        ''' which ProcessBulkMode fills each row array. An external-id reference column becomes
        ''' "RelationshipName.ExternalId"; for example, Account and Code give "Account.Code".
        ''' </summary>
        Private Function CreateBulkSalesforceJob() As SalesForceBulkJob
            If _bulkJob Is Nothing Then

                ' tls1.2 fix
                System.Net.WebRequest.RegisterPrefix("https://", New GarbeNix.Common.Wrappers.Tls12WebRequestCreate())

                ' RegisterPrefix above changes how every https WebRequest in the process is
                ' created from then on, not only the requests for this job.
                _bulkJob = New SalesForceBulkJob(_mService)

                ' Check if the destination columns are external ids

                Dim inputCount As Integer = _mInputNames.Length
                Dim inputColumns(inputCount - 1) As String

                For i As Integer = 0 To inputCount - 1
                    Dim inputColumnName As String = _mInputNames(i)
                    If _mExternalIdFields.ContainsKey(inputColumnName) Then
                        Dim externalId As FieldExternalId = _mExternalIdFields(inputColumnName)
                        inputColumnName = String.Format(CultureInfo.CurrentCulture, "{0}.{1}", externalId.RelationshipName, externalId.ExternalId)
                    End If
                    inputColumns(i) = inputColumnName
                Next

                ' Only BulkZip turns on zip packaging; plain Bulk passes False.
                Dim isBulkUsingZip As Boolean = (DestinationMode = Enums.SalesForceDestinationMode.BulkZip)

                _bulkJob.InitalizeBulkJob(Action, _
                                          ComponentMetaData.CustomPropertyCollection("DestinationObjectName").Value, _
                                          inputColumns, _
                                          UpsertExternalId, _
                                          isBulkUsingZip, _
                                          UseFileAsBuffer, _
                                          BulkModeTemporaryDirectory, _
                                          SalesforceBulkJobConcurrencyMode)
            End If
            Return _bulkJob
        End Function

        ''' <summary>
        ''' Handles each buffer by dispatching on DestinationMode, then adds the processed row count
        ''' to a pipeline performance counter. Any exception, including one raised for a failed row
        ''' under the fail-component disposition, is reported as error events and rethrown. Debug
        ''' mode reports the full exception text, otherwise only its message.
        ''' </summary>
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)

            Try
                If _mDebugMode Then
                    ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - Calling ProcessInput", "", 0, False)
                End If

                Dim rowsProcessed As UInt32

                ' Any mode other than Normal, meaning Bulk or BulkZip, takes the bulk path.
                If DestinationMode = Enums.SalesForceDestinationMode.Normal Then
                    rowsProcessed = ProcessNormalMode(buffer)
                Else
                    rowsProcessed = ProcessBulkMode(buffer)
                End If

                ComponentMetaData.IncrementPipelinePerfCounter(103, rowsProcessed)
            Catch ex As Exception
                If _mDebugMode Then
                    ErrorSupport.FireErrorWithArgs(-1073548540, False, ex.ToString())
                    ErrorSupport.FireErrorWithArgs(-1071607559, False, ComponentMetaData.IdentificationString)
                    Throw New PipelineComponentHResultException(-1071607559)
                Else
                    ErrorSupport.FireErrorWithArgs(-1073548540, False, ex.Message)
                    ErrorSupport.FireErrorWithArgs(-1071607559, False, ComponentMetaData.IdentificationString)
                    Throw New PipelineComponentHResultException(-1071607559)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Polls the batch once a second while it is InProgress or Queued and returns the first
        ''' other status for the caller to inspect.
        ''' </summary>
        Private Function MonitorBatchUntilDone(ByVal batchId As String) As BatchStatus
            Dim batchStatus As BatchStatus = _bulkJob.GetBatchStatus(batchId)
            While batchStatus.State = BatchProcessingStatus OrElse batchStatus.State = BatchedQueuedStatus
                Thread.Sleep(1000)
                batchStatus = _bulkJob.GetBatchStatus(batchId)
            End While
            Return batchStatus
        End Function

        ''' <summary>
        ''' Sends a list of sObjects to SalesForce. Returns the number of records sent to Salesforce
        ''' </summary>
        ''' <param name="buffer"></param>
        ''' <param name="records"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SendDataToSalesForce(ByVal buffer As PipelineBuffer, ByVal records As ArrayList, ByVal currentRow As Integer) As UInt32
            If _mDebugMode Then
                ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - Calling SendDataToSalesForce", "", 0, False)
            End If

            Dim retVal As UInt32 = 0

            If records.Count > 0 Then
                Dim sArray() As sObject = CType(records.ToArray(GetType(sObject)), sObject())

                Select Case Action
                    Case Enums.SalesForceActionTypesEnum.Insert
                        Dim sr() As SaveResult = CType(_mService, GzipSforceService).RunCreate(sArray)
                        retVal = ProcessSaveResult(buffer, sr, currentRow)

                    Case Enums.SalesForceActionTypesEnum.Update
                        Dim ur() As SaveResult = CType(_mService, GzipSforceService).RunUpdate(sArray)
                        retVal = ProcessSaveResult(buffer, ur, currentRow)

                    Case Enums.SalesForceActionTypesEnum.Delete
                        Dim count As Integer = sArray.Length
                        Dim ids(count - 1) As String
                        For a As Integer = 0 To count - 1
                            ' Delete sends only the text of each sObject's first element as the
                            ' Id. In delete mode, the id field is the only external column
                            ' available, so it is the only field that can be mapped.
                            ids(a) = sArray(a).Any(0).InnerText
                        Next

                        Dim dr() As DeleteResult = CType(_mService, GzipSforceService).RunDelete(ids)
                        retVal = ProcessSaveResult(buffer, dr, currentRow)

                    Case Enums.SalesForceActionTypesEnum.Upsert
                        ' Upsert matches existing records on the field named by UpsertExternalID.
                        Dim ur() As UpsertResult = CType(_mService, GzipSforceService).RunUpsert(UpsertExternalId, sArray)
                        retVal = ProcessSaveResult(buffer, ur, currentRow)

                End Select

                records.Clear()
            End If

            Return retVal
        End Function

        ''' <summary>
        ''' Matches results to buffer rows by position. It moves the cursor back to the first row of
        ''' the batch, then for each result in order writes the Id, routes the row and advances. It
        ''' returns the number of results handled, because the loop variable ends at srCount. A
        ''' currentRow other than -1 is restored at the end so the caller's read loop resumes there.
        ''' </summary>
        Private Function ProcessSaveResult(ByVal buffer As PipelineBuffer, ByVal sr As Object(), ByVal currentRow As Integer) As UInt32


            If _mDebugMode Then
                ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - Calling ProcessSaveResult", "", 0, False)
            End If

            Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)

            Dim srCount As Integer = sr.Length
            Dim builder As New StringBuilder()

            Dim errorOutput As Integer = -1
            Dim errorOutputIndex As Integer = -1

            Try
                ' With batch size 200, after the 200th row CurrentRow is 199, and 199 - 200 is
                ' negative, so the cursor goes to 0. After the 400th row it is 399, and 399 - 199
                ' gives 200, the first row of the second batch. If setting the position throws,
                ' the cursor falls back to the last srCount rows of the buffer.
                If (buffer.CurrentRow - srCount) < 0 Then buffer.CurrentRow = 0 Else buffer.CurrentRow = buffer.CurrentRow - (srCount - 1)
            Catch ex As Exception
                buffer.CurrentRow = buffer.RowCount - srCount
            End Try

            Dim resultType As SalesForceResultEnum = SalesForceResultEnum.SaveResult

            ' The result type is taken from the first element only, so every element must be of
            ' that type for the casts below to succeed.
            If (TypeOf sr(0) Is SaveResult) Then resultType = SalesForceResultEnum.SaveResult
            If (TypeOf sr(0) Is DeleteResult) Then resultType = SalesForceResultEnum.DeleteResult
            If (TypeOf sr(0) Is UpsertResult) Then resultType = SalesForceResultEnum.UpsertResult

            Dim i As Integer
            For i = 0 To srCount - 1
                Dim datResult As Object = sr(i)
                Dim id As String = String.Empty
                Dim statusCode As Integer = -1
                Dim rowResult As String = String.Empty
                Dim errors() As [Error] = Nothing

                Select Case resultType
                    Case SalesForceResultEnum.SaveResult
                        Dim datResult2 As SaveResult = CType(datResult, SaveResult)
                        id = datResult2.id
                        errors = datResult2.errors
                        ' An Action value of 0 labels a successful save INSERTED and any other
                        ' value labels it UPDATED; a failed result gets an empty label.
                        If Me.Action = 0 Then
                            rowResult = IIf(datResult2.success = True, "INSERTED", "").ToString
                        Else
                            rowResult = IIf(datResult2.success = True, "UPDATED", "").ToString
                        End If
                        Exit Select
                    Case SalesForceResultEnum.DeleteResult
                        Dim datResult2 As DeleteResult = CType(datResult, DeleteResult)
                        id = datResult2.id
                        errors = datResult2.errors
                        rowResult = IIf(datResult2.success = True, "DELETED", "").ToString
                        Exit Select
                    Case SalesForceResultEnum.UpsertResult
                        Dim datResult2 As UpsertResult = CType(datResult, UpsertResult)
                        id = datResult2.id
                        errors = datResult2.errors
                        ' Upsert labels depend only on the created flag: INSERTED when a record
                        ' was created, otherwise UPDATED.
                        rowResult = IIf(datResult2.created = True, "INSERTED", "UPDATED").ToString
                        Exit Select
                End Select
                ' All outputs are synchronous and share this buffer row, so the Id written here is
                ' present when the row is redirected to the error output.
                If _mIndexId <> -1 Then
                    buffer.Item(_mIndexId) = id
                End If

                ' A result with no errors array counts as a success.
                If errors Is Nothing Then
                    If _useLegacyOutputMode Then
                        If input.ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow Then
                            GetErrorOutputInfo(errorOutput, errorOutputIndex)
                            buffer.DirectErrorRow(errorOutput, statusCode, _mErrorIndex)
                        End If
                    Else
                        ' Successful rows go to the success output with SalesForceId and RowResult
                        ' set. When SetupSuccessOutputVars did not resolve the output, they are
                        ' not directed anywhere.
                        If _successOutputId <> -1 Then
                            buffer.Item(_successOutputIndexColumnId) = id
                            buffer.Item(_rowResultColumnIndex) = rowResult
                            buffer.DirectRow(_successOutputId)
                        End If
                    End If
                Else
                    ProcessSalesforceErrors(buffer, errors, input, errorOutput, errorOutputIndex, builder)
                End If
                ' Moves to the next batch row so that result i+1 applies to the row after row i.
                buffer.NextRow()
            Next

            If currentRow > -1 Then buffer.CurrentRow = currentRow

            Return CType(i, UInt32)
        End Function

        ''' <summary>
        ''' Joins all errors into one description and uses the first error's status code as the
        ''' error code. Redirect writes the description, cut to the 1024-character column width, and
        ''' sends the row to the error output. Fail-component adds the 1-based row number and the
        ''' description to the builder, fires it as an error and throws. Any other disposition
        ''' leaves the row alone.
        ''' </summary>
        Private Sub ProcessSalesforceErrors(ByVal buffer As PipelineBuffer, ByVal errors As [Error](), ByVal input As IDTSInput100, ByRef errorOutputId As Integer, ByRef errorOutputIndex As Integer, ByVal builder As StringBuilder)
            Dim errorDescription As String = GetErrorFromSalesForceError(errors)
            Dim statusCode As Integer
            GetErrorOutputInfo(errorOutputId, errorOutputIndex)
            statusCode = Convert.ToInt32(errors(0).statusCode)
            ' A status code that converts to 0 is reported as -1, and any other value is passed on
            ' unchanged.
            statusCode = Convert.ToInt32(IIf(statusCode = 0, -1, statusCode))
            Select Case input.ErrorRowDisposition
                Case DTSRowDisposition.RD_RedirectRow
                    If _mErrorIndex <> -1 Then
                        buffer.Item(_mErrorIndex) = Left(errorDescription, 1024)
                        buffer.DirectErrorRow(errorOutputId, statusCode, _mErrorIndex)
                        If _mDebugMode Then
                            ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - ErrorCode is " & statusCode.ToString(CultureInfo.InvariantCulture), "", 0, False)
                            ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - ErrorOutputId is " & errorOutputId.ToString(CultureInfo.InvariantCulture), "", 0, False)
                            ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - Row Error Description was " & errorDescription, "", 0, False)
                        End If
                    End If
                Case DTSRowDisposition.RD_FailComponent
                    ' CurrentRow is zero-based, so the fifth buffer row, at CurrentRow 4, is
                    ' reported as "(5)".
                    builder.Append(ControlChars.CrLf).Append(String.Format(CultureInfo.InvariantCulture, "({0}) ", buffer.CurrentRow + 1)).Append(errorDescription)
                    ErrorSupport.FireErrorWithArgs(-1073548540, False, builder.ToString())
                    Throw New PipelineComponentHResultException(-1073548540)
            End Select
        End Sub

        ''' <summary>
        ''' Concatenates "message [STATUS: code]" for each error with no separator between entries;
        ''' errors A and B give "A [STATUS: X]B [STATUS: Y]".
        ''' </summary>
        Private Function GetErrorFromSalesForceError(ByVal errors() As [Error]) As String
            If _mDebugMode Then
                ErrorSupport.FireInformation(0, ComponentMetaData.Name & " - Calling GetErrorFromSalesForceError", "", 0, False)
            End If
            Dim builder As New StringBuilder()
            For a As Integer = 0 To errors.Length - 1
                Dim salesForceError As [Error] = errors(a)
                Dim rowError As String = String.Format(CultureInfo.InvariantCulture, "{0} [STATUS: {1}]", salesForceError.message, salesForceError.statusCode)
                builder.Append(rowError)
            Next

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Adding or removing inputs, outputs or output columns is refused by firing an error and
        ''' throwing. This keeps the fixed shape of one input and two outputs that Validate checks.
        ''' </summary>
        Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As IDTSInput100
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611890, cancel)
            Throw New PipelineComponentHResultException(-1071611890)
        End Function

        Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputID As Integer) As IDTSOutput100
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611889, cancel)
            Throw New PipelineComponentHResultException(-1071611889)
        End Function

        Public Overrides Function InsertOutputColumnAt(ByVal outputID As Integer, ByVal outputColumnIndex As Integer, ByVal name As String, ByVal description As String) As IDTSOutputColumn100
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611879, cancel)
            Throw New PipelineComponentHResultException(-1071611879)
        End Function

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

        Public Overrides Sub DeleteOutputColumn(ByVal outputID As Integer, ByVal outputColumnID As Integer)
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611887, cancel)
            Throw New PipelineComponentHResultException(-1071611887)
        End Sub

        ''' <summary>
        ''' Checks the license, then the shape: anything other than one input and two outputs is
        ''' corrupt. It then checks for a destination object and a batch size in range, marking the
        ''' component broken otherwise. New metadata is requested when a connection exists but there
        ''' are no external columns, or when the upstream column count differs from the selected
        ''' input columns. Any exception is reported and returns broken.
        ''' </summary>
        Public Overrides Function Validate() As DTSValidationStatus
            ' The license check runs before the Try, so an exception from it is not turned into
            ' VS_ISBROKEN by the handler below.
            Licensing.CheckLicense("IsSalesforceDestinationEnabled")

            Try
                Dim pipelineResult As DTSValidationStatus = MyBase.Validate()

                If pipelineResult = DTSValidationStatus.VS_ISCORRUPT Then
                    Return pipelineResult
                End If

                If ComponentMetaData.InputCollection.Count <> 1 Then
                    Dim inputCancel As Boolean
                    ErrorSupport.FireErrorWithArgs(-1071636454, inputCancel, 1)
                    Return DTSValidationStatus.VS_ISCORRUPT
                End If

                If ComponentMetaData.OutputCollection.Count <> 2 Then
                    Dim outputCancel As Boolean
                    ErrorSupport.FireErrorWithArgs(-1071636456, outputCancel, 2)
                    Return DTSValidationStatus.VS_ISCORRUPT
                End If

                If String.IsNullOrEmpty(ComponentMetaData.CustomPropertyCollection("DestinationObjectName").Value.ToString()) Then
                    Dim objectCancel As Boolean
                    ErrorSupport.FireErrorWithArgs(-1071636414, objectCancel, "DestinationObjectName")
                    pipelineResult = DTSValidationStatus.VS_ISBROKEN
                End If

                ' For example, a batch size of 500 is accepted in Bulk or BulkZip, but in Normal
                ' mode it marks the component broken.
                Dim maxBatchSize As Integer = 200
                If DestinationMode = Enums.SalesForceDestinationMode.Bulk OrElse DestinationMode = Enums.SalesForceDestinationMode.BulkZip Then
                    maxBatchSize = 10000 ' changed from 2000 to 10000 on 12/15/2014
                End If

                Dim batchSize As Integer = Convert.ToInt32(ComponentMetaData.CustomPropertyCollection("BatchSize").Value)

                If batchSize <= 0 OrElse batchSize > maxBatchSize Then
                    Dim batchCancel As Boolean
                    ErrorSupport.FireErrorWithArgs(-1071636447, batchCancel, "BatchSize")
                    pipelineResult = DTSValidationStatus.VS_ISBROKEN
                End If

                ' Checked only when everything above is valid and a connection exists, because
                ' rebuilding the metadata needs the service.
                If pipelineResult = DTSValidationStatus.VS_ISVALID AndAlso Not _mService Is Nothing AndAlso ComponentMetaData.ValidateExternalMetadata Then
                    If ComponentMetaData.InputCollection(0).ExternalMetadataColumnCollection.Count = 0 Then Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If

                ' Every upstream column is selected automatically, so a count mismatch means the
                ' upstream columns have changed since the last selection.
                If ComponentMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection.Count <> ComponentMetaData.InputCollection(0).InputColumnCollection.Count Then
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If

                Return pipelineResult
            Catch ex As Exception
                ErrorSupport.FireErrorWithArgs(-1073548540, False, String.Format(CultureInfo.InvariantCulture, "Could not run validation. Error was '{0}'", ex.Message))
                Return DTSValidationStatus.VS_ISBROKEN
            End Try
        End Function

        ''' <summary>
        ''' Upgrades stored metadata in steps: each block runs when the saved version is at or below
        ''' its threshold, so an older package passes through every later block in order. A version
        ''' 3 package, for example, runs the blocks for 3, 4, 6, 7, 8, 9, 10 and 11. Version is set
        ''' to CurrentVersion at the end, even when nothing needed upgrading.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)

            ' CurrentVersion comes from the class's pipeline component attribute, read through
            ' reflection.
            Dim currentVersion As Integer = CType(System.Attribute.GetCustomAttribute(Me.GetType, GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute).CurrentVersion

            If ComponentMetaData.Version < currentVersion Then

                If ComponentMetaData.Version <= 1 Then

                    'Action Custom Property
                    SharedMethods.CreateCustomProperty(ComponentMetaData, _
                                        "Action", _
                                        "The action performed against the selected destination object", _
                                        Enums.SalesForceActionTypesEnum.Insert, _
                                        GetType(Enums.SalesForceActionTypesEnum).AssemblyQualifiedName, _
                                        True)
                    SharedMethods.CreateCustomProperty(ComponentMetaData, _
                                        "UpsertExternalID", _
                                        "The externalid column from the selected salesforce object used in the upsert process", _
                                        "", _
                                        "", _
                                        True)

                End If

                If ComponentMetaData.Version <= 2 Then ' 10.5.2011
                    UpgradeToV2()
                End If

                If ComponentMetaData.Version <= 3 Then ' 11.7.2011
                    'AssignmentRule Custom Property
                    SharedMethods.CreateCustomProperty(ComponentMetaData, _
                                        "AssignmentRule", _
                                        "The assignment rule for lead and case objects", _
                                        "", _
                                        "", _
                                        True)
                End If
                If ComponentMetaData.Version <= 4 Then
                    'Add DestinationMode
                    SharedMethods.CreateCustomProperty(ComponentMetaData, _
                                        "DestinationMode", _
                                        "Choose if data should be sent normally or with bulk insert", _
                                        Enums.SalesForceDestinationMode.Normal, _
                                        GetType(Enums.SalesForceDestinationMode).AssemblyQualifiedName, _
                                        True).ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

                End If
                If ComponentMetaData.Version <= 6 Then ' MAKE THE COMPONENT BACKWARDS COMPATIBLE TO THE 2ND GEN
                    UpgradeToV6()
                End If

                If ComponentMetaData.Version <= 7 Then
                    SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, _
                                        "Use File Based Buffer In Bulk Zip Mode", _
                                        "Set this option to true to store the temporary zip file created to send to SalesForce on disk instead of in memory", _
                                        False, _
                                        "", _
                                        True, False).ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

                    ' allow user control over the temporary directory in which the zip files are written
                    SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, _
                                        "Bulk Mode Temporary Directory", _
                                        "Set this property to override the temporary directory (default of the current users personal folder) of where the zip files are created in bulkzip mode", _
                                        String.Empty, _
                                        "", _
                                        True, False).ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
                End If

                If ComponentMetaData.Version <= 8 Then
                    UpgradeToV8()
                End If

                If ComponentMetaData.Version <= 9 Then
                    ' Adding the ability to serialize bulk jobs
                    Dim bulkJobProperty As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, _
                                        "Bulk Mode Job Concurrency Mode (Parallel or Serial)", _
                                        "This sets the processing mode of the salesforce bulk api job. Parallel is the default and should be left as parallel unless you have a reason to select Serial", _
                                        SalesForceBulkJob.ConcurrencyModeEnum.Parallel, _
                                        "", _
                                        True, False)
                    bulkJobProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
                    bulkJobProperty.TypeConverter = GetType(SalesForceBulkJob.ConcurrencyModeEnum).AssemblyQualifiedName
                End If

                If ComponentMetaData.Version <= 10 Then
                    ' Adding the assignment rule id
                    SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, _
                        "AssignmentRuleId", _
                        "The assignment rule id for lead, case and account objects", _
                        String.Empty, _
                        "", _
                        True, False).ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
                End If

                ' CurrentVersion is 11 and the outer test requires Version below it, so this block
                ' runs on every upgrade; it adds the property directly to the collection.
                If ComponentMetaData.Version <= 11 Then

                    Dim monitorMode As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
                    monitorMode.Name = "Monitor the bulk batch and wait for results"
                    monitorMode.Description = "Use this setting if you want to monitor each batch for the results of the rows being transferred. If this option is not selected, the ID outputted to the success output is the batch id."
                    monitorMode.Value = False
                    monitorMode.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

                End If

            End If

            ComponentMetaData.Version = currentVersion
        End Sub

        ''' <summary>
        ''' Looks up RowResult on output 1, the success output. The indexer throws when the column
        ''' is absent, and only then is the column added, so repeated upgrades do not duplicate it.
        ''' </summary>
        Private Sub UpgradeToV8()
            Try
                Dim existingColumn = ComponentMetaData.OutputCollection(1).OutputColumnCollection("RowResult")
            Catch ex As Exception
                Dim RowResultColumn = ComponentMetaData.OutputCollection(1).OutputColumnCollection.New()
                RowResultColumn.Name = "RowResult"
                RowResultColumn.SetDataTypeProperties(DataType.DT_WSTR, 10, 0, 0, 0)
            End Try
        End Sub

        ''' <summary>
        ''' Adds UseLegacyOutputMode as True, unlike the False default of new components, so
        ''' upgraded packages keep successful rows off the success output. The success output is
        ''' added only when fewer than two outputs exist, and without RowResult, which UpgradeToV8
        ''' supplies.
        ''' </summary>
        Private Sub UpgradeToV6()
            SharedMethods.CreateCustomProperty(ComponentMetaData, "UseLegacyOutputMode", "Use multiple outputs and separate success results from error output", True, String.Empty, True).ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            If ComponentMetaData.OutputCollection.Count < 2 Then
                Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)
                Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
                output.Name = "SalesForce Destination Success Output"
                output.SynchronousInputID = input.ID
                output.ExclusionGroup = 1
                Dim outputColumn As IDTSOutputColumn100 = output.OutputColumnCollection.[New]()
                outputColumn.Name = "SalesForceId"
                outputColumn.SetDataTypeProperties(DataType.DT_WSTR, 18, 0, 0, 0)

            End If
        End Sub

        ''' <summary>
        ''' Finds the error output by its exact name, puts it in exclusion group 1 and adds the Id
        ''' and ErrorDescription columns only where they are missing, with the same types new
        ''' components get.
        ''' </summary>
        Private Sub UpgradeToV2()

            'Error output id/error desc
            For Each output As IDTSOutput100 In ComponentMetaData.OutputCollection
                If output.Name = "Salesforce Destination Error Output" Then

                    output.ExclusionGroup = 1

                    Dim hasAnId As Boolean = False
                    Dim hasAnError As Boolean = False

                    For Each column As IDTSOutputColumn100 In output.OutputColumnCollection
                        If column.Name = "Id" Then hasAnId = True
                        If column.Name = "ErrorDescription" Then hasAnError = True
                    Next

                    If Not hasAnId Then
                        Dim errorIdCol = output.OutputColumnCollection.New()
                        errorIdCol.Name = "Id"
                        errorIdCol.SetDataTypeProperties(DataType.DT_WSTR, 18, 0, 0, 0)
                    End If

                    If Not hasAnError Then
                        Dim errorDescriptionCol = output.OutputColumnCollection.New()
                        errorDescriptionCol.Name = "ErrorDescription"
                        errorDescriptionCol.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)
                    End If

                End If
            Next

        End Sub

        ''' <summary>
        ''' Forwards the bulk job's log messages as information events, but only in debug mode.
        ''' </summary>
        Private Sub mBulkJob_LogInfo(ByVal info As String) Handles _bulkJob.LogInfo
            If _mDebugMode Then
                ComponentMetaData.FireInformation(0, ComponentMetaData.Name, info, "", 0, False)
            End If
        End Sub
    End Class
End Namespace
