' Writes each incoming row to a Salesforce object as an insert, update, delete or upsert. Rows go
' either through web-service calls in batches or through a bulk job. At design time the component
' builds one input, an error output with Id and ErrorDescription, and a success output with
' SalesForceId and RowResult; ReinitializeMetaData fills the external columns from a live describe
' of the target object. At run time AcquireConnections must supply the service before PreExecute
' caches buffer indexes, mapped field names and assignment-rule headers. ProcessInput then turns
' rows into records and sends them, and ProcessSaveResult walks back over the sent rows to direct
' each one to the success or error output.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports GarbeNix.TaskFactory.DelimitedFileReader
Imports ZENMEFEN.TaskFactory.SalesForce.Service

Namespace SalesForceDestination
''' <summary>
''' Registers the class as a destination adapter. PerformUpgrade reads CurrentVersion from this
''' attribute and stamps it onto the stored metadata after running its upgrade blocks.
''' </summary>
<Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponent(UITypeName:="ZENMEFEN.TaskFactory.SalesForceDestination.UI.SalesForceDestinationUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", CurrentVersion:=11, DisplayName:="TF SalesForce Destination", Description:="The SalesForce Destination will insert data into the selected SalesForce.com table.", IconResource:="ZENMEFEN.TaskFactory.salesforcedestination.ico", ComponentType:=Microsoft.SqlServer.Dts.Pipeline.ComponentType.DestinationAdapter)>
<EditorBrowsable(EditorBrowsableState.Never)>
Public Class SalesForceDestination
    Inherits BasePipelineComponent
    ''' <summary>
    ''' Batch state texts are compared exactly against BatchStatus.State. GetBatchStatus keeps
    ''' polling on InProgress and Queued; SendBatchToSalesForce parses results on Completed and
    ''' throws on Failed or Not Processed.
    ''' </summary>
    Private Const InProgress As String = "InProgress"
    Private Const NotProcessed As String = "Not Processed"
    Private Const Queued As String = "Queued"
    Private Const Completed As String = "Completed"
    Private Const Failed As String = "Failed"

    Private Const OUTPUT_INDEX_SUCCESS_OUTPUT_SYNC As Integer = 0
    Private Const OUTPUT_INDEX_SUCCESS_OUTPUT_ASYNC As Integer = 1
    Private Const INPUT_INDEX_ERROR_OUTPUT_SYNC As Integer = 2
    Private Const INPUT_INDEX_ERROR_OUTPUT_ASYNC As Integer = 3

    ''' <summary>
    ''' The stored value is an integer converted with CInt to the enum, so a number outside the enum
    ''' still comes back without error.
    ''' </summary>
    Friend ReadOnly Property ActionType() As Enums.SalesForceActionTypesEnum
        Get
            Return CInt(ComponentMetaData.CustomPropertyCollection!Action.Value)
        End Get
    End Property
    ''' <summary>
    ''' Each of these properties reads its custom property on every access. The names must match
    ''' exactly those created in ProvideComponentProperties and PerformUpgrade.
    ''' </summary>
    Friend ReadOnly Property UseFileBasedBuffer As Boolean
        Get
            Return CBool(ComponentMetaData.CustomPropertyCollection("Use File Based Buffer In Bulk Zip Mode").Value)
        End Get
    End Property
    ''' <summary>
    ''' Passed to the bulk job in GetBulkJobObject; the stored integer is cast back to the job's
    ''' concurrency enum.
    ''' </summary>
    Friend ReadOnly Property ConcurrencyMode As SalesForceBulkJob.ConcurrencyModeEnum
        Get
            Return CInt(ComponentMetaData.CustomPropertyCollection("Bulk Mode Job Concurrency Mode (Parallel or Serial)").Value)
        End Get
    End Property
    ''' <summary>
    ''' When False, SendBatchToSalesForce does not wait on the batch and reports every row as a
    ''' success with an empty id.
    ''' </summary>
    Friend ReadOnly Property MonitorBulkBatchResults As Boolean
        Get
            Return CBool(ComponentMetaData.CustomPropertyCollection("Monitor the bulk batch and wait for results").Value)
        End Get
    End Property
    ''' <summary>
    ''' Passed unchanged to the bulk job; an empty string is the stored default.
    ''' </summary>
    Friend ReadOnly Property BulkTemporaryDirectory As String
        Get
            Return ComponentMetaData.CustomPropertyCollection("Bulk Mode Temporary Directory").Value.ToString()
        End Get
    End Property
    ''' <summary>
    ''' ProcessInput takes the web-service path only for Normal; every other value, Bulk and BulkZip
    ''' included, goes through the bulk job.
    ''' </summary>
    Friend ReadOnly Property CurrentDestinationMode As Enums.SalesForceDestinationMode
        Get
            Return CInt(ComponentMetaData.CustomPropertyCollection!DestinationMode.Value)
        End Get
    End Property

    ''' <summary>
    ''' Names the external id field used as the match key for upsert, both in RunUpsert and in the
    ''' bulk job. Convert.ToString turns a Nothing value into an empty string.
    ''' </summary>
    Friend ReadOnly Property UpsertExternalIdColumn As String
        Get
            Return Convert.ToString(ComponentMetaData.CustomPropertyCollection!UpsertExternalID.Value, CultureInfo.InvariantCulture)
        End Get
    End Property
    ''' <summary>
    ''' Declared WithEvents so that SqlBulkJobLogReceived receives its LogInfo messages.
    ''' GetBulkJobObject creates it on the first bulk row and PostExecute disposes it, so one job
    ''' serves every buffer of an execution.
    ''' </summary>
    Private WithEvents _bulkJob As SalesForceBulkJob

    ''' <summary>
    ''' Set in PreExecute when the component name ends in --DEBUG. It gates every informational
    ''' message and the full exception text in ProcessInput.
    ''' </summary>
    Dim _sendDebugMessages As Boolean = False
    ''' <summary>
    ''' Later calls cast this to the gzip subclass to run queries and saves, so the connection must
    ''' hand back that type.
    ''' </summary>
    Private SalesForceSforceService As SforceService 'this is our connection to salesforce.com
    Dim _errorDescriptionColumnIndex As Integer = -1 'This is the index for the input buffer for the ErrorDescription column
    Dim _idColumnIndex As Integer = -1 'This is the index for the output buffer for the Id column
    ''' <summary>
    ''' _columnNames and _columnIndexes are parallel arrays: entry i pairs an external field name
    ''' with the buffer index of the input column mapped to it. Their order fixes both the XML
    ''' element order and the bulk column order.
    ''' </summary>
    Dim _columnNames() As String 'Holds all column names (from input ports) that are being processed
    Dim _columnIndexes() As Integer 'Holds all column index (from input ports) that are being processed
    ''' <summary>
    ''' Keyed by external column name. Only columns whose ExternalID custom property is non-empty
    ''' are entered, and those are sent as a relationship lookup instead of a plain value.
    ''' </summary>
    Dim _externalFields As Dictionary(Of String, UpsertExternalField) 'Holds dictionary of columns that are external references
    ''' <summary>
    ''' Copied from the external column's custom properties written in ReinitializeMetaData. It
    ''' holds the element name for the relationship, the referenced object type, and the referenced
    ''' object's external id field used for the match.
    ''' </summary>
    Private Structure UpsertExternalField
        Dim RelationshipName As String
        Dim ReferenceType As String
        Dim ExternalID As String
    End Structure
    ''' <summary>
    ''' Row count that triggers a send in Normal mode, where Validate allows 1 to 200. Bulk mode
    ''' reads BatchSize again and allows up to 10000.
    ''' </summary>
    Dim _batchSize As Integer = 0 'the size of batches sent to salesforce when inserting data
    Dim _xmlDocument As XmlDocument ' this document is used as an element factory to create the XMLElements
    ''' <summary>
    ''' True sends successful rows through the error output instead of the success output;
    ''' PreExecute reads it.
    ''' </summary>
    Dim _useLegacyOutput As Boolean = False
    ''' <summary>
    ''' Filled by GetUseLegacyOutputMode. While _successOutputId stays -1 (legacy mode or a failed
    ''' lookup), ProcessSaveResult routes nothing to the success output.
    ''' </summary>
    Dim _salesForceIdColumnIndex As Int32 = -1
    Dim _successOutputId As Int32 = -1
    Dim _rowResultColumnIndex As Int32 = -1

    ''' <summary>
    ''' Builds the component from scratch. Every existing input, output and property is removed
    ''' first, so calling this on a configured component discards its configuration.
    ''' </summary>
    Public Overrides Sub ProvideComponentProperties()
        MyBase.ProvideComponentProperties()
        'Reset the component.
        RemoveAllInputsOutputsAndCustomProperties()

        ' ValidateExternalMetadata lets Validate ask for new metadata when the input has no
        ' external columns; UsesDispositions turns on per-row error handling for the input.
        ComponentMetaData.ValidateExternalMetadata = True
        ComponentMetaData.UsesDispositions = True

        ComponentMetaData.Name = "TF SalesForce Destination"
        ComponentMetaData.ContactInfo = "SalesForce.com Destination;Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example"
        SetComponentVersion()
        ' AcquireConnections looks this runtime connection up by the name SALESFORCE, so the two
        ' names must stay the same.
        Dim conn As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.[New]()
        conn.Name = "SALESFORCE"
        conn.Description = "Connection to the SalesForce.com account"

        'Custom properties
        Dim objectName As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
        objectName.Name = "DestinationObjectName"
        objectName.Value = ""
        objectName.Description = "The name of the SalesForce.com object where the data will be inserted."
        objectName.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

        Dim batchSize As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
        batchSize.Name = "BatchSize"
        ' 200 is also the largest value Validate accepts in Normal mode.
        batchSize.Value = 200
        batchSize.Description = "The number of records that will be inserted in each batch"
        batchSize.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
        '==============================ACTION===========================================================
        Dim action As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
        action.Name = "Action"
        ' The action drives field filtering in ReinitializeMetaData, the web-service call in
        ' SendDataToSalesForce and result parsing in ProcessBatchResults.
        action.Value = Enums.SalesForceActionTypesEnum.Insert
        action.Description = "The action performed against the selected destination object"
        action.TypeConverter = GetType(Enums.SalesForceActionTypesEnum).AssemblyQualifiedName
        action.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
        '====================UPSERT EXTERNAL ID ========================================================
        Dim upsertExternalID As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
        upsertExternalID.Name = "UpsertExternalID"
        upsertExternalID.Value = ""
        upsertExternalID.Description = "The externalid column from the selected salesforce object used in the upsert process"
        upsertExternalID.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
        '===============================ASSIGNMENT RULE ===================================================
        Dim lAssignmentRule As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
        lAssignmentRule.Name = "AssignmentRule"
        lAssignmentRule.Value = ""
        lAssignmentRule.Description = "The assignment rule for lead, case and account objects"
        lAssignmentRule.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
        '=====================Assignment Rule Id=========================================================
        Dim assignmentRuleId As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
        assignmentRuleId.Name = "AssignmentRuleId"
        ' Only SetAccountRuleData uses this id, for account updates; lead and case objects use
        ' AssignmentRule by name instead.
        assignmentRuleId.Value = String.Empty
        assignmentRuleId.Description = "The assignment rule id for lead, case and account objects"
        assignmentRuleId.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
        '========================================================================================================
        Dim destinationMode As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
        destinationMode.Name = "DestinationMode"
        ' Normal sends records through web-service calls; the other modes use the bulk job and
        ' allow larger batches in Validate.
        destinationMode.Value = Enums.SalesForceDestinationMode.Normal
        destinationMode.Description = "Choose if data should be sent normally or with bulk insert"
        destinationMode.TypeConverter = GetType(Enums.SalesForceDestinationMode).AssemblyQualifiedName
        destinationMode.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
        ' New components default to False, so successful rows go to the success output.
        ' UpgradeCustomPropertiesForLegacy adds this property as True for upgraded packages.
        Dim useLegacyOutputMode As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
        useLegacyOutputMode.Name = "UseLegacyOutputMode"
        useLegacyOutputMode.Value = False
        useLegacyOutputMode.Description = "Use multiple outputs and separate success results from error output"
        useLegacyOutputMode.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
        Dim useFileBasedBuffer = ComponentMetaData.CustomPropertyCollection.[New]()
        useFileBasedBuffer.Name = "Use File Based Buffer In Bulk Zip Mode"
        useFileBasedBuffer.Description = "Set this option to true to store the temporary zip file created to send to SalesForce on disk instead of in memory"
        useFileBasedBuffer.Value = False
        useFileBasedBuffer.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

        ' Stored as the enum's integer value and shown through its type converter; ConcurrencyMode
        ' casts it back.
        Dim concurrencyModeProperty = ComponentMetaData.CustomPropertyCollection.[New]()
        concurrencyModeProperty.Name = "Bulk Mode Job Concurrency Mode (Parallel or Serial)"
        concurrencyModeProperty.Description = "This sets the processing mode of the salesforce bulk api job. Parallel is the default and should be left as parallel unless you have a reason to select Serial"
        concurrencyModeProperty.Value = SalesForceBulkJob.ConcurrencyModeEnum.Parallel
        concurrencyModeProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
        concurrencyModeProperty.TypeConverter = GetType(SalesForceBulkJob.ConcurrencyModeEnum).AssemblyQualifiedName

        ' With the default of False, bulk rows are reported without waiting for the batch to
        ' finish.
        Dim monitorBulkBatch = ComponentMetaData.CustomPropertyCollection.[New]()
        monitorBulkBatch.Name = "Monitor the bulk batch and wait for results"
        monitorBulkBatch.Description = "Use this setting if you want to monitor each batch for the results of the rows being transferred. If this option is not selected, the ID outputted to the success output is the batch id."
        monitorBulkBatch.Value = False
        monitorBulkBatch.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

        Dim directory = ComponentMetaData.CustomPropertyCollection.[New]()
        directory.Name = "Bulk Mode Temporary Directory"
        directory.Description = "Set this property to override the temporary directory (default of the current users personal folder) of where the zip files are created in bulkzip mode"
        directory.Value = String.Empty
        directory.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

        'Inputs and outputs
        Dim input As IDTSInput100 = ComponentMetaData.InputCollection.[New]()
        input.Name = "SalesForce Destination Input"
        ' HasSideEffects keeps the data flow engine from removing this destination as unused when
        ' none of its outputs is attached.
        input.HasSideEffects = True
        ' With IsUsed set, the input carries external metadata columns, which ReinitializeMetaData
        ' fills from the object description.
        input.ExternalMetadataColumnCollection.IsUsed = True
        input.ErrorOrTruncationOperation = "Insert"
        ' Rows default to redirect, so a failed record goes to the error output rather than
        ' failing the component.
        input.ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow
        AddErrorOutput("Salesforce Destination Error Output", input.ID, 1)
        ' After the reset, the first output in the collection is treated as the error output and
        ' receives Id and ErrorDescription. PreExecute finds these columns in the input buffer by
        ' lineage id.
        Dim successOutputSync As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
        Dim newOutputCol As IDTSOutputColumn100 = successOutputSync.OutputColumnCollection.[New]()
        Dim errorDescriptionOutputColumn As IDTSOutputColumn100 = successOutputSync.OutputColumnCollection.[New]()
        newOutputCol.Name = "Id"
        ' Id is 18 characters wide, the same width as SalesForceId below.
        newOutputCol.SetDataTypeProperties(DataType.DT_WSTR, 18, 0, 0, 0)

        errorDescriptionOutputColumn.Name = "ErrorDescription"
        errorDescriptionOutputColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)
        ' The second output is synchronous with the same input and shares exclusion group 1. A row
        ' therefore reaches it only when DirectRow targets this output's id.
        Dim successOutputAsync As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
        successOutputAsync.Name = "SalesForce Destination Success Output"
        successOutputAsync.SynchronousInputID = input.ID
        successOutputAsync.ExclusionGroup = 1

        Dim newOutputColSF As IDTSOutputColumn100 = successOutputAsync.OutputColumnCollection.[New]()
        newOutputColSF.Name = "SalesForceId"
        newOutputColSF.SetDataTypeProperties(DataType.DT_WSTR, 18, 0, 0, 0)
        ' RowResult holds INSERTED, UPDATED or DELETED, all of which fit in its 10 characters.
        Dim rowResultOutputColumn As IDTSOutputColumn100 = successOutputAsync.OutputColumnCollection.[New]()
        rowResultOutputColumn.Name = "RowResult"
        rowResultOutputColumn.SetDataTypeProperties(DataType.DT_WSTR, 10, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Resolves the SALESFORCE runtime connection to its connection manager and opens the service.
    ''' Each failure fires an error and throws, leaving SalesForceSforceService as Nothing, which
    ''' ReinitializeMetaData checks before describing objects.
    ''' </summary>
    Public Overrides Sub AcquireConnections(transaction As Object)
        'reset the connection - redundancy
        SalesForceSforceService = Nothing
        Dim runtimeConnection As IDTSRuntimeConnection100
        Dim cancel As Boolean

        Try
            ' A missing runtime connection entry makes this lookup throw; the error is reported
            ' with the connection name.
            runtimeConnection = ComponentMetaData.RuntimeConnectionCollection("SALESFORCE")
        Catch ex As Exception
            ErrorSupport.FireErrorWithArgs(-1071611878, cancel, "SALESFORCE")
            Throw New PipelineComponentHResultException(-1071611878)
        End Try

        Dim sfConnectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = SalesForceConnectionManager.SharedMethods.GetConnectionManagerFromRuntimeCollection("SALESFORCE", ComponentMetaData)

        If sfConnectionManager Is Nothing Then
            ErrorSupport.FireErrorWithArgs(-1071611877, cancel, runtimeConnection.ConnectionManagerID)
            Throw New PipelineComponentHResultException(-1071611877)
        End If

        Dim sfConnection As SalesForceConnectionManager.SalesForceConnection = SalesForceConnectionManager.SharedMethods.GetConnectionFromConnectionManager(sfConnectionManager)

        If _sendDebugMessages Then ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Attemping to connect.", "", 0, False)
        Try
            ' DirectCast requires Connect to return an SforceService. Any other type throws here
            ' and is reported like a login failure.
            SalesForceSforceService = DirectCast(sfConnection.Connect(), SforceService)
        Catch ex As Exception
            Dim errornumber As String = ex.Message

            ' The inner message is appended so that the fired error carries both levels of the
            ' failure.
            If ex.InnerException IsNot Nothing Then
                errornumber = String.Format(CultureInfo.InvariantCulture, "Exception message: {0}. Inner Exception Message {1}.", errornumber, ex.InnerException.Message)
            End If
            ErrorSupport.FireErrorWithArgs(-1073548540, cancel, errornumber)
            Throw New PipelineComponentHResultException(-1071611876)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the external columns from a live describe of the destination object, then restores
    ''' the column mappings captured before clearing. It needs both a destination object name and an
    ''' acquired connection.
    ''' </summary>
    Public Overrides Sub ReinitializeMetaData()
        MyBase.ReinitializeMetaData()
        Dim salesforceTableName As String = CStr(ComponentMetaData.CustomPropertyCollection("DestinationObjectName").Value)
        If String.IsNullOrEmpty(salesforceTableName) Then
            Dim cancel As Boolean
            ErrorSupport.FireErrorWithArgs(-1071607640, cancel, "DestinationObjectName", ComponentMetaData.IdentificationString)
            Throw New PipelineComponentHResultException(-1071607640)
        End If
        ' The service exists only after AcquireConnections, so metadata cannot be refreshed
        ' without a working connection.
        If SalesForceSforceService Is Nothing Then
            Throw New Exception("A salesforce connection has not been selected. The reinitialization of metadata has been cancelled.")
        End If

        'Grab current mappings.
        Dim sfColumnMappings As List(Of ExternalColumnMapping) = GetCurrentColumnMappings()

        Dim SalesForceInput As IDTSInput100 = ComponentMetaData.InputCollection(0)
        ' Clearing both collections discards every input column. The mappings saved above are the
        ' only record of them that RemapColumnMappings receives.
        SalesForceInput.InputColumnCollection.RemoveAll()
        SalesForceInput.ExternalMetadataColumnCollection.RemoveAll()

        ' The field filter depends on the action. Insert keeps createable fields, Update keeps the
        ' id field plus updateable ones, Delete keeps only the id field, and Upsert keeps any
        ' field that is an external id, createable or updateable. For example, a field that is
        ' updateable but not createable is kept for upsert and dropped for insert.
        For Each field As Field In SalesForceSforceService.describeSObject(salesforceTableName).fields
            'if field is not createable and update-able then continue with the loop.
            Select Case ActionType
                Case Enums.SalesForceActionTypesEnum.Insert
                    If Not field.createable Then Continue For
                Case Enums.SalesForceActionTypesEnum.Update
                    If Not field.type = fieldType.id Then
                        If Not field.updateable Then Continue For
                    End If
                Case Enums.SalesForceActionTypesEnum.Delete
                    If Not field.type = fieldType.id Then Continue For
                Case Enums.SalesForceActionTypesEnum.Upsert
                    If field.externalId = False Then
                        If field.createable = False Then
                            If field.updateable = False Then Continue For
                        End If
                    End If
            End Select
            Dim sfType As New DataType
            Dim sfLength As Integer = 0
            Dim sfPrecision As Integer = 0
            Dim sfScale As Integer = 0
            Dim sfCodePage As Integer = 0
            ' GetMetaDataFromField returns the pipeline data type, length, precision, scale and
            ' code page for the field through its ByRef arguments.
            SalesForceConnectionManager.SalesForceConnection.GetMetaDataFromField(field, sfType, sfLength, sfPrecision, sfScale, sfCodePage)

            Dim input = SalesForceInput.ExternalMetadataColumnCollection.[New]()
            input.Name = field.name
            input.DataType = sfType
            input.Length = sfLength
            input.Precision = sfPrecision
            input.Scale = sfScale
            input.CodePage = sfCodePage
            ' Reference fields get four custom properties. GetColumnsCount reads RelationshipName,
            ' ReferenceType and ExternalID, and a non-empty ExternalID makes the value go out as a
            ' lookup on the referenced object. ExternalID starts empty, so by default the raw id
            ' is sent.
            If field.type = fieldType.reference Then
                'the metadata don't include a field like account.Name or contact.LastName
                Dim customProperty = input.CustomPropertyCollection.New()
                customProperty.Name = "RelationshipName"
                ' When the field has no relationship name, the first referenced object name
                ' becomes the element name.
                customProperty.Value = IIf(field.relationshipName Is Nothing, field.referenceTo(0), field.relationshipName)
                Dim customProperty2 = input.CustomPropertyCollection.New()
                customProperty2.Name = "ReferenceType"
                ' Only the first entry of referenceTo is used, so a reference that can point to
                ' several object types is treated as pointing to its first one.
                customProperty2.Value = field.referenceTo(0)

                Dim customProperty3 = input.CustomPropertyCollection.New()
                customProperty3.Name = "ExternalID"
                customProperty3.Value = String.Empty

                Dim customProperty4 = input.CustomPropertyCollection.New()
                customProperty4.Name = "AvailableRefFields"
                ' This costs one extra describe call for each reference field.
                customProperty4.Value = GetRefFields(SalesForceSforceService.describeSObject(field.referenceTo(0)).fields)
            End If
        Next
        ' Re-adds every upstream column as read-only and links each to the external column of the
        ' same name.
        SetExternalColumns(SalesForceInput)

        'Now add back in the remapped fields.
        RemapColumnMappings(sfColumnMappings)
    End Sub

    ''' <summary>
    ''' Joins the names of external id fields with a pipe. For example, fields A (external id), B
    ''' (not) and C (external id) give "A|C". A Nothing or empty array gives an empty string.
    ''' </summary>
    Private Shared Function GetRefFields(xfields() As Field) As String
        Dim refID As String = String.Empty
        If xfields IsNot Nothing Then
            For Each sfield As Field In xfields
                If sfield.externalId Then
                    If Not String.IsNullOrEmpty(refID) Then refID &= "|"
                    refID &= sfield.name
                End If
            Next
        End If
        Return refID
    End Function

    ''' <summary>
    ''' Runs when a path is attached, so upstream columns are selected and matched to external
    ''' columns straight away.
    ''' </summary>
    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
        SetExternalColumns(ComponentMetaData.InputCollection.GetObjectByID(inputID))
    End Sub

    ''' <summary>
    ''' Selects every virtual column, then matches it by name to an external column. When no
    ''' external column has that name, the lookup throws and the empty Catch leaves the column
    ''' unlinked, so GetInputColumns later skips it.
    ''' </summary>
    Private Sub SetExternalColumns(ByVal input As IDTSInput100)
        Dim vInput As IDTSVirtualInput100 = input.GetVirtualInput()

        For Each vInputColumn As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
            Dim inputColumn As IDTSInputColumn100 = SetUsageType(input.ID, vInput, vInputColumn.LineageID, DTSUsageType.UT_READONLY)

            Try
                Dim extCol As IDTSExternalMetadataColumn100 = input.ExternalMetadataColumnCollection(inputColumn.Name)
                inputColumn.ExternalMetadataColumnID = extCol.ID
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Prepares per-execution state: buffer indexes, the column arrays, the XML factory, the batch
    ''' size, assignment rule headers and the AllOrNone header. It calls the service, so
    ''' AcquireConnections must have succeeded first.
    ''' </summary>
    Public Overrides Sub PreExecute()
        MyBase.PreExecute()

        ' The comparison ignores case, so a component named "Load--debug" also turns on debug
        ' messages.
        If ComponentMetaData.Name.EndsWith("--DEBUG", StringComparison.OrdinalIgnoreCase) Then
            _sendDebugMessages = True
        End If

        Dim sfInput As IDTSInput100 = ComponentMetaData.InputCollection(0)
        Dim sfOutput As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
        Dim errorDesc As String = "ErrorDescription"
        Dim sfId As String = "Id"

        ' These output columns belong to a synchronous output, so their values live in the input
        ' buffer and are found by lineage id. A failed lookup leaves the index at -1, and the
        ' writers skip it.
        Try
            'caching error description column index
            _errorDescriptionColumnIndex = BufferManager.FindColumnByLineageID(sfInput.Buffer, sfOutput.OutputColumnCollection(errorDesc).LineageID)
        Catch
            'ignore
        End Try
        Try
            'caching id column index
            _idColumnIndex = BufferManager.FindColumnByLineageID(sfInput.Buffer, sfOutput.OutputColumnCollection(sfId).LineageID)
        Catch
            'ignore
        End Try


        'Get the list of columns to process.
        Dim inputList As List(Of IDTSInputColumn100) = GetInputColumns()
        Dim col As Integer = inputList.Count

        ' col is the number of mapped columns. GetColumnsCount fills the name and index arrays and
        ' the external field map from them.
        GetColumnsCount(sfInput, inputList, col)

        'Loading up the batch sizes
        _xmlDocument = New XmlDocument()
        _batchSize = Convert.ToInt32(ComponentMetaData.CustomPropertyCollection!BatchSize.Value)
        ' DestinationObjectName is compared case-insensitively with LEAD, CASE and ACCOUNT below.
        Dim strDestinationObjectName As String = CStr(ComponentMetaData.CustomPropertyCollection!DestinationObjectName.Value)

        ' Lead and case objects use the rule looked up by name, whatever the action.
        If strDestinationObjectName.Equals("LEAD", StringComparison.OrdinalIgnoreCase) OrElse strDestinationObjectName.Equals("CASE", StringComparison.OrdinalIgnoreCase) Then
            SetRuleDataForLeadAndCase(strDestinationObjectName)
        End If

        ' Account objects use the rule id, and only for the Update action.
        If strDestinationObjectName.Equals("ACCOUNT", StringComparison.OrdinalIgnoreCase) And ActionType = Enums.SalesForceActionTypesEnum.Update Then
            Call SetAccountRuleData(strDestinationObjectName)
        End If

        'Set allornone to false for now.
        Dim allornone = New AllOrNoneHeader()
        allornone.allOrNone = False
        SalesForceSforceService.AllOrNoneHeaderValue = allornone

        ' Runs last, so the success output indexes are set before any buffer arrives.
        GetUseLegacyOutputMode()
    End Sub

    ''' <summary>
    ''' Escapes a value for a single-quoted SOQL literal. Backslashes are doubled before quotes are
    ''' prefixed; otherwise the backslash added for a quote would be doubled too. For example, a'b\c
    ''' becomes a\'b\\c, and Nothing comes back as Nothing.
    ''' </summary>
    Private Shared Function EscapeSoqlValue(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("\", "\\").Replace("'", "\'")
    End Function

    ''' <summary>
    ''' Sets the assignment rule header for account updates from the stored AssignmentRuleId. The id
    ''' is checked with a query against territory assignment rules for this object type, and when
    ''' nothing matches the header asks for the default rule. An empty id sets no header at all.
    ''' </summary>
    Private Sub SetAccountRuleData(ByVal objectName As String)
        If ComponentMetaData.CustomPropertyCollection("AssignmentRuleId") IsNot Nothing Then
            Dim ruleId As String = CStr(ComponentMetaData.CustomPropertyCollection("AssignmentRuleId").Value)
            Dim ruleName As String = CStr(ComponentMetaData.CustomPropertyCollection("AssignmentRule").Value)

            If Not String.IsNullOrEmpty(ruleId) Then
                'test if this assignment rule id exists
                Dim aHeader As AssignmentRuleHeader = New AssignmentRuleHeader()
                Dim query As String = String.Format(CultureInfo.InvariantCulture, "select Id from ObjectTerritory2AssignmentRule where Id = '{0}' and objectType = '{1}'", EscapeSoqlValue(ruleId), EscapeSoqlValue(objectName))
                If _sendDebugMessages Then
                    ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Setting Territory Assignment Rule To " + ruleId, "", 0, False)
                    ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Executing query - " + query, "", 0, False)
                End If
                ' RunQuery exists only on the gzip subclass, so this cast needs the service from
                ' AcquireConnections to be of that type.
                Dim qr = (DirectCast(SalesForceSforceService, SalesForceConnectionManager.SalesForceConnection.GzipSforceService)).RunQuery(query)
                If qr.size = 0 Then
                    'the rule id isn't valid - so the active default will be used
                    If _sendDebugMessages Then ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Assignment Rule Named '" + ruleName + "' with Id '" + ruleId + "' does not exist. Using current active assignment rule", "", 0, False)
                    aHeader.useDefaultRule = New Boolean?(True)
                Else
                    ' The header takes the id returned by the query rather than the stored text.
                    aHeader.assignmentRuleId = qr.records(0).Id
                End If

                'Register the succesful AssignmentRuleHeader
                SalesForceSforceService.AssignmentRuleHeaderValue = aHeader
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the assignment rule header for lead and case objects from the rule name. An empty name
    ''' or the [No Assignment Rule] marker leaves any header unset. A name the AssignmentRule query
    ''' does not find switches the header to the default rule; otherwise the first returned id is
    ''' used.
    ''' </summary>
    Private Sub SetRuleDataForLeadAndCase(ByVal objectName As String)
        If ComponentMetaData.CustomPropertyCollection("AssignmentRule") IsNot Nothing Then
            Dim ruleName As String = CStr(ComponentMetaData.CustomPropertyCollection("AssignmentRule").Value)
            If Not String.IsNullOrEmpty(ruleName) Then
                If ruleName <> "[No Assignment Rule]" Then
                    'test if this assignment rule name exists
                    Dim aHeader = New AssignmentRuleHeader()
                    Dim query As String = String.Format(CultureInfo.InvariantCulture, "select Id from AssignmentRule where Name = '{0}' and SobjectType = '{1}'", EscapeSoqlValue(ruleName), EscapeSoqlValue(objectName))
                    If _sendDebugMessages Then
                        ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Setting Assignment Rule To " + ruleName, "", 0, False)
                        ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Executing query - " + query, "", 0, False)
                    End If
                    Dim qr = (DirectCast(SalesForceSforceService, SalesForceConnectionManager.SalesForceConnection.GzipSforceService)).RunQuery(query)
                    If qr.size = 0 Then
                        'the rule name isn't valid - so the active default will be used
                        If _sendDebugMessages Then ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Assignment Rule '" + ruleName + "' does not exist. Using current active assignment rule", "", 0, False)
                        aHeader.useDefaultRule = New Boolean?(True)
                    Else
                        aHeader.assignmentRuleId = qr.records(0).Id
                    End If
                    'Register the succesful AssignmentRuleHeader
                    SalesForceSforceService.AssignmentRuleHeaderValue = aHeader
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the per-execution mapping tables. Entry i of _columnNames is the external field name
    ''' of inputList(i), and entry i of _columnIndexes is that column's buffer position, so colCount
    ''' must not exceed inputList.Count. A column with a non-empty ExternalID also enters
    ''' _externalFields, and two mapped columns with the same external name would make Add throw.
    ''' </summary>
    Private Sub GetColumnsCount(ByVal sfInput As IDTSInput100, ByVal inputList As List(Of IDTSInputColumn100), ByVal colCount As Integer)
        _columnNames = New String(colCount - 1) {}
        _columnIndexes = New Integer(colCount - 1) {}
        _externalFields = New Dictionary(Of String, UpsertExternalField)()

        For i As Integer = 0 To colCount - 1
            Dim inputColumn As IDTSInputColumn100 = inputList(i)
            ' GetObjectByID relies on the column being linked, which holds because GetInputColumns
            ' passes only columns with an id above zero.
            Dim extInfo As IDTSExternalMetadataColumn100 = sfInput.ExternalMetadataColumnCollection.GetObjectByID(inputColumn.ExternalMetadataColumnID)
            _columnNames(i) = extInfo.Name
            _columnIndexes(i) = BufferManager.FindColumnByLineageID(sfInput.Buffer, inputColumn.LineageID)

            ' Only reference columns carry ExternalID. Other columns get Nothing here and are sent
            ' as plain values.
            Dim externalID As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(extInfo.CustomPropertyCollection, "ExternalID")
            If externalID IsNot Nothing Then
                If Not String.IsNullOrEmpty(CStr(externalID.Value)) Then
                    Dim uef As UpsertExternalField = New UpsertExternalField()
                    uef.ExternalID = CStr(externalID.Value)
                    uef.ReferenceType = CStr(SharedMethods.GetCustomPropertyInCollection(extInfo.CustomPropertyCollection, "ReferenceType").Value)
                    uef.RelationshipName = CStr(SharedMethods.GetCustomPropertyInCollection(extInfo.CustomPropertyCollection, "RelationshipName").Value)
                    _externalFields.Add(extInfo.Name, uef)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads UseLegacyOutputMode. When it is False, this caches the success output id and the
    ''' positions of SalesForceId and RowResult in the input buffer. Any exception is swallowed,
    ''' which leaves the cached values at -1 and turns off success routing instead of failing
    ''' PreExecute.
    ''' </summary>
    Private Sub GetUseLegacyOutputMode()
        Try
            _useLegacyOutput = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection!UseLegacyOutputMode.Value)
            If _useLegacyOutput Then
                Return
            End If

            Dim inputAsync As IDTSInput100 = ComponentMetaData.InputCollection(0)
            ' The success output is taken to be at index 1, the position in which
            ' ProvideComponentProperties and UpgradeCustomPropertiesForLegacy create it.
            Dim successOutputAsync As IDTSOutput100 = ComponentMetaData.OutputCollection(1)

            If inputAsync Is Nothing OrElse successOutputAsync Is Nothing Then
                Return
            End If

            _successOutputId = successOutputAsync.ID
            _salesForceIdColumnIndex = BufferManager.FindColumnByLineageID(inputAsync.Buffer, successOutputAsync.OutputColumnCollection("SalesForceId").LineageID)
            _rowResultColumnIndex = BufferManager.FindColumnByLineageID(inputAsync.Buffer, successOutputAsync.OutputColumnCollection("RowResult").LineageID)


        Catch
            'ignore
        End Try
    End Sub

    ''' <summary>
    ''' Only input columns linked to an external column (id above zero) are sent; the rest are
    ''' ignored in both modes.
    ''' </summary>
    Private Function GetInputColumns() As List(Of IDTSInputColumn100)
        Dim columns As List(Of IDTSInputColumn100) = New List(Of IDTSInputColumn100)()

        For Each inputColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection

            If inputColumn.ExternalMetadataColumnID > 0 Then
                columns.Add(inputColumn)
            End If
        Next

        Return columns
    End Function

    ''' <summary>
    ''' Disposing the bulk job ends its lifetime with the execution; the next run creates a fresh
    ''' one in GetBulkJobObject.
    ''' </summary>
    Public Overrides Sub PostExecute()
        MyBase.PostExecute()
        'Erase stuff
        _columnNames = Nothing
        _columnIndexes = Nothing
        _xmlDocument = Nothing

        If _bulkJob IsNot Nothing Then
            _bulkJob.Dispose()
            _bulkJob = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Builds one record from the current row, in _columnNames order. Null columns are listed in
    ''' fieldsToNull and leave a Nothing slot in the Any array. Other values become XML elements
    ''' named after the field, or relationship elements for external references.
    ''' </summary>
    Private Function GetSalesForceObject(ByVal buffer As PipelineBuffer) As sObject
        If _sendDebugMessages Then
            ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Calling GetsObjectToInsert", "", 0, False)
        End If

        Dim salesForceObject As sObject = New sObject()

        Dim salesForceObjectColumnCount As Integer = _columnNames.Length 'howmay columns are we processing
        Dim xmlNodes As XmlElement() = New XmlElement(salesForceObjectColumnCount - 1) {}
        Dim i As Integer
        Dim objNullFields As ArrayList = New ArrayList()

        For i = 0 To salesForceObjectColumnCount - 1

            Dim xmlElement As XmlElement

            Dim sfColumnName As String = _columnNames(i) 'the current salesforce column name we are processing (as outlined in the salesforce.com object)
            Dim inputColumnBufferIndex As Integer = _columnIndexes(i)
            If buffer.IsNull(inputColumnBufferIndex) Then
                Dim salesforceNulledValue As String = sfColumnName
                objNullFields.Add(salesforceNulledValue)
            ElseIf Not buffer(inputColumnBufferIndex).Equals(DBNull.Value) Then
                Dim value As String
                Dim buffervalue = buffer(inputColumnBufferIndex)
                Dim longVal = TryCast(buffervalue, BlobColumn)
                ' Long columns arrive as BlobColumn. Image data is sent as Base64 text, text and
                ' ntext as strings, and any other long type stops the row with an exception.
                If longVal IsNot Nothing Then
                    Select Case longVal.ColumnInfo.DataType
                        Case DataType.DT_IMAGE
                            'Output the value
                            Dim data = longVal.GetBlobData(0, CInt(longVal.Length))
                            value = Convert.ToBase64String(data)

                            Exit Select

                        Case DataType.DT_TEXT, DataType.DT_NTEXT
                            value = buffer.GetString(inputColumnBufferIndex)

                            Exit Select

                        Case Else
                            Throw New Exception("Unhandled long data.")
                    End Select
                Else
                    Dim columnInfo = buffer.GetColumnInfo(inputColumnBufferIndex)

                    Select Case columnInfo.DataType
                        Case DataType.DT_DBDATE
                            ' DT_DBDATE uses the sortable "s" pattern, which carries no zone
                            ' marker.
                            value = Convert.ToDateTime(buffervalue).ToString("s")
                            Exit Select
                        Case DataType.DT_DATE, DataType.DT_DBTIMESTAMP
                            ' The T and Z in this custom pattern are copied literally, and
                            ' InvariantCulture fixes the separators; the value itself is not
                            ' shifted to UTC here.
                            value = Convert.ToDateTime(buffer.GetDateTime(inputColumnBufferIndex)).ToString("yyyy-MM-ddTHH:mm:ssZ", CultureInfo.InvariantCulture)
                            Exit Select
                        Case Else
                            ' Every other type uses invariant formatting, so decimals always use a
                            ' period.
                            value = Convert.ToString(buffervalue, CultureInfo.InvariantCulture)
                            Exit Select
                    End Select
                End If
                ' A reference column with ExternalID set is wrapped as a lookup,
                ' <RelationshipName><type>ReferenceType</type><ExternalID>value</ExternalID></RelationshipName>.
                ' The service then finds the related record by its external id instead of a raw
                ' id.
                If _externalFields.ContainsKey(sfColumnName) Then
                    Dim uef = _externalFields(sfColumnName)
                    xmlElement = _xmlDocument.CreateElement(uef.RelationshipName)
                    Dim xmlElementName = _xmlDocument.CreateElement("type")
                    xmlElementName.InnerText = uef.ReferenceType
                    Dim xmlNode1 As XmlNode = xmlElement.AppendChild(xmlElementName)
                    Dim xmlElementValue = _xmlDocument.CreateElement(uef.ExternalID)
                    xmlElementValue.InnerText = value
                    Dim xmlNode12 As XmlNode = xmlElement.AppendChild(xmlElementValue)
                Else
                    xmlElement = _xmlDocument.CreateElement(sfColumnName)
                    xmlElement.InnerText = value
                    ' Removes from the element's XML any uppercase hexadecimal character reference
                    ' for 0x00-0x08, 0x0B-0x0F, 0x10-0x1F or 0x7F. Tab and line feed references
                    ' are kept.
                    xmlElement.InnerXml = Regex.Replace(xmlElement.InnerXml, "&#x(0?[0-8B-F]|1[0-9A-F]|7F);", "")
                End If

                xmlNodes(i) = xmlElement
            Else
                Dim salesforceNulledValue As String = sfColumnName
                objNullFields.Add(salesforceNulledValue)
            End If
        Next

        salesForceObject.Any = xmlNodes
        salesForceObject.fieldsToNull = DirectCast(objNullFields.ToArray(GetType(String)), String())

        Return salesForceObject
    End Function

    ''' <summary>
    ''' Normal-mode loop: each row becomes a record, and when the list reaches _batchSize it is sent
    ''' with the current row index so that ProcessSaveResult can return the buffer there. The call
    ''' after the loop passes -1. With BatchSize 200 and 450 rows, sends happen at rows 199 and 399,
    ''' and the last 50 records go after the loop.
    ''' </summary>
    Private Function SaveSalesForceObjects(ByVal buffer As PipelineBuffer) As UInteger
        Dim objectList As ArrayList = New ArrayList()

        'The RecordCount variable will hold the total value of records processed.
        Dim RecordCount As UInteger = 0

        ' Process buffer and perform needed work.
        Dim destinationObjectName As String = CStr(ComponentMetaData.CustomPropertyCollection!DestinationObjectName.Value)

        While buffer.NextRow()
            ' This function gets the Salesforce Object.
            Dim salesForceObject As sObject = GetSalesForceObject(buffer)
            salesForceObject.type = destinationObjectName
            objectList.Add(salesForceObject)

            'When the objectlist count reaches the batch size the batch is inserted into Salesforce.
            If objectList.Count >= _batchSize Then
                RecordCount = RecordCount + SendDataToSalesForce(buffer, objectList, buffer.CurrentRow)
            End If
        End While

        ' Ensure the final batch is sent.

        RecordCount = RecordCount + SendDataToSalesForce(buffer, objectList, -1)

        Return RecordCount
    End Function

    ''' <summary>
    ''' Bulk-mode loop: each row's mapped values are copied into one reused array and added to the
    ''' bulk job. The job is sent whenever it holds BatchSize records, and the remainder after the
    ''' loop. Unlike Normal mode, values keep their buffer types except for long data.
    ''' </summary>
    Private Function SaveSalesForceObjectsInBulk(ByVal buffer As PipelineBuffer) As UInteger
        'called only in bulkmode
        Dim recordCount As UInteger = 0

        Dim bathcsize = Convert.ToInt32(ComponentMetaData.CustomPropertyCollection!BatchSize.Value)
        Dim destinationColumnCount As Integer = _columnNames.Length 'howmay columns are we processing

        Dim destinationObjectName As String = CStr(ComponentMetaData.CustomPropertyCollection!DestinationObjectName.Value)

        Dim salesforceObject As Object() = New Object(destinationColumnCount - 1) {}
        ' Once created, this local and _bulkJob refer to the same object; SendBatchToSalesForce
        ' works through the field.
        Dim bulkJob As SalesForceBulkJob = Nothing

        While buffer.NextRow()
            ' The job is created only when the buffer has a row, so an empty buffer never opens
            ' one.
            If bulkJob Is Nothing Then
                bulkJob = GetBulkJobObject()
            End If

            For salesforceColumnOrdinal As Integer = 0 To destinationColumnCount - 1
                Dim inputColumnBufferIndex As Integer = _columnIndexes(salesforceColumnOrdinal)
                Dim buffervalue = buffer(inputColumnBufferIndex)
                Dim longVal = TryCast(buffervalue, BlobColumn)
                If longVal IsNot Nothing Then
                    Dim colInfo As BufferColumn = longVal.ColumnInfo
                    Select Case colInfo.DataType
                        Case DataType.DT_IMAGE
                            'Output the value
                            'check destination name
                            If destinationObjectName.ToUpper(CultureInfo.InvariantCulture) <> "ATTACHMENT" Then
                                buffervalue = Convert.ToBase64String(longVal.GetBlobData(0, Convert.ToInt32(longVal.Length)))
                            Else
                                buffervalue = longVal.GetBlobData(0, Convert.ToInt32(longVal.Length))
                            End If

                            Exit Select

                        Case DataType.DT_TEXT, DataType.DT_NTEXT
                            buffervalue = buffer.GetString(inputColumnBufferIndex)

                            Exit Select

                        Case Else
                            Throw New Exception("Unhandled long data.")
                    End Select
                Else
                    ' Non-blob values are passed exactly as the buffer returns them, so their
                    ' formatting is left to the bulk job.
                    buffervalue = buffer(inputColumnBufferIndex)
                End If
                salesforceObject(salesforceColumnOrdinal) = buffervalue
            Next

            bulkJob.AddRowDataToJob(salesforceObject)

            If bulkJob.RecordsCount >= bathcsize Then
                recordCount += SendBatchToSalesForce(buffer, buffer.CurrentRow)
            End If
        End While

        recordCount += SendBatchToSalesForce(buffer, -1)

        Return recordCount
    End Function

    ''' <summary>
    ''' Sends the job's pending records as one batch and turns the outcome into result objects for
    ''' ProcessSaveResult. A job that is Nothing or empty returns 0 without any call. With
    ''' monitoring off, every row is reported as a SaveResult with an empty id; with monitoring on,
    ''' the call blocks until the batch leaves the InProgress and Queued states.
    ''' </summary>
    Private Function SendBatchToSalesForce(ByVal buffer As PipelineBuffer, ByVal rowIndex As Integer) As UInteger
        Dim recordCount As UInteger = 0

        If _bulkJob Is Nothing OrElse _bulkJob.RecordsCount <= 0 Then
            Return recordCount
        End If

        ' The count is read before SendBatch, so it is the number of rows the results must map
        ' back onto.
        recordCount = _bulkJob.RecordsCount
        Dim batchID = _bulkJob.SendBatch()
        ' results gets one slot per pending record; the monitored Completed branch replaces it
        ' with the parsed array.
        Dim results(System.Convert.ToInt32(recordCount - 1)) As Object
        If MonitorBulkBatchResults Then
            'Wait for the batch to complete then interpret results.
            Dim status = GetBatchStatus(batchID)
            If status.State = Completed Then
                Dim bulkResults = _bulkJob.GetBatchResults(batchID)
                results = ProcessBatchResults(bulkResults)
            ElseIf status.State = Failed OrElse status.State = NotProcessed Then
                Throw New SalesForceBulkJobFailedException(String.Format(CultureInfo.InvariantCulture, "The bulk job failed with a status of '{0}'. Status message returned from salesforce was '{1}'.", status.State, status.StateMessage))
            End If
        Else
            'We need to create result objects with an empty id
            For i As Integer = 0 To System.Convert.ToInt32(recordCount - 1)
                results(i) = New SaveResult()
                DirectCast(results(i), SaveResult).id = String.Empty
            Next
        End If
        ProcessSaveResult(buffer, results, rowIndex)

        Return recordCount
    End Function

    ''' <summary>
    ''' Parses the comma-separated batch result into the same result types the web-service calls
    ''' return, reading Id, Success, Created and Error by position 0 to 3. Success is true only for
    ''' the exact lowercase text "true". A failed row gets a single Error whose message is the Error
    ''' column, and no id. The result type follows ActionType, not the file's content.
    ''' </summary>
    Private Function ProcessBatchResults(ByVal resultsString As String) As Object()
        Dim oReader As TextReader = New StringReader(resultsString)

        Dim reader As DelimitedReader = New DelimitedReader(oReader, True, ","c)

        Dim salesForceResults As List(Of Object) = New List(Of Object)()

        While reader.ReadNextRecord()
            Select Case ActionType
                Case Enums.SalesForceActionTypesEnum.Insert, Enums.SalesForceActionTypesEnum.Update

                    'Id,Success,Created,Error
                    Dim sv = New SaveResult()
                    sv.success = (reader(1) = "true")
                    If sv.success = False Then
                        Dim ax = New [Error]()
                        ax.message = reader(3)
                        sv.errors = New [Error]() {ax}
                    Else
                        sv.id = reader(0)
                    End If
                    salesForceResults.Add(sv)
                Case Enums.SalesForceActionTypesEnum.Upsert
                    'Id,Success,Created,Error
                    Dim sv = New UpsertResult()
                    ' Created decides whether ProcessSaveResult reports INSERTED or UPDATED.
                    sv.created = (reader(2) = "true")
                    sv.success = (reader(1) = "true")
                    If sv.success = False Then
                        Dim ax = New [Error]()
                        ax.message = reader(3)
                        sv.errors = New [Error]() {ax}
                    Else
                        sv.id = reader(0)
                    End If
                    salesForceResults.Add(sv)
                Case Enums.SalesForceActionTypesEnum.Delete
                    'ID Success Error
                    Dim sv = New DeleteResult()
                    sv.success = (reader(1) = "true")
                    If sv.success = False Then
                        Dim ax = New [Error]()
                        ax.message = reader(3)
                        sv.errors = New [Error]() {ax}
                    Else
                        sv.id = reader(0)
                    End If
                    salesForceResults.Add(sv)
            End Select
        End While

        Return salesForceResults.ToArray()
    End Function

    ''' <summary>
    ''' Creates the bulk job once and initializes it with the action, object, column header names,
    ''' upsert key, zip flag, file-buffer flag, temporary directory and concurrency mode. A
    ''' reference column with an external id gets the header RelationshipName.ExternalID; for
    ''' example, relationship Parent with key Code gives Parent.Code.
    ''' </summary>
    Private Function GetBulkJobObject() As SalesForceBulkJob
        If _bulkJob Is Nothing Then
            _bulkJob = New SalesForceBulkJob(SalesForceSforceService)
            Dim salesforceColumnCount As Integer = _columnNames.Length
            'columns names...
            Dim columns = New String(salesforceColumnCount - 1) {}
            For i As Integer = 0 To salesforceColumnCount - 1
                Dim columnName = _columnNames(i)
                If _externalFields.ContainsKey(columnName) Then
                    Dim uef = _externalFields(columnName)
                    columnName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0}.{1}", uef.RelationshipName, uef.ExternalID)
                End If
                columns(i) = columnName
            Next
            ' Zip handling is on only in BulkZip mode; UseFileBasedBuffer then chooses disk over
            ' memory for the zip.
            Dim useFileBuffer = Me.CurrentDestinationMode = Enums.SalesForceDestinationMode.BulkZip
            _bulkJob.InitalizeBulkJob(Me.ActionType, CStr(ComponentMetaData.CustomPropertyCollection!DestinationObjectName.Value), columns, Me.UpsertExternalIdColumn, useFileBuffer, Me.UseFileBasedBuffer, Me.BulkTemporaryDirectory, Me.ConcurrencyMode)
        End If

        Return _bulkJob
    End Function

    ''' <summary>
    ''' Hands each buffer to the Normal or bulk path and adds the processed count to a pipeline
    ''' performance counter. Any exception, including a row error under RD_FailComponent, is
    ''' reported and rethrown as an HRESULT exception. Debug mode reports the full exception text
    ''' instead of only the message.
    ''' </summary>
    Public Overrides Sub ProcessInput(inputID As Integer, buffer As PipelineBuffer)
        Try
            If _sendDebugMessages Then
                ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Calling ProcessInput", "", 0, False)
            End If
            Dim rowsProcessed As UInteger
            Select Case CurrentDestinationMode
                Case Enums.SalesForceDestinationMode.Normal
                    'Normal mode with objects
                    rowsProcessed = SaveSalesForceObjects(buffer)
                Case Else
                    rowsProcessed = SaveSalesForceObjectsInBulk(buffer)
            End Select

            ComponentMetaData.IncrementPipelinePerfCounter(103UI, rowsProcessed)
        Catch ex As Exception
            Dim cancel As Boolean = False
            If _sendDebugMessages Then
                ErrorSupport.FireErrorWithArgs(-1073548540, cancel, ex.ToString())
                ErrorSupport.FireErrorWithArgs(-1071607559, cancel, ComponentMetaData.IdentificationString)
                Throw New PipelineComponentHResultException(-1071607559)
            End If
            ErrorSupport.FireErrorWithArgs(-1073548540, cancel, ex.Message)
            ErrorSupport.FireErrorWithArgs(-1071607559, cancel, ComponentMetaData.IdentificationString)
            Throw New PipelineComponentHResultException(-1071607559)
        End Try
    End Sub

    ''' <summary>
    ''' Polls once per second with no upper limit, so a batch that stays queued keeps ProcessInput
    ''' waiting. Any other state is returned to the caller.
    ''' </summary>
    Private Function GetBatchStatus(ByVal batchID As String) As BatchStatus
        Dim statusResults = _bulkJob.GetBatchStatus(batchID)
        While statusResults.State = InProgress OrElse statusResults.State = Queued 'wait while the job is still running.
            System.Threading.Thread.Sleep(1000)
            statusResults = _bulkJob.GetBatchStatus(batchID)
        End While
        Return statusResults
    End Function

    ''' <summary>
    ''' Sends the pending records through the call that matches ActionType, then clears the list so
    ''' the next batch starts empty. An empty list returns 0 without any call.
    ''' </summary>
    Private Function SendDataToSalesForce(ByVal buffer As PipelineBuffer, ByVal objectList As ArrayList, ByVal rowIndex As Integer) As UInteger
        If _sendDebugMessages Then
            ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Calling SendDataToSalesForce", "", 0, False)
        End If

        Dim RecordCount As UInteger = 0

        If objectList.Count > 0 Then
            Dim salesForceObjects As sObject() = DirectCast(objectList.ToArray(GetType(sObject)), sObject())

            Select Case ActionType
                Case Enums.SalesForceActionTypesEnum.Insert 'configured to create
                    Dim results As SaveResult() = DirectCast(SalesForceSforceService, SalesForceConnectionManager.SalesForceConnection.GzipSforceService).RunCreate(salesForceObjects)
                    RecordCount = ProcessSaveResult(buffer, results, rowIndex)
                Case Enums.SalesForceActionTypesEnum.Update 'configured to update
                    Dim results As SaveResult() = DirectCast(SalesForceSforceService, SalesForceConnectionManager.SalesForceConnection.GzipSforceService).RunUpdate(salesForceObjects)
                    RecordCount = ProcessSaveResult(buffer, results, rowIndex)
                Case Enums.SalesForceActionTypesEnum.Delete 'configured to delete
                    Dim salesForceObjectCount As Integer = salesForceObjects.Length
                    Dim ids(salesForceObjectCount - 1) As String
                    For i As Integer = 0 To salesForceObjectCount - 1
                        ' Delete sends only the text of each record's first element. This works
                        ' because ReinitializeMetaData keeps only the id field for Delete.
                        ids(i) = salesForceObjects(i).Any(0).InnerText
                    Next
                    Dim results As DeleteResult() = DirectCast(SalesForceSforceService, SalesForceConnectionManager.SalesForceConnection.GzipSforceService).RunDelete(ids)
                    RecordCount = ProcessSaveResult(buffer, results, rowIndex)
                Case Enums.SalesForceActionTypesEnum.Upsert 'configured to upsert
                    Dim results As UpsertResult() = DirectCast(SalesForceSforceService, SalesForceConnectionManager.SalesForceConnection.GzipSforceService).RunUpsert(Me.UpsertExternalIdColumn, salesForceObjects)
                    RecordCount = ProcessSaveResult(buffer, results, rowIndex)
            End Select
            objectList.Clear()
        End If
        Return RecordCount
    End Function

    ''' <summary>
    ''' Maps results back onto the rows that produced them. Result i belongs to the i-th row of the
    ''' batch, so the buffer is first moved back to the batch's first row, then each row is routed
    ''' and advanced in turn. For a batch of 200 sent at row 399 the start is 399 - 199 = 200; for
    ''' the first batch at row 199, 199 - 200 is negative, so the start is 0. It returns the number
    ''' of results handled.
    ''' </summary>
    Private Function ProcessSaveResult(ByVal buffer As PipelineBuffer, ByVal results As Object(), ByVal rowIndex As Integer) As UInteger
        If _sendDebugMessages Then
            ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Calling ProcessSaveResult", "", 0, False)
        End If
        Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)

        ' First, take the results we get back and put the ID from Salesforce.com on each row.

        Dim resultCount As Integer = results.Length
        Dim errors As StringBuilder = New StringBuilder()
        Dim idErrorDescription As Integer = -1, idSyncErrorID As Integer = -1

        Try

            If (buffer.CurrentRow - resultCount) < 0 Then
                buffer.CurrentRow = 0
            Else
                buffer.CurrentRow = buffer.CurrentRow - (resultCount - 1)
            End If


        Catch ex As Exception
            ' If moving the row throws, the start is counted back from the end of the buffer; for
            ' example, RowCount 450 with 50 results starts at row 400.
            buffer.CurrentRow = buffer.RowCount - resultCount
        End Try

        Dim resultsType As ResultsTypeEnum = ResultsTypeEnum.SaveResults
        ' The result type is taken from the first element, so every result in one call must be of
        ' the same type, and at least one must exist.
        If TypeOf (results(0)) Is SaveResult Then
            resultsType = ResultsTypeEnum.SaveResults
        End If
        If TypeOf (results(0)) Is DeleteResult Then
            resultsType = ResultsTypeEnum.DeleteResult
        End If
        If TypeOf (results(0)) Is UpsertResult Then
            resultsType = ResultsTypeEnum.UpsertResult
        End If
        For rowCount As Integer = 0 To resultCount - 1
            ' Get the object.
            Dim result As [Object] = results(rowCount)

            ' Gather some data from the result.
            Dim id = [String].Empty
            Dim success As Integer = -1, statusMessage As String = String.Empty
            Dim errorObject As [Error]() = Nothing
            Select Case resultsType
                Case ResultsTypeEnum.SaveResults
                    Dim saveResult As SaveResult = DirectCast(result, SaveResult)
                    id = saveResult.id
                    errorObject = saveResult.errors
                    If ActionType = Enums.SalesForceActionTypesEnum.Insert Then
                        ' SaveResult serves both insert and update, so the label comes from
                        ' ActionType; any action other than Insert is labelled UPDATED.
                        statusMessage = CStr(IIf(saveResult.success, "INSERTED", ""))
                    Else
                        statusMessage = CStr(IIf(saveResult.success, "UPDATED", ""))
                    End If
                    Exit Select
                Case ResultsTypeEnum.DeleteResult
                    Dim deleteResult As DeleteResult = DirectCast(result, DeleteResult)
                    id = deleteResult.id
                    errorObject = deleteResult.errors
                    statusMessage = CStr(IIf(deleteResult.success, "DELETED", ""))

                    Exit Select
                Case ResultsTypeEnum.UpsertResult
                    Dim upsertResult As UpsertResult = DirectCast(result, UpsertResult)
                    id = upsertResult.id
                    errorObject = upsertResult.errors
                    ' Upsert takes its label from created, not success; a failed upsert goes to
                    ' HandleSalesForceError, where the label is not used.
                    statusMessage = CStr(IIf(upsertResult.created, "INSERTED", "UPDATED"))


                    Exit Select
            End Select

            'Place the successful record ids into the Success output.
            If _idColumnIndex <> -1 Then
                ' Set Id on the buffer.
                buffer(_idColumnIndex) = id
            End If
            ' A result with no errors array counts as a success.
            If errorObject Is Nothing Then
                If _useLegacyOutput Then
                    ' Legacy mode sends successful rows to the error output with code -1, carrying
                    ' the Id written above. Under any other disposition the row is not directed at
                    ' all.
                    If input.ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow Then
                        Dim gotOutputInfo As Boolean = GetErrorOutputInfo(idErrorDescription, idSyncErrorID)
                        buffer.DirectErrorRow(idErrorDescription, success, _errorDescriptionColumnIndex)
                    End If
                Else 'use the success output
                    ' The three cached values are set together in GetUseLegacyOutputMode, so a set
                    ' output id is taken to mean both column indexes are valid.
                    If _successOutputId <> -1 Then
                        buffer(_salesForceIdColumnIndex) = id
                        buffer(_rowResultColumnIndex) = statusMessage
                        buffer.DirectRow(_successOutputId)
                    End If
                End If
            Else
                'We have an error so process the error message.
                HandleSalesForceError(buffer, errorObject, input, idErrorDescription, idSyncErrorID, errors)
            End If

            ' Advance to the next available row.
            buffer.NextRow()
        Next

        ' Reset CurrentRow back to the one that came in.  No need to be defensive, leave the buffer as-is.
        If rowIndex > -1 Then
            ' Returning to rowIndex lets the caller's NextRow loop resume after the row that
            ' triggered the send; -1 marks the final batch.
            buffer.CurrentRow = rowIndex
        End If
        Return CUInt(resultCount)
    End Function

    ''' <summary>
    ''' Applies the input's error disposition to a failed row. RD_FailComponent reports the 1-based
    ''' row number with the error text and throws, ending the execution. RD_RedirectRow writes the
    ''' text and sends the row to the error output. Any other disposition falls through, leaving the
    ''' row undirected.
    ''' </summary>
    Private Sub HandleSalesForceError(ByVal buffer As PipelineBuffer, ByVal errorObject As [Error](), ByVal input As IDTSInput100, ByRef idErrorDescription As Integer, ByRef idSyncErrorID As Integer, ByVal errors As StringBuilder)
        Dim errorText = GetErrorFromSalesForceError(errorObject)
        Dim gotOutputInfo As Boolean = GetErrorOutputInfo(idErrorDescription, idSyncErrorID)

        Dim statusCode = Convert.ToInt32(errorObject(0).statusCode)
        ' Only the first error's code is used, and a zero code becomes -1, so DirectErrorRow is
        ' never given 0.
        statusCode = Convert.ToInt32(IIf(statusCode = 0, -1, statusCode))
        Select Case input.ErrorRowDisposition

            Case DTSRowDisposition.RD_FailComponent
                errors.Append(ControlChars.CrLf).Append(String.Format(CultureInfo.InvariantCulture, "({0}) ", buffer.CurrentRow + 1)).Append(errorText)
                Dim cancel As Boolean = False
                ErrorSupport.FireErrorWithArgs(-1073548540, cancel, errors.ToString())
                Throw New PipelineComponentHResultException(-1073548540)


            Case DTSRowDisposition.RD_RedirectRow
                ' The ErrorDescription column may have been removed from the pipeline, so it is only written when it exists.
                If _errorDescriptionColumnIndex <> -1 Then
                    ' Put the error text into the error column, truncated to the column length.
                    buffer(_errorDescriptionColumnIndex) = Left(errorText, 1024)
                    ' idErrorDescription was filled by GetErrorOutputInfo through the ByRef
                    ' argument. The description column index is passed as the error column.
                    buffer.DirectErrorRow(idErrorDescription, statusCode, _errorDescriptionColumnIndex)

                    If _sendDebugMessages Then
                        ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - ErrorCode is " + statusCode.ToString(CultureInfo.InvariantCulture), "", 0, False)
                        ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - ErrorOutputId is " + idErrorDescription.ToString(CultureInfo.InvariantCulture), "", 0, False)
                        ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Row Error Description was " + errorText, "", 0, False)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Concatenates every error as "message [STATUS: code]" with no separator; two errors give "m1
    ''' [STATUS: A]m2 [STATUS: B]".
    ''' </summary>
    Private Function GetErrorFromSalesForceError(ByVal errorObject As [Error]()) As String
        If _sendDebugMessages Then
            ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Calling GetErrorFromSalesForceError", "", 0, False)
        End If

        Dim errorBuilder As StringBuilder = New StringBuilder()
        For i As Integer = 0 To errorObject.Length - 1
            Dim er = errorObject(i)
            Dim es As String = String.Format(CultureInfo.InvariantCulture, "{0} [STATUS: {1}]", er.message, er.statusCode)
            errorBuilder.Append(es)
        Next
        Return errorBuilder.ToString()
    End Function

    ''' <summary>
    ''' The input and output layout is fixed: adding or removing inputs, outputs or output columns
    ''' always fires an error and throws.
    ''' </summary>
    Public Overrides Function InsertInput(insertPlacement As DTSInsertPlacement, inputID As Integer) As IDTSInput100
        Dim fail As Boolean
        'fail the component -- this component does not support this
        ErrorSupport.FireError(-1071611890, fail)
        Throw New PipelineComponentHResultException(-1071611890)

    End Function
    Public Overrides Function InsertOutput(insertPlacement As DTSInsertPlacement, outputID As Integer) As IDTSOutput100
        Dim fail As Boolean
        'fail the component -- this component does not support this
        ErrorSupport.FireError(-1071611889, fail)
        Throw New PipelineComponentHResultException(-1071611889)

    End Function
    Public Overrides Function InsertOutputColumnAt(outputID As Integer, outputColumnIndex As Integer, name As String, description As String) As IDTSOutputColumn100
        Dim fail As Boolean
        'fail the component -- this component does not support this
        ErrorSupport.FireError(-1071611879, fail)
        Throw New PipelineComponentHResultException(-1071611879)
    End Function
    Public Overrides Sub DeleteInput(inputID As Integer)
        Dim fail As Boolean
        'fail the component -- this component does not support this
        ErrorSupport.FireError(-1071611888, fail)
        Throw New PipelineComponentHResultException(-1071611888)

    End Sub
    Public Overrides Sub DeleteOutput(outputID As Integer)
        Dim fail As Boolean
        'fail the component -- this component does not support this
        ErrorSupport.FireError(-1071611887, fail)
        Throw New PipelineComponentHResultException(-1071611887)

    End Sub
    ''' <summary>
    ''' Deleting an output column reports the same error code as deleting an output.
    ''' </summary>
    Public Overrides Sub DeleteOutputColumn(outputID As Integer, outputColumnID As Integer)
        Dim fail As Boolean
        'fail the component -- this component does not support this
        ErrorSupport.FireError(-1071611887, fail)
        Throw New PipelineComponentHResultException(-1071611887)
    End Sub

    ''' <summary>
    ''' Validates the Microsoft SQL Server Integration Services package version and component configuration.
    ''' </summary>
    ''' <returns>Returns the validation status for the component.</returns>
    Public Overrides Function Validate() As DTSValidationStatus
        ' The license check runs outside the Try, so anything it throws is not turned into
        ' VS_ISBROKEN by the Catch below.
        Licensing.CheckLicense("IsSalesforceDestinationEnabled")
        Try
            'run the base validate and if that fails return the status because no point in continuing
            Dim baseStat As DTSValidationStatus = MyBase.Validate()
            ' Only a corrupt base result returns at once. Any other base result goes through the
            ' checks below and can be replaced by VS_ISBROKEN.
            If baseStat = DTSValidationStatus.VS_ISCORRUPT Then
                Return baseStat
            End If

            Dim cancel As Boolean
            ' Exactly one input and two outputs (error and success) are expected; anything else is
            ' reported as corrupt.
            If ComponentMetaData.InputCollection.Count <> 1 Then
                ErrorSupport.FireErrorWithArgs(-1071636454, cancel, 1)
                Return DTSValidationStatus.VS_ISCORRUPT
            End If

            If ComponentMetaData.OutputCollection.Count <> 2 Then
                ErrorSupport.FireErrorWithArgs(-1071636456, cancel, 2)
                Return DTSValidationStatus.VS_ISCORRUPT
            End If

            'validate the object name connection.
            If String.IsNullOrEmpty(ComponentMetaData.CustomPropertyCollection!DestinationObjectName.Value.ToString()) Then
                ' A missing object name marks the component broken, but validation continues, so
                ' several errors can be reported in one pass.
                ErrorSupport.FireErrorWithArgs(-1071636414, cancel, "DestinationObjectName")
                baseStat = DTSValidationStatus.VS_ISBROKEN
            End If

            'validate the batch size.
            Dim batchSizeLimit As Integer = 200
            ' Normal mode accepts 1 to 200 rows per send and both bulk modes accept 1 to 10000.
            ' BatchSize 500 is therefore broken in Normal mode but valid in Bulk.
            If Me.CurrentDestinationMode = Enums.SalesForceDestinationMode.Bulk OrElse Me.CurrentDestinationMode = Enums.SalesForceDestinationMode.BulkZip Then
                batchSizeLimit = 10000
            End If
            Dim batchSize As Integer = Convert.ToInt32(ComponentMetaData.CustomPropertyCollection!BatchSize.Value)
            If batchSize <= 0 OrElse batchSize > batchSizeLimit Then
                ErrorSupport.FireErrorWithArgs(-1071636447, cancel, "BatchSize")
                baseStat = DTSValidationStatus.VS_ISBROKEN
            End If

            'validate connection manager
            'If connection manager is set and the salesforce connection is not null
            If baseStat = DTSValidationStatus.VS_ISVALID AndAlso Me.SalesForceSforceService IsNot Nothing Then
                ' we Do perform the next set Of validtions only if ValidateExternalMetadata Is True
                If ComponentMetaData.ValidateExternalMetadata Then
                    Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)
                    'check how many external colums do we have defined for the input
                    If input.ExternalMetadataColumnCollection.Count = 0 Then
                        'no external columns - but don't flag the component invalid - just request a reinitialization of the metadata
                        Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                    End If
                End If
            End If

            ' Check that all input columns are valid
            If ComponentMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection.Count <> ComponentMetaData.InputCollection(0).InputColumnCollection.Count Then
                ' Every upstream column is expected to be selected, as SetExternalColumns does. A
                ' new upstream column gives, say, 5 virtual columns against 4 input columns and
                ' asks for new metadata.
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            Return baseStat
        Catch ex As Exception
            'always fail on an exception at validation no matter what...
            Dim cancel As Boolean = False
            ErrorSupport.FireErrorWithArgs(-1073548540, cancel, String.Format(CultureInfo.InvariantCulture, "Could not run validation. Error was '{0}'", ex.Message))
            Return DTSValidationStatus.VS_ISBROKEN
        End Try
    End Function

    ''' <summary>
    ''' Runs, in order, each upgrade block whose threshold is at or above the stored version, then
    ''' stamps the attribute's version. A package stored at version 8 gets the RowResult column, the
    ''' concurrency mode, AssignmentRuleId and the monitor property; one stored at version 0 runs
    ''' every block.
    ''' </summary>
    Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)
        '/// component versions explained
        '/// version 0: Inital version pre GA
        '/// version 1: version for TF 'Santa Cruz GA
        '/// version 2: version for TF 'Santa Cruz SP1
        '/// Version 3: new properties 'UpsertExternalID'
        '/// Version 4: new properties 'AssignmentRule'
        '/// Version 5: new properties for 'DestinationMode' (Normal or Bulk)

        'PerformUpgrade the version number for the component
        Dim compver As Integer = (CType(System.Attribute.GetCustomAttribute(Me.[GetType](), GetType(Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute), False), Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute)).CurrentVersion
        If ComponentMetaData.Version < compver Then
            If ComponentMetaData.Version <= 1 Then
                'Pre Santa Cruz Beta
                SharedMethods.CreateCustomProperty(ComponentMetaData, "Action", "The action performed against the selected destination object", Enums.SalesForceActionTypesEnum.Insert, GetType(Enums.SalesForceActionTypesEnum).AssemblyQualifiedName, True)
                SharedMethods.CreateCustomProperty(ComponentMetaData, "UpsertExternalID", "The externalid column from the selected salesforce object used in the upsert process", "", "", True)
            End If
            '========================== Version 1 Update =====================================================
            'SP1 Update
            'Adding the custom propert UpsertExternalID
            If ComponentMetaData.Version <= 2 Then
                ' RenameOutputs changes only the output named Salesforce Destination Error Output.
                RenameOutputs()
            End If
            '========================== Version 2 Update =====================================================
            'Renaming the outputs
            If ComponentMetaData.Version <= 3 Then
                SharedMethods.CreateCustomProperty(ComponentMetaData, "AssignmentRule", "The assignment rule for lead and case objects", "", "", True)
            End If
            '========================== Version 3 Update =====================================================
            'Adding the AssignmentRule - for case and lead SalesForce objects
            If ComponentMetaData.Version <= 4 Then
                SharedMethods.CreateCustomProperty(ComponentMetaData, "DestinationMode", "Choose if data should be sent normally or with bulk insert", Enums.SalesForceDestinationMode.Normal, GetType(Enums.SalesForceDestinationMode).AssemblyQualifiedName, True).ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            End If
            '========================== Version 4 Update =====================================================
            'Adding the DestinationMode property for Bulk Mode
            If ComponentMetaData.Version <= 6 Then
                ' This block comes before the version 8 block because SetRowResultColumn expects
                ' the success output at index 1, which this step may create.
                UpgradeCustomPropertiesForLegacy()
            End If
            '========================== Version 6 Update =====================================================
            'Adding the new property UseLegacyOutputMode and AsynchronousOutput
            If ComponentMetaData.Version <= 7 Then
                Dim cp As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Use File Based Buffer In Bulk Zip Mode", "Set this option to true to store the temporary zip file created to send to SalesForce on disk instead of in memory", False, "", True, False)
                cp.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

                Dim newBulkFileDirectoryProperty As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Bulk Mode Temporary Directory", "Set this property to override the temporary directory (default of the current users personal folder) of where the zip files are created in bulkzip mode", String.Empty, "", True, False)
                newBulkFileDirectoryProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            End If
            '========================== Version 7 Update =====================================================
            'Adding properties Use File Based Buffer In Bulk Zip Mode and Bulk Mode Temporary Directory
            If ComponentMetaData.Version <= 8 Then
                SetRowResultColumn()
            End If
            '========================== Version 8 Update =====================================================

            If ComponentMetaData.Version <= 9 Then
                Dim concurrencyModeProperty As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Bulk Mode Job Concurrency Mode (Parallel or Serial)", "This sets the processing mode of the salesforce bulk api job. Parallel is the default and should be left as parallel unless you have a reason to select Serial", SalesForceBulkJob.ConcurrencyModeEnum.Parallel, "", True, False)
                concurrencyModeProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
                concurrencyModeProperty.TypeConverter = GetType(SalesForceBulkJob.ConcurrencyModeEnum).AssemblyQualifiedName

            End If
            '========================== Version 9 Update =====================================================

            If ComponentMetaData.Version <= 10 Then
                Dim assignmentRuleId = SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "AssignmentRuleId", "The assignment rule id for lead, case and account objects", String.Empty, "", True, False)
                assignmentRuleId.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            End If
            '========================================================================================================
            If ComponentMetaData.Version <= 11 Then
                Dim monitorBulkBatch = ComponentMetaData.CustomPropertyCollection.[New]()
                monitorBulkBatch.Name = "Monitor the bulk batch and wait for results"
                monitorBulkBatch.Description = "Use this setting if you want to monitor each batch for the results of the rows being transferred. If this option is not selected, the ID outputted to the success output is the batch id."
                monitorBulkBatch.Value = False
                monitorBulkBatch.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            End If
        End If

        ComponentMetaData.Version = compver
    End Sub

    ''' <summary>
    ''' Adds RowResult to the success output only when the lookup by name throws, so running it on
    ''' an output that already has the column changes nothing.
    ''' </summary>
    Private Sub SetRowResultColumn()
        Try
            Dim outputColumn As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(1).OutputColumnCollection("RowResult")
        Catch ex As Exception
            Dim outputColumn As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(1).OutputColumnCollection.[New]()
            outputColumn.Name = "RowResult"
            outputColumn.SetDataTypeProperties(DataType.DT_WSTR, 10, 0, 0, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Adds UseLegacyOutputMode as True, unlike the False default of new components, so upgraded
    ''' packages keep sending successes through the error output. When fewer than two outputs exist,
    ''' it also creates a success output with only SalesForceId.
    ''' </summary>
    Private Sub UpgradeCustomPropertiesForLegacy()
        SharedMethods.CreateCustomProperty(ComponentMetaData, "UseLegacyOutputMode", "Use multiple outputs and separate success results from error output", True, String.Empty, True).ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

        If ComponentMetaData.OutputCollection.Count < 2 Then
            Dim inputAsync As IDTSInput100 = ComponentMetaData.InputCollection(0)
            Dim successOutputAsync As IDTSOutput100 = ComponentMetaData.OutputCollection.New()
            successOutputAsync.Name = "SalesForce Destination Success Output"
            successOutputAsync.SynchronousInputID = inputAsync.ID
            successOutputAsync.ExclusionGroup = 1

            Dim newSfOutputCol As IDTSOutputColumn100 = successOutputAsync.OutputColumnCollection.New()
            newSfOutputCol.Name = "SalesForceId"
            newSfOutputCol.SetDataTypeProperties(DataType.DT_WSTR, 18, 0, 0, 0)

        End If

    End Sub

    ''' <summary>
    ''' For the output named exactly Salesforce Destination Error Output, sets exclusion group 1 and
    ''' adds the Id and ErrorDescription columns when missing, so PreExecute can find them. Other
    ''' outputs are left unchanged.
    ''' </summary>
    Private Sub RenameOutputs()
        For Each oOutput As IDTSOutput100 In ComponentMetaData.OutputCollection
            If oOutput.Name = "Salesforce Destination Error Output" Then
                oOutput.ExclusionGroup = 1
                Dim idExists As Boolean = False
                Dim errDescExists As Boolean = False
                For Each oOutputCol As IDTSOutputColumn100 In oOutput.OutputColumnCollection
                    If oOutputCol.Name = "Id" Then
                        idExists = True
                    End If
                    If oOutputCol.Name = "ErrorDescription" Then
                        errDescExists = True
                    End If
                Next
                If Not idExists Then
                    Dim newOutputColSF As IDTSOutputColumn100 = oOutput.OutputColumnCollection.[New]()
                    newOutputColSF.Name = "Id"
                    newOutputColSF.SetDataTypeProperties(DataType.DT_WSTR, 18, 0, 0, 0)
                End If

                If Not errDescExists Then
                    'errror description
                    Dim errorDescriptionOutputColumn As IDTSOutputColumn100 = oOutput.OutputColumnCollection.[New]()
                    errorDescriptionOutputColumn.Name = "ErrorDescription"
                    errorDescriptionOutputColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Tells ProcessSaveResult which result type to cast to; numbering starts at 1.
    ''' </summary>
    Private Enum ResultsTypeEnum
        SaveResults = 1
        DeleteResult
        UpsertResult
    End Enum

    ''' <summary>
    ''' Handles LogInfo from the WithEvents bulk job and passes the text on as an information event,
    ''' in debug mode only.
    ''' </summary>
    Private Sub SqlBulkJobLogReceived(messageText As String) Handles _bulkJob.LogInfo

        If _sendDebugMessages Then
            ComponentMetaData.FireInformation(0, ComponentMetaData.Name, messageText, "", 0, False)
        End If
    End Sub

End Class
End Namespace
