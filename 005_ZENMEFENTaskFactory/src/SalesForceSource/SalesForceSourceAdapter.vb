' Exposes SalesForce data as a data-flow source: a SOQL statement is run against the service, and
' each returned record becomes a row in the main output. Rows whose values fail conversion can go
' to a second, error output. At design time, ProvideComponentProperties lays out the properties
' and the two outputs, ReinitializeMetaData builds the columns from a describe call or from the
' first row of the query, and Validate asks for new metadata when the statement text changes. At
' run time the calls go AcquireConnections, then PreExecute, which runs the first page, then
' PrimeOutput, which fills the buffers and pages on, then PostExecute. The shared fields
' _mService, _mConnection and _mQueryResults carry state from one call to the next.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Xml
Imports System.Xml.Serialization
Imports ZENMEFEN.ExpressionEngine
Imports ZENMEFEN.TaskFactory.SalesForceConnectionManager.SalesForceConnection
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.SalesForce.Service
Imports sforce = ZENMEFEN.TaskFactory.SalesForce.Service

Namespace SalesForceSource

    ''' <summary>
    ''' The attribute's CurrentVersion of 6 is the target that PerformUpgrade reads by reflection,
    ''' so raising it requires a matching upgrade step.
    ''' </summary>
    <DtsPipelineComponent(DisplayName:="TF SalesForce Source", Description:="Retrieves data from SalesForce.com objects", IconResource:="ZENMEFEN.TaskFactory.salesforcesource.ico", CurrentVersion:=6, UITypeName:="ZENMEFEN.TaskFactory.SalesForceSource.UI.SalesForceSourceUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", ComponentType:=ComponentType.SourceAdapter)> _
    Public Class SalesForceSourceAdapter
        Inherits BasePipelineComponent
        ''' <summary>
        ''' Proxy set by AcquireConnections, or replaced in PreExecute when the session has lapsed.
        ''' The describe and query calls made during metadata building also use it.
        ''' </summary>
        Private _mService As SforceService
        ''' <summary>
        ''' Last statement recorded by Validate or ReinitializeMetaData. While it is empty, Validate
        ''' only records the statement and does not ask for new metadata.
        ''' </summary>
        Private _mPreviousStatement As String = String.Empty
        ''' <summary>
        ''' Current page of results: PreExecute sets the first page, PrimeOutput replaces it with
        ''' each later page, and PostExecute clears it.
        ''' </summary>
        Private _mQueryResults As QueryResult = Nothing
        ''' <summary>
        ''' Turned on in PreExecute by a component name ending in "--DEBUG". OutputDebugInfo emits
        ''' nothing unless this is True.
        ''' </summary>
        Private _mDebugMode As Boolean = False
        ''' <summary>
        ''' Buffer index of the ErrorDescription column in the error output. It stays -1 when
        ''' PreExecute cannot find that column, and PrimeOutput then skips writing the message.
        ''' </summary>
        Private _mErrorDescriptionIndex As Integer = -1
        Private _mConnection As ZENMEFEN.TaskFactory.SalesForceConnectionManager.SalesForceConnection = Nothing
        ''' <summary>
        ''' Dotted segments of the output column currently being matched. GetFieldIndexes overwrites
        ''' this for each column it processes.
        ''' </summary>
        Private _mColumnName() As String
        ''' <summary>
        ''' Filled from ConvertDatesToUTC in PreExecute. ReinitializeMetaData passes the field as it
        ''' stands, so until PreExecute has run it holds its initial True.
        ''' </summary>
        Private _convertToUtcDates As Boolean = True

        ''' <summary>
        ''' Builds a fresh component: one runtime connection, six custom properties, a data output
        ''' with external metadata and an error output with a description column. Properties marked
        ''' CPET_NOTIFY can be driven by package expressions.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()

            MyBase.ProvideComponentProperties()
            ' Clearing first leaves exactly one runtime connection, the one added below.
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            ComponentMetaData.UsesDispositions = True
            ComponentMetaData.Name = "TF SalesForce Source"

            SetComponentVersion()

            ' AcquireConnections looks the connection up by the name "SALESFORCE", so the two
            ' places must stay in step.
            Dim connection As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.New()
            connection.Name = "SALESFORCE"
            connection.Description = "Connection to the SalesForce.com account"


            ' PreExecute sends this value as the query batch size, so it caps the number of
            ' records in each page that PrimeOutput walks.
            Dim sfBatch As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New
            With sfBatch
                .Name = "BatchSize"
                .Value = 500
                .Description = "The number of rows returned in each batch from SalesForce.com"

            End With

            ' Validate and ReinitializeMetaData both reject an empty statement, so a new component
            ' stays broken until this is set.
            Dim sfQuery As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New
            With sfQuery
                .Name = "QueryStatement"
                .Description = "The statement used to query data from SalesForce.com"
                .Value = String.Empty
                .ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            End With

            ' ReinitializeMetaData describes this object when neither UseQuery nor a subquery
            ' applies, and also falls back to it when a query returns no rows.
            Dim sfQueryObject As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New
            With sfQueryObject
                .Name = "SalesForceObjectName"
                .Description = "The name of the SalesForce.com object"
                .Value = String.Empty
                .ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            End With

            ' When True, queries go through the query-all calls, which also return deleted
            ' records.
            Dim sfDeleted As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New
            With sfDeleted
                .Name = "IncludeDeleted"
                .Description = "Include deleted records in source data"
                .Value = False
                .ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            End With

            ' When True, output columns follow the select list of the statement instead of every
            ' field of the object.
            Dim isCustomQuery As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New
            With isCustomQuery
                .Name = "UseQuery"
                .Description = "Set to true if a custom query is being used"
                .Value = False
                .ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            End With

            Dim convertLocalToUTC As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New
            With convertLocalToUTC
                .Name = "ConvertDatesToUTC"
                .Description = "Set to true if the local dates should be converted to UTC before being used in a where statement"
                .Value = False
                .ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            End With

            ' Validate reports any input as corrupt, so the source must leave with none.
            ComponentMetaData.InputCollection.RemoveAll()
            ComponentMetaData.OutputCollection.RemoveAll()

            ' The data output is index 0 and the error output added below is index 1. Validate,
            ' PreExecute, PrimeOutput and ReinitializeMetaData all address the outputs by these
            ' positions.
            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.New
            output.Name = "SalesForce Data"

            ' Output columns are tied to external columns through ExternalMetadataColumnID, which
            ' ReinitializeMetaData uses when it removes columns.
            output.ExternalMetadataColumnCollection.IsUsed = True

            ComponentMetaData.ValidateExternalMetadata = True

            'this property will override the between version information set the SetComponentVersion sub
            ComponentMetaData.ContactInfo = "SalesForce.com Source;Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example"

            'add error output
            MyBase.AddErrorOutput("SalesForce Error Output", 0, 0)

            'add error description column to the error output
            Dim _errorDescription As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(1).OutputColumnCollection.New
            ' PreExecute finds this column by the name "ErrorDescription", so renaming it stops
            ' error messages from being written.
            _errorDescription.Name = "ErrorDescription"
            ' A Unicode string of 1024 characters holds the exception message that PrimeOutput
            ' writes for each redirected row.
            _errorDescription.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)


        End Sub

        ''' <summary>
        ''' Brings a saved component up to the attribute's version. The steps build on each other,
        ''' so an old layout passes through every later block. For example, a version 3 component
        ''' skips the error-output block, which requires version 2 or lower, but gains the
        ''' ErrorDescription column, UseQuery and ConvertDatesToUTC. The version is written at the
        ''' end even when no step ran.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)

            ' Reading CurrentVersion from the class attribute keeps the upgrade target equal to
            ' the declared version.
            Dim currentVersion As Integer = (CType(System.Attribute.GetCustomAttribute(Me.GetType(), GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute)).CurrentVersion
            If Me.ComponentMetaData.Version < currentVersion Then


                SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "IncludeDeleted", "Include deleted records in source data", False, "", True)

                ' The output-count check prevents a second error output on a version 2 or older
                ' component that already has one.
                If Me.ComponentMetaData.Version <= 2 AndAlso Me.ComponentMetaData.OutputCollection.Count < 2 Then
                    'add error output

                    MyBase.AddErrorOutput("SalesForce Error Output", 0, 0)

                    'add error description column to the error output
                    Dim _errorDescription As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(1).OutputColumnCollection.New
                    _errorDescription.Name = "ErrorDescription"
                    _errorDescription.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)

                    ' Existing data columns are mirrored so that redirected rows have a column for
                    ' every value. PrimeOutput finds those columns by name.
                    CopyColumnsFromOutputToErrorOutput()

                End If

                ' Version 3 components already had the error output but lacked the description
                ' column.
                If Me.ComponentMetaData.Version = 3 Then
                    Dim _errorDescription As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(1).OutputColumnCollection.New
                    _errorDescription.Name = "ErrorDescription"
                    _errorDescription.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)
                End If

                If ComponentMetaData.Version <= 4 Then
                    'add the custom property for UseQuery to see if an error should be thrown when a custom query is selected that uses a sub query and there is no data returned from the query
                    SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "UseQuery", "Set to true if a custom query is being used", True, "", True, False)
                End If


                If ComponentMetaData.Version <= 5 Then


                    SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "ConvertDatesToUTC", "Set to true if the local dates should be converted to UTC before being used in a where statement", False, "", True)

                End If

            End If
            ' The version is stamped even when the component was already current.
            Me.ComponentMetaData.Version = currentVersion
        End Sub

        ''' <summary>
        ''' Appends to the error output one column for each data output column, with the same name,
        ''' type, length, precision, scale and code page. It does not check for columns that already
        ''' exist.
        ''' </summary>
        Private Sub CopyColumnsFromOutputToErrorOutput()
            Dim errorOutput As IDTSOutput100 = Me.ComponentMetaData.OutputCollection.Item(1)

            Dim output As IDTSOutput100 = Me.ComponentMetaData.OutputCollection.Item(0)

            For Each errorColumn As IDTSOutputColumn100 In output.OutputColumnCollection
                Dim newCol = errorOutput.OutputColumnCollection.New()
                newCol.Name = errorColumn.Name
                newCol.SetDataTypeProperties(errorColumn.DataType, errorColumn.Length, errorColumn.Precision, errorColumn.Scale, errorColumn.CodePage)
            Next
        End Sub

        ''' <summary>
        ''' Checks run in order and stop at the first failure: base validation, no inputs, exactly
        ''' two outputs, then, only when external metadata is validated, a statement must exist,
        ''' columns must exist and the statement must be unchanged.
        ''' </summary>
        Public Overrides Function Validate() As DTSValidationStatus

            Licensing.CheckLicense("IsSalesforceSourceEnabled")

            Dim rc As DTSValidationStatus = MyBase.Validate()

            If rc = DTSValidationStatus.VS_ISCORRUPT Then
                Return rc
            End If

            ' A source component takes no inputs, so any input means the layout is damaged.
            If Me.ComponentMetaData.InputCollection.Count <> 0 Then
                Return DTSValidationStatus.VS_ISCORRUPT
            End If


            ' Exactly the data output and the error output are expected.
            If ComponentMetaData.OutputCollection.Count <> 2 Then
                Return DTSValidationStatus.VS_ISCORRUPT
            End If

            If Not Me.ComponentMetaData.ValidateExternalMetadata Then
                Return rc
            End If

            If String.IsNullOrEmpty(ComponentMetaData.CustomPropertyCollection("QueryStatement").Value.ToString()) Then
                ErrorSupport.FireErrorWithArgs(-1073548540, False, "QueryStatement was not specified")
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            ' An empty external column list means metadata was never built. Returning
            ' VS_NEEDSNEWMETADATA prompts the designer to call ReinitializeMetaData.
            If ComponentMetaData.OutputCollection(0).ExternalMetadataColumnCollection.Count = 0 Then
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            ' The comparison runs only after a statement has been recorded. For example, a stored
            ' "SELECT Id FROM Account" followed by "SELECT Id, Name FROM Account" stores the new
            ' text and asks for new metadata once; the next Validate with the same text returns
            ' rc.
            If _mPreviousStatement.Length > 0 Then
                If Not _mPreviousStatement = ComponentMetaData.CustomPropertyCollection("QueryStatement").Value.ToString() Then
                    _mPreviousStatement = ComponentMetaData.CustomPropertyCollection("QueryStatement").Value.ToString()
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If
            End If
            _mPreviousStatement = ComponentMetaData.CustomPropertyCollection("QueryStatement").Value.ToString()
            Return rc

        End Function

        Public Overrides Sub PreExecute()

            If ComponentMetaData.Name.EndsWith("--DEBUG") Then
                _mDebugMode = True
            End If

            'get the indexes of the error columns
            Try
                ' A missing ErrorDescription column is tolerated: the exception is swallowed and
                ' the index stays -1.
                _mErrorDescriptionIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.OutputCollection(1).Buffer, ComponentMetaData.OutputCollection(1).OutputColumnCollection("ErrorDescription").LineageID)

            Catch

            End Try

            MyBase.PreExecute()

            _mService.QueryOptionsValue = New QueryOptions()
            ' The BatchSize property becomes the page size requested for every query and queryMore
            ' call.
            _mService.QueryOptionsValue.batchSize = System.Convert.ToInt32(ComponentMetaData.CustomPropertyCollection("BatchSize").Value)
            _mService.QueryOptionsValue.batchSizeSpecified = True

            ' The property is read here, so the UTC conversion flag is set before the statement's
            ' variables are replaced.
            _convertToUtcDates = System.Convert.ToBoolean(SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "ConvertDatesToUTC").Value)


            Dim queryStatement As String = ComponentMetaData.CustomPropertyCollection("QueryStatement").Value.ToString()
            ' Package variables in the statement are resolved through the VariableDispenser before
            ' the query is sent, with the UTC flag passed along.
            Dim queryString As String = ReplaceVariablesInSql(queryStatement, VariableDispenser, _convertToUtcDates)

            OutputDebugInfo("Query string: " + queryString)


            Dim isDeletedRecordsNeeded As Boolean = System.Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("IncludeDeleted").Value)


            ' The session may have expired or been dropped since AcquireConnections, so the
            ' service is rebuilt before querying.
            If Not _mConnection.IsSessionValid() OrElse Not _mConnection.IsConnected() Then
                _mService = DirectCast(_mConnection.Connect(), SforceService)
            End If
            ' Only the first page is fetched here. PrimeOutput fetches the rest with the query
            ' locator.
            If isDeletedRecordsNeeded Then
                _mQueryResults = DirectCast(_mService, GzipSforceService).RunQueryAll(queryString)
            Else
                _mQueryResults = DirectCast(_mService, GzipSforceService).RunQuery(queryString)
            End If

        End Sub

        ''' <summary>
        ''' Detects an element that carries an "xsi:type" attribute, looked up by its qualified
        ''' name.
        ''' </summary>
        Private Function IsXSIType(ByVal element As XmlElement) As Boolean
            Return Not element.Attributes("xsi:type") Is Nothing
        End Function

        Private Function FindColumnIndex(ByVal item As XmlElement) As Boolean
            Dim result As Boolean = _mColumnName(0).Equals(item.LocalName, StringComparison.OrdinalIgnoreCase)
            If result OrElse (Not result AndAlso _mColumnName.Length <= 1) Then
                Return result
            Else
                ' Check XSI:TYPE
                If Not IsXSIType(item) Then
                    Return False
                Else
                    Dim newItem As XmlElement = item
                    Dim i As Integer = 1
                    Do
                        newItem = GetElementItem(newItem, _mColumnName(i), item.NamespaceURI)
                        If newItem Is Nothing Then
                            newItem = item
                        End If
                        i += 1
                    Loop While (Not newItem Is Nothing AndAlso i < _mColumnName.Length)
                    Return newItem IsNot (Nothing)
                End If
            End If
        End Function

        ''' <summary>
        ''' For each data output column, finds the position of the matching element in the record's
        ''' Any array. Dotted names are split and their segments are tried in order, so the first
        ''' segment matching a top-level element wins. For example, "Account.Name" on a record with
        ''' elements Id and Account maps to 1. An unmatched column gets -1 and a warning. The record
        ''' defaults to the first one on the current page, and an empty page returns Nothing.
        ''' </summary>
        Private Function GetFieldIndexes(Optional ByVal obj As sObject = Nothing) As Integer()
            Dim fieldIndexes As Integer() = Nothing
            If _mQueryResults.size > 0 Then
                If obj Is Nothing Then
                    obj = _mQueryResults.records(0)
                End If

                Dim outCols As IDTSOutputColumnCollection100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection
                Dim size As Integer = outCols.Count
                ReDim fieldIndexes(size - 1)

                Dim outCol As IDTSOutputColumn100
                For j As Integer = 0 To size - 1
                    outCol = outCols(j)
                    ' The shared field is overwritten for each column, so it only ever holds the
                    ' segments of the latest column.
                    _mColumnName = outCol.Name.Split("."c)
                    Dim index As Integer = -1
                    For i As Integer = 0 To _mColumnName.Length - 1
                        ' Element local names are compared with segments ignoring case.
                        index = Array.FindIndex(obj.Any, Function(item As XmlElement) _
                                            _mColumnName(i).Equals(item.LocalName, StringComparison.OrdinalIgnoreCase))

                        If index >= 0 Then
                            Exit For
                        End If
                    Next

                    If index = -1 Then
                        ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "Missing column " & outCol.Name, "", 0)
                    End If
                    fieldIndexes(j) = index
                Next
            End If
            Return fieldIndexes
        End Function

        ''' <summary>
        ''' Returns the first child element with the given local name and namespace. The first pass
        ''' compares exactly and the second repeats the search ignoring case. Nothing is returned
        ''' when neither pass finds a match.
        ''' </summary>
        Private Function GetElementItem(ByVal fieldElement As XmlElement, ByVal localname As String, ByVal ns As String) As XmlElement
            Dim e = (From x As XmlNode In fieldElement.ChildNodes.Cast(Of XmlNode)().AsQueryable() _
                                                Where x.NodeType = XmlNodeType.Element AndAlso _
                                                x.LocalName.Equals(localname, StringComparison.InvariantCulture) AndAlso _
                                                x.NamespaceURI.Equals(ns, StringComparison.InvariantCulture)).FirstOrDefault()
            If e IsNot Nothing Then
                Return DirectCast(e, XmlElement)
            Else
                ' Workaround for Namespace URI issue
                Dim child As XmlNode = fieldElement.FirstChild
                While (Not child Is Nothing)
                    If child.NodeType = XmlNodeType.Element AndAlso child.LocalName.Equals(localname, StringComparison.OrdinalIgnoreCase) AndAlso child.NamespaceURI.Equals(ns, StringComparison.OrdinalIgnoreCase) Then
                        Return DirectCast(child, XmlElement)
                    End If
                    child = child.NextSibling
                End While
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Gets the field value from the record based on the field name, which can be nested into sub objects
        ''' </summary>
        ''' <param name="fieldElement"></param>
        ''' <param name="columnName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetValueFromSalesForceField(ByVal fieldElement As XmlElement, ByVal columnName() As String) As String
            ' Handle nested objects
            If columnName.Length > 1 Then
                Dim item As XmlElement
                ' Nested elements are searched in the namespace of the top-level element.
                Dim ns As String = fieldElement.NamespaceURI
                item = fieldElement
                ' Segment 0 is the element itself, so the walk starts at segment 1. A segment that
                ' is not found means the record holds no value for the column. For
                ' example, {"Account", "Owner", "Name"} walks Account, then Owner, then Name.
                Dim i As Integer = 1
                Do
                    item = GetElementItem(item, columnName(i), ns)
                    If item Is Nothing Then
                        Return Nothing
                    End If
                    i += 1
                Loop While i < columnName.Length
                ' The loop returns early on a missing segment, so item always holds the deepest
                ' element here.
                If Not item Is Nothing Then
                    fieldElement = item
                End If
            End If

            ' InnerXml and InnerText differ when the element holds markup or escaped characters,
            ' and the raw XML is then returned. For example, text A&B gives InnerXml "A&amp;B",
            ' which SetBufferValue's HtmlDecode turns back into "A&B" for string columns.
            If fieldElement Is Nothing Then
                Return Nothing
            ElseIf String.Compare(fieldElement.InnerText, fieldElement.InnerXml, StringComparison.Ordinal) <> 0 Then
                Return fieldElement.InnerXml
            Else
                Return fieldElement.InnerText
            End If
        End Function

        ''' <summary>
        ''' Writes one string into the buffer, converted for the column's data type. A null or empty
        ''' string becomes NULL. Parse failures and buffer exceptions are not caught here; they
        ''' reach PrimeOutput, which applies the column's disposition.
        ''' </summary>
        Private Sub SetBufferValue(ByVal buffer As PipelineBuffer, ByVal column As IDTSOutputColumn100, ByVal columnIndex As Integer, ByVal str As String)
            OutputDebugInfo("Set Buffer Value for " & column.Name & " with index " & columnIndex)

            Dim typeCode As DataType = column.DataType
            ' ==================== Set Null Value ======================
            If String.IsNullOrEmpty(str) Then
                buffer.SetNull(columnIndex)
                Return
            End If
            ' ==================== Set Buffer Value ====================
            Select Case typeCode
                Case DataType.DT_NUMERIC
                    ' NumberStyles.Any with the invariant culture accepts signs, thousands
                    ' separators and exponents. For example, "1,234.50" becomes 1234.50.
                    buffer(columnIndex) = Decimal.Parse(str, NumberStyles.Any, CultureInfo.InvariantCulture)
                Case DataType.DT_DBDATE, DataType.DT_DBTIMESTAMP
                    buffer(columnIndex) = Convert.ToDateTime(str, CultureInfo.InvariantCulture)
                Case DataType.DT_IMAGE
                    ' Binary columns arrive Base64-encoded in the SOAP response.
                    buffer(columnIndex) = Convert.FromBase64String(str)
                Case Else
                    ' Every other type is assigned as HTML-decoded text, and the buffer's own
                    ' conversion handles the rest.
                    buffer(columnIndex) = HttpUtility.HtmlDecode(str)
            End Select
        End Sub

        ''' <summary>
        ''' Sends an information event, and only in debug mode.
        ''' </summary>
        Private Sub OutputDebugInfo(ByVal debugInfo As String)
            If _mDebugMode Then ComponentMetaData.FireInformation(0, ComponentMetaData.Name, debugInfo, "", 0, False)
        End Sub

        ''' <summary>
        ''' Streams every record of every page into the main buffer. When a value fails, the
        ''' column's disposition decides the outcome: redirect moves the record to the error buffer,
        ''' fail raises an error and throws, and ignore leaves the value NULL. After each page,
        ''' queryMore is called with the locator until the result says it is done. Any exception
        ''' that escapes becomes a component failure, and both rowsets are always ended.
        ''' </summary>
        Public Overrides Sub PrimeOutput(outputs As Integer, outputIDs() As Integer, buffers() As PipelineBuffer)
            OutputDebugInfo("Setting buffer(0)")
            Dim sfBuffer As PipelineBuffer = buffers(0)
            Dim errorBuffer As PipelineBuffer = Nothing
            ' The error buffer is present only when the engine passes both outputs.
            If outputs = 2 Then
                OutputDebugInfo("Setting buffer(1)")
                errorBuffer = buffers(1)
            End If

            Try

                OutputDebugInfo("Setting OutputCollection(0)")
                Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
                Dim outCols As IDTSOutputColumnCollection100 = output.OutputColumnCollection

                OutputDebugInfo("Setting OutputCollection(1)")
                Dim errorOutput As IDTSOutput100 = ComponentMetaData.OutputCollection(1)

                Dim idIndex As Integer = 0, errorDescriptionIndex As Integer = 0
                GetErrorOutputInfo(idIndex, errorDescriptionIndex)

                Dim outCount As Integer = outCols.Count
                ' Indexes are computed once from the first record and reused for every later page.
                Dim cachedFieldIndexes As Integer() = GetFieldIndexes()

                ' The additional loop is for query paging
                While _mQueryResults.size > 0
                    ' Each page's records are processed before the next page is requested.
                    Dim sObjects As sforce.sObject() = _mQueryResults.records
                    For i As Integer = 0 To sObjects.Length - 1
                        OutputDebugInfo("Setting current record")
                        Dim current As sforce.sObject = sObjects(i)
                        sfBuffer.AddRow()
                        ' Limits the re-lookup below to once per record, however many columns are
                        ' missing.
                        Dim indexLookupDone As Boolean = False
                        For j As Integer = 0 To outCount - 1
                            Dim fieldIndex As Integer = cachedFieldIndexes(j)
                            Dim col As IDTSOutputColumn100 = Nothing
                            Dim strValue As String = Nothing
                            Try
                                ' A record can carry elements the first one lacked, so a missing
                                ' index triggers a full re-lookup against this record. The new
                                ' array replaces the cached one for all later records.
                                If fieldIndex = -1 AndAlso indexLookupDone = False Then
                                    cachedFieldIndexes = GetFieldIndexes(current)
                                    fieldIndex = cachedFieldIndexes(j)
                                    indexLookupDone = True
                                End If
                                If fieldIndex <> -1 Then
                                    OutputDebugInfo("Setting column(j)")
                                    col = outCols(j)
                                    ' Passing the split name lets nested relationship values be
                                    ' reached by descending from the matched element.
                                    strValue = GetValueFromSalesForceField(current.Any(fieldIndex), col.Name.Split("."c))
                                    ' The column index j is used directly as the buffer column
                                    ' index.
                                    SetBufferValue(sfBuffer, col, j, strValue)
                                End If
                            Catch overFlow As Exception
                                ' An errorCode that stays -1 marks a failure that is ignored
                                ' instead of redirected.
                                Dim errorCode As Integer = -1
                                Dim cancel As Boolean = False
                                ' Truncation follows TruncationRowDisposition. An ignore setting
                                ' matches neither Case, so errorCode stays -1.
                                If TypeOf overFlow Is DoesNotFitBufferException Then
                                    Select Case col.TruncationRowDisposition
                                        Case DTSRowDisposition.RD_RedirectRow
                                            errorCode = -1071628257
                                        Case DTSRowDisposition.RD_FailComponent
                                            ErrorSupport.FireErrorWithArgs(-1071607766, cancel, ComponentMetaData.IdentificationString, col.IdentificationString)
                                            Throw New PipelineComponentHResultException(-1071607766)
                                    End Select
                                ElseIf col.ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow Then
                                    ' An overflow gets its own code. Any other exception is
                                    ' reported with the HRESULT taken from it.
                                    errorCode = If(TypeOf overFlow Is OverflowException, -1071611003, Marshal.GetHRForException(overFlow))
                                ElseIf col.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent Then
                                    ' The failure path fires the detailed error, then throws,
                                    ' which the outer Catch turns into a component failure.
                                    Dim actualErrorCode As Integer
                                    If TypeOf overFlow Is OverflowException Then
                                        actualErrorCode = -1071607560
                                        ErrorSupport.FireErrorWithArgs(-1071607560, cancel, col.IdentificationString)
                                    Else
                                        actualErrorCode = Marshal.GetHRForException(overFlow)
                                    End If
                                    ErrorSupport.FireErrorWithArgs(-1071607767, cancel, ComponentMetaData.IdentificationString, actualErrorCode, col.IdentificationString)
                                    Throw New PipelineComponentHResultException(-1071607767)
                                End If

                                ' An ignored failure keeps errorCode at -1, and the row stays in
                                ' the main output with the failed column left NULL.
                                If errorBuffer IsNot Nothing AndAlso errorCode <> -1 Then
                                    ' The partly filled row is dropped, so the record appears only
                                    ' in the error output.
                                    sfBuffer.RemoveRow()
                                    errorBuffer.AddRow()

                                    Dim index As Integer = 0
                                    For Each sfcol As IDTSOutputColumn100 In output.OutputColumnCollection

                                        Try
                                            OutputDebugInfo("Setting error row")
                                            ' Error columns are found by the data column's name,
                                            ' which relies on AddOutputColumn and
                                            ' CopyColumnsFromOutputToErrorOutput giving both
                                            ' outputs the same names.
                                            index = BufferManager.FindColumnByLineageID(errorOutput.Buffer, errorOutput.OutputColumnCollection(sfcol.Name).LineageID)
                                            Dim ecol As IDTSOutputColumn100 = errorOutput.OutputColumnCollection(sfcol.Name)

                                            ' The data column's ID is turned into its position to
                                            ' pick the cached field index for that column.
                                            Dim sfcolindex As Integer = cachedFieldIndexes(output.OutputColumnCollection.GetObjectIndexByID(sfcol.ID))
                                            ' Values are read again from the record by each column's
                                            ' field index because the main buffer row is already gone. A
                                            ' failure here leaves only that one error column NULL.
                                            SetBufferValue(errorBuffer, ecol, index, GetValueFromSalesForceField(current.Any(sfcolindex), sfcol.Name.Split("."c)))

                                        Catch inner_ex As Exception
                                            OutputDebugInfo("Setting null value in exception 1")
                                            errorBuffer.SetNull(index)
                                        End Try
                                    Next

                                    OutputDebugInfo("SetErrorInfo")
                                    ' The message is written only when PreExecute found the
                                    ' description column.
                                    If _mErrorDescriptionIndex > -1 Then
                                        errorBuffer(_mErrorDescriptionIndex) = overFlow.Message
                                    End If

                                    ' Tags the error row with the error code and the ID of the
                                    ' column that failed.
                                    errorBuffer.SetErrorInfo(errorOutput.ID, errorCode, col.ID)
                                    ' The record's remaining columns are skipped, because the row
                                    ' has already left the main output.
                                    Exit For
                                End If
                            End Try
                        Next
                    Next
                    ' done marks the last page. Otherwise the locator fetches the next page, which
                    ' the loop processes.
                    If _mQueryResults.done Then
                        Exit While
                    Else
                        _mQueryResults = DirectCast(_mService, GzipSforceService).RunQueryMore(_mQueryResults.queryLocator)
                    End If
                End While

            Catch ex As Exception
                ' The full exception text is reported first, then the generic failure that stops
                ' the component.
                ErrorSupport.FireErrorWithArgs(-1073548540, False, ex.ToString())
                ErrorSupport.FireErrorWithArgs(-1071607563, False, ComponentMetaData.IdentificationString)
                Throw New PipelineComponentHResultException(-1071607563)
            Finally
                ' Both rowsets are ended even on failure, so downstream components are not left
                ' waiting for rows.
                sfBuffer.SetEndOfRowset()
                If errorBuffer IsNot Nothing Then
                    errorBuffer.SetEndOfRowset()
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Closes the SalesForce connection and drops the results. The service proxy field is kept.
        ''' </summary>
        Public Overrides Sub PostExecute()

            MyBase.PostExecute()

            _mConnection.Close()
            _mQueryResults = Nothing

        End Sub

        ''' <summary>
        ''' Resolves the "SALESFORCE" runtime connection to its connection manager and opens a
        ''' session. A missing connection entry, a missing manager or a connect failure each fire an
        ''' error and throw.
        ''' </summary>
        Public Overrides Sub AcquireConnections(transaction As Object)

            Dim runtimeConnection As IDTSRuntimeConnection100
            Dim cm As Microsoft.SqlServer.Dts.Runtime.ConnectionManager

            Try
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection("SALESFORCE")
            Catch ex As Exception
                ErrorSupport.FireErrorWithArgs(-1071611878, False, "SALESFORCE")
                Throw New PipelineComponentHResultException(-1071611878)
            End Try

            If runtimeConnection.ConnectionManager Is Nothing Then
                ErrorSupport.FireErrorWithArgs(-1071611877, False, runtimeConnection.ConnectionManagerID)
                Throw New PipelineComponentHResultException(-1071611877)
            End If

            cm = ZENMEFEN.TaskFactory.SalesForceConnectionManager.SharedMethods.GetConnectionManagerFromRuntimeCollection("SALESFORCE", ComponentMetaData)

            _mConnection = ZENMEFEN.TaskFactory.SalesForceConnectionManager.SharedMethods.GetConnectionFromConnectionManager(cm)

            ' A failed connect reports the outer message and, when present, the inner exception's
            ' message as well.
            Try
                _mService = DirectCast(_mConnection.Connect(), SforceService)
            Catch contactSalesForceExc As Exception
                Dim errMessage As String = contactSalesForceExc.Message
                If (contactSalesForceExc.InnerException IsNot Nothing) Then
                    errMessage = String.Format("Exception message: {0}. Inner Exception Message {1}.", errMessage, contactSalesForceExc.InnerException.Message)
                End If
                ErrorSupport.FireErrorWithArgs(-1073548540, False, errMessage)
                Throw New PipelineComponentHResultException(-1071611876)
            End Try

        End Sub

        ''' <summary>
        ''' Takes the select list between the first SELECT and the following FROM, splits it on
        ''' commas and lowercases each entry. A function call with one argument is named by its
        ''' alias when one follows, otherwise by an exprN counter. For example, "SELECT Id,
        ''' COUNT(Name) cnt, MAX(Amount) FROM Opportunity" gives id, cnt and expr0. Nothing is
        ''' returned when no SELECT...FROM is found.
        ''' </summary>
        Private Function GetColumnsFromQuery(ByVal query As String) As List(Of String)
            ' The lazy group stops at the first FROM, and whitespace is required on both sides of
            ' that keyword.
            Dim reg As New Regex("select[\s\n]+(.*?)[\s\r\n]+FROM[\s\r\n]+", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim matches As MatchCollection = reg.Matches(query)
            If matches.Count > 0 Then
                Dim cols As String() = matches(0).Groups(1).Value.Split(","c)
                Dim columns As New List(Of String)

                Dim count As Integer = 0
                For Each column As String In cols
                    Dim columnName As String = String.Empty

                    If column.Contains("(") Then 'check for sql function. this only handles a function with one input parameter
                        ' Group 1 is the function call and group 4 the optional alias word after
                        ' it.
                        Dim aliasRegEx As New Regex("([a-zA-Z0-9_-]+\(\s?[a-zA-Z0-9_-]+\s?\))((\s+|\n|\r\n)?([a-zA-Z0-9_-]+))?")
                        Dim searchResults As MatchCollection = aliasRegEx.Matches(column.Trim)

                        If searchResults.Count > 0 Then
                            columnName = searchResults(0).Groups(4).Value

                            If String.IsNullOrEmpty(columnName) Then
                                columnName = "expr" + count.ToString
                                count += 1
                            End If
                        Else
                            columnName = "expr" + count.ToString
                            count += 1
                        End If

                        columnName = columnName.Trim.ToLower

                    Else
                        columnName = column.Trim.ToLower
                    End If

                    columns.Add(columnName)
                Next
                Return columns
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Determines if the query being run contains a subquery
        ''' </summary>
        ''' <param name="query"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function IsSubqueryPresent(ByVal query As String) As Boolean
            ' Looks for parenthesized text containing FROM before the first "where", matched in
            ' any case. For example, "SELECT Name, (SELECT LastName FROM Contacts) FROM Account
            ' WHERE ..." gives True. A "where" at position 0 is ignored, so the whole text is
            ' checked.
            Dim whereIndex As Integer = query.IndexOf("where", StringComparison.OrdinalIgnoreCase)
            Dim checkSelectStatementOnly As String = query

            'only check through the statement until the where clause not what is in the where clause
            If (whereIndex > 0) Then
                checkSelectStatementOnly = query.Substring(0, whereIndex)
            End If

            ' Singleline lets the pattern span line breaks, so a subquery written over several
            ' lines is still found.
            Dim reg As New Regex("\(.*FROM.*\)", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Return reg.IsMatch(checkSelectStatementOnly)
        End Function

        ''' <summary>
        ''' Describes the object and keys its fields by API name. Dictionary.Add throws on a
        ''' duplicate name.
        ''' </summary>
        Private Function GetFieldsFromObjectName(ByVal objectName As String) As Dictionary(Of String, Field)
            Dim desc As DescribeSObjectResult = _mService.describeSObject(objectName)
            Dim fields As Field() = desc.fields
            Dim dic As New Dictionary(Of String, Field)
            For Each field As Field In fields
                dic.Add(field.name, field)
            Next
            Return dic
        End Function

        ''' <summary>
        ''' Rebuilds the output columns. With UseQuery or a subquery, fields come from the first row
        ''' the query returns, falling back to the object's describe filtered to the query's columns
        ''' when no row comes back. Otherwise every field of the object is used. Missing columns are
        ''' then added, stale ones removed, query-only names added and orphan error columns dropped.
        ''' </summary>
        Public Overrides Sub ReinitializeMetaData()

            MyBase.ReinitializeMetaData()

            Dim salesForceObject As String = ComponentMetaData.CustomPropertyCollection("SalesForceObjectName").Value.ToString()
            Dim useQuery As Boolean = System.Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("UseQuery").Value)

            Dim queryStatement As String = ComponentMetaData.CustomPropertyCollection("QueryStatement").Value.ToString()

            If String.IsNullOrEmpty(queryStatement) Then
                ErrorSupport.FireErrorWithArgs(-1071607640, False, "QueryStatement", ComponentMetaData.IdentificationString)
                Throw New PipelineComponentHResultException(-1071607640)
            End If

            ' Recording the statement here keeps the next Validate from asking for metadata again.
            _mPreviousStatement = queryStatement

            ' Make connection if not already made
            If (Me._mService Is Nothing) Then
                ' Metadata can be built before any runtime call, so the connection is opened on
                ' demand.
                Me.AcquireConnections(Nothing)
            End If

            Dim queryString As String = ReplaceVariablesInSql(queryStatement, Me.VariableDispenser, _convertToUtcDates)

            Dim queryColumns As List(Of String) = Nothing

            Dim salesForceFields As Dictionary(Of String, Field)
            ' Or evaluates both sides, so the subquery check runs even when UseQuery is True.
            If (useQuery Or IsSubqueryPresent(queryStatement)) Then
                queryColumns = GetColumnsFromQuery(queryString)
                salesForceFields = GetFieldsFromStatement(queryString)

                ' An empty result means the query returned no rows, so the select list filters the
                ' object's describe instead.
                If salesForceFields.Count = 0 Then
                    salesForceFields = GetFieldsFromObjectWithQuery(salesForceObject, queryString)
                End If
            Else
                salesForceFields = GetFieldsFromObjectName(salesForceObject)
            End If
            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
            Dim errorOutput As IDTSOutput100 = ComponentMetaData.OutputCollection(1)

            For Each field As KeyValuePair(Of String, Field) In salesForceFields
                'no location column supported
                If (field.Value.type <> fieldType.location) Then

                    ' A field with no name cannot become a column, so the component fails.
                    If String.IsNullOrEmpty(field.Key) Then
                        ErrorSupport.FireError(-1071615978, False)
                        Throw New PipelineComponentHResultException(-1071615978)
                    End If

                    ' queryColumns holds lowercased names, so keys are lowercased before
                    ' comparison. For example, a described Name field is removed when the query
                    ' selects only "id".
                    If queryColumns IsNot Nothing AndAlso Not queryColumns.Contains(field.Key.ToLower()) Then
                        Dim sfcol As IDTSOutputColumn100 = Nothing
                        Try
                            'Get the column from the output
                            sfcol = ComponentMetaData.OutputCollection(0).OutputColumnCollection(field.Key)

                            'Then remove it if it exists
                            If Not sfcol Is Nothing Then
                                Dim outputexternalMetaDataColumnId As Integer = output.OutputColumnCollection.GetObjectByID(sfcol.ID).ExternalMetadataColumnID
                                ComponentMetaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(sfcol.ID)
                                output.ExternalMetadataColumnCollection.RemoveObjectByID(outputexternalMetaDataColumnId)
                            End If
                        Catch
                            'if error occurs then ignore
                        End Try

                        'Do the same thing with the error output
                        Dim errcol As IDTSOutputColumn100 = Nothing
                        Try
                            errcol = ComponentMetaData.OutputCollection(1).OutputColumnCollection(field.Key)
                            If Not errcol Is Nothing Then
                                Dim errorExternalMetaDataColumnId As Integer = errorOutput.OutputColumnCollection.GetObjectByID(sfcol.ID).ExternalMetadataColumnID
                                ComponentMetaData.OutputCollection(1).OutputColumnCollection.RemoveObjectByID(errcol.ID)
                                errorOutput.ExternalMetadataColumnCollection.RemoveObjectByID(errorExternalMetaDataColumnId)
                            End If
                        Catch e As Exception

                        End Try
                    Else
                        Dim sfcol As IDTSOutputColumn100 = Nothing
                        Try
                            ' Looking up a column that does not exist throws. The catch leaves
                            ' sfcol as Nothing, and the column is then added.
                            sfcol = ComponentMetaData.OutputCollection(0).OutputColumnCollection(field.Key)
                        Catch

                        End Try
                        If sfcol Is Nothing Then
                            AddOutputColumn(field, output, errorOutput)
                        End If
                    End If

                End If
            Next

            Dim outputColumnIdList As New List(Of Integer)
            Dim errorColumnIdList As New List(Of Integer)

            ' A second pass removes columns whose names, compared with case, are not among the
            ' fields. IDs are collected first and removed afterward, so the collection is not
            ' changed while being enumerated.
            For Each column As IDTSOutputColumn100 In output.OutputColumnCollection

                'check for field in the current salesforce object
                Dim b As Boolean = False
                For Each item As KeyValuePair(Of String, Field) In salesForceFields
                    If column.Name = item.Key Then
                        b = True
                    End If
                Next

                If (Not b) Then
                    'remove the column that is no longer in salesforce from the output
                    outputColumnIdList.Add(column.ID)

                    'add the id of the column that of the column in the error collection with the same name and remove it
                    Dim errorValue As IDTSOutputColumn100 = errorOutput.OutputColumnCollection.OfType(Of IDTSOutputColumn100).FirstOrDefault(Function(x) (x.Name.Equals(column.Name, StringComparison.OrdinalIgnoreCase)))

                    If (Not errorValue Is Nothing) Then
                        errorColumnIdList.Add(errorValue.ID)
                    End If
                End If
            Next

            For Each id As Integer In outputColumnIdList
                ' The external column ID is read from the output column, so the external column
                ' must be removed before that output column.
                output.ExternalMetadataColumnCollection.RemoveObjectByID(output.OutputColumnCollection.GetObjectByID(id).ExternalMetadataColumnID)
                output.OutputColumnCollection.RemoveObjectByID(id)
            Next
            For Each id As Integer In errorColumnIdList
                errorOutput.OutputColumnCollection.RemoveObjectByID(id)
            Next

            ' Handle "AS" in query statement in SOQL
            If queryColumns IsNot Nothing Then
                ' Names from the select list with no external column, such as aliases or exprN
                ' names, are added as anyType columns of length 255.
                For Each str As String In queryColumns
                    If SharedMethods.GetExternalColumnByName(output.ExternalMetadataColumnCollection, str) Is Nothing Then
                        Dim fxC As New sforce.Field()
                        fxC.name = str
                        fxC.length = 255
                        fxC.soapType = sforce.soapType.xsdanyType
                        fxC.precision = 0
                        fxC.scale = 0
                        AddOutputColumn(New KeyValuePair(Of String, sforce.Field)(str, fxC), output, errorOutput)
                    End If
                Next
            End If

            ' Remove some columns in error output with special usage flags
            Dim specialErrorColumnIdList As New List(Of Integer)
            ' Error columns with no same-named data column are removed unless they carry special
            ' flags.
            For Each errorColumn As IDTSOutputColumn100 In errorOutput.OutputColumnCollection
                Dim colName As IDTSOutputColumn100 = errorColumn
                If errorColumn.SpecialFlags = 0 AndAlso output.OutputColumnCollection.OfType(Of IDTSOutputColumn100).FirstOrDefault(Function(x) x.Name.Equals(colName.Name, StringComparison.OrdinalIgnoreCase)) Is Nothing Then
                    specialErrorColumnIdList.Add(errorColumn.ID)
                End If
            Next
            For Each id As Integer In specialErrorColumnIdList
                errorOutput.OutputColumnCollection.RemoveObjectByID(id)
            Next

            ' An exclusion group and synchronous input of 0 keep the output asynchronous, which a
            ' source needs.
            output.ExclusionGroup = 0
            output.SynchronousInputID = 0

        End Sub

        ''' <summary>
        ''' Filters the object's describe to the names in the select list. Matching ignores case but
        ''' keeps the describe's own spelling as the key, and duplicates are added once. A default
        ''' KeyValuePair from FirstOrDefault means the column had no match.
        ''' </summary>
        Private Function GetFieldsFromObjectWithQuery(ByVal objectName As String, ByVal sqlWithVariablesReplaced As String) As Dictionary(Of String, Field)
            Dim salesForceFields As Dictionary(Of String, Field) = GetFieldsFromObjectName(objectName)

            Dim queryColumns As List(Of String) = GetColumnsFromQuery(sqlWithVariablesReplaced)

            Dim filteredFields As New Dictionary(Of String, Field)

            For Each column As String In queryColumns

                Dim field As KeyValuePair(Of String, Field) = salesForceFields.FirstOrDefault(Function(x) String.Compare(x.Key, column, True) = 0)

                If Not field.Equals(New KeyValuePair(Of String, Field)()) Then
                    If Not filteredFields.ContainsKey(field.Key) Then
                        filteredFields.Add(field.Key, field.Value)
                    End If
                End If
            Next

            Return filteredFields

        End Function

        ''' <summary>
        ''' Adds one field as an external column, a data column linked to it and a same-named error
        ''' column, all with the same type settings. New data columns fail the component on both
        ''' error and truncation until the user changes them.
        ''' </summary>
        Private Sub AddOutputColumn(ByVal field As KeyValuePair(Of String, Field), ByVal output As IDTSOutput100, ByVal errorOutput As IDTSOutput100)

            Dim dtsType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType = Nothing
            Dim len As Integer = Nothing
            Dim precision As Integer = Nothing
            Dim scale As Integer = Nothing
            Dim codepage As Integer = Nothing

            GetMetaDataFromField(field.Value, dtsType, len, precision, scale, codepage)


            Dim externalCol As IDTSExternalMetadataColumn100
            Dim outputCol As IDTSOutputColumn100

            externalCol = output.ExternalMetadataColumnCollection.New()
            externalCol.Name = field.Key
            externalCol.DataType = dtsType
            externalCol.Length = len
            externalCol.Precision = precision
            externalCol.Scale = scale
            externalCol.CodePage = codepage

            outputCol = output.OutputColumnCollection.New()
            outputCol.Name = field.Key
            outputCol.SetDataTypeProperties(dtsType, len, precision, scale, codepage)
            outputCol.ExternalMetadataColumnID = externalCol.ID
            outputCol.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
            outputCol.TruncationRowDisposition = DTSRowDisposition.RD_FailComponent
            outputCol.ErrorOrTruncationOperation = "SalesForce"

            Dim errorCol As IDTSOutputColumn100

            errorCol = errorOutput.OutputColumnCollection.New()
            errorCol.Name = field.Key
            errorCol.SetDataTypeProperties(dtsType, len, precision, scale, codepage)

        End Sub

        ''' <summary>
        ''' Runs the statement with a batch size of 1 and derives fields from the first record.
        ''' Plain elements are looked up in the record type's describe, and elements typed
        ''' sf:sObject are expanded into dotted names by GetFieldsFromHashTable. With no rows, it
        ''' throws if a subquery is present and otherwise returns an empty dictionary, which makes
        ''' the caller fall back.
        ''' </summary>
        Private Function GetFieldsFromStatement(ByVal statement As String) As Dictionary(Of String, sforce.Field)

            Dim fields As Dictionary(Of String, sforce.Field) = New Dictionary(Of String, sforce.Field)()

            _mService.QueryOptionsValue = New QueryOptions()
            ' Only one record is needed to read the shape of the result. PreExecute sets the real
            ' batch size before the data query runs.
            _mService.QueryOptionsValue.batchSize = 1
            _mService.QueryOptionsValue.batchSizeSpecified = True

            ' Describe first row of result
            Dim dsResult As QueryResult
            ' The IncludeDeleted setting applies here too, so the metadata is read from the same
            ' set of records that will be queried.
            Dim isDeletedRecordsNeeded As Boolean = System.Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("IncludeDeleted").Value)
            If isDeletedRecordsNeeded Then
                dsResult = _mService.queryAll(statement)
            Else
                dsResult = _mService.query(statement)
            End If
            ' Cache for custom object describe
            Dim typeCache As Dictionary(Of String, sforce.Field()) = Nothing

            ' typeCache holds one describe result for each object type for the duration of this
            ' call.
            If dsResult.records IsNot Nothing AndAlso dsResult.records.Length > 0 Then
                typeCache = New Dictionary(Of String, sforce.Field())()

                Dim sObject As sforce.sObject = dsResult.records(0)

                Dim j As Integer = 0
                Dim ln As Integer = sObject.Any.Length - 1

                While j <= ln
                    Dim element As XmlElement = sObject.Any(j)

                    ' Is this a SalesForce object type?
                    If IsSalesForceObjectType(element) Then
                        ' For SObject types just enumerate the columns
                        For Each de As KeyValuePair(Of String, sforce.Field) In GetFieldsFromHashTable(typeCache, element, element.LocalName)
                            ' Keys arrive already prefixed, for example "Account.Owner.Name".
                            Dim strToAdd As String = de.Key

                            fields.Add(strToAdd, de.Value)
                        Next
                    Else
                        fields.Add(element.LocalName, GetSingleField(typeCache, sObject.type, element))
                    End If
                    j += 1
                End While
            Else
                'there are no rows with the current query
                If IsSubqueryPresent(statement) Then
                    ' Relationship subquery columns appear only in returned data, so with no rows
                    ' their metadata cannot be derived.
                    Throw New Exception("Could not retrieve metadata for this table because there are zero rows of data. Because you're using a subquery, the SalesForce source cannot retrieve the metadata of the subquery without any rows being returned from this query.")
                End If
            End If

            Return fields
        End Function

        ''' <summary>
        ''' Returns True only when the xsi:type attribute is exactly "sf:sObject". A node that is
        ''' not an element has no attribute collection, and the Try absorbs the resulting exception.
        ''' </summary>
        Private Function IsSalesForceObjectType(ByVal node As XmlNode) As Boolean

            Dim typeAtt As XmlAttribute = Nothing
            Try
                typeAtt = node.Attributes("xsi:type")
            Catch
            End Try

            If typeAtt IsNot Nothing Then
                Return typeAtt.Value.Equals("sf:sObject")
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Walks the children of a relationship element and builds names prefixed with the parent
        ''' path. A "type" child sets the object type used to describe the later siblings, "done"
        ''' and "size" children are skipped, and nested sObject children are expanded recursively.
        ''' For example, an Account element with type, Id, Name and an Owner sObject gives
        ''' Account.Id, Account.Name and Account.Owner.Name.
        ''' </summary>
        Private Function GetFieldsFromHashTable(ByVal cache As Dictionary(Of String, sforce.Field()), ByVal element As XmlNode, ByVal parent As String) As Dictionary(Of String, sforce.Field)
            Dim fields As Dictionary(Of String, sforce.Field) = New Dictionary(Of String, sforce.Field)()
            ' SObject
            ' Send describe request
            Dim current As XmlNode
            ' Fields read before any "type" child are looked up under an empty type name.
            Dim currentElementType As String = String.Empty
            For Each current In element.ChildNodes
                Dim tmp As String = current.LocalName
                ' The combined test lets every child through except one named "done" in any case.
                If Not tmp.Equals("done", StringComparison.OrdinalIgnoreCase) OrElse tmp.Equals("queryLocator", StringComparison.OrdinalIgnoreCase) Then
                    If Not tmp.Equals("size", StringComparison.OrdinalIgnoreCase) Then
                        If tmp = "type" Then
                            currentElementType = current.InnerText
                        ElseIf tmp.Equals("id", StringComparison.OrdinalIgnoreCase) Then
                            'Need to see if a id field was selected if so add it to the list otherwise skip
                            If (Not fields.ContainsKey(String.Format("{0}.{1}", parent, tmp))) Then
                                ' The Id is added once for each parent path, however many Id
                                ' children appear.
                                fields.Add(String.Format("{0}.{1}", parent, tmp), GetSingleField(cache, currentElementType, current))
                            End If
                        Else
                            If IsSalesForceObjectType(current) Then
                                ' Extract inner columns
                                For Each de As KeyValuePair(Of String, sforce.Field) In GetFieldsFromHashTable(cache, current, String.Format("{0}.{1}", parent, tmp))
                                    fields.Add(de.Key, de.Value)
                                Next
                            Else
                                fields.Add(String.Format("{0}.{1}", parent, tmp), GetSingleField(cache, currentElementType, current))
                            End If
                        End If
                    End If
                End If
            Next
            Return fields
        End Function

        ''' <summary>
        ''' Describes objectType once and caches the result, then finds the field by local name
        ''' ignoring case. When the describe has no such field, as with aliases or aggregates, a
        ''' field is built from the node's xsi:type, defaulting to xsd:string. String fields built
        ''' this way get a length of 250.
        ''' </summary>
        Private Function GetSingleField(ByVal cache As Dictionary(Of String, sforce.Field()), ByVal objectType As String, ByVal fieldNode As XmlNode) As sforce.Field
            If Not cache.ContainsKey(objectType) Then
                Dim desc As DescribeSObjectResult = _mService.describeSObject(objectType)
                cache.Add(objectType, desc.fields)
            End If

            Dim field As sforce.Field = (Array.Find(cache(objectType), Function(item As sforce.Field) fieldNode.LocalName.Equals(item.name, StringComparison.OrdinalIgnoreCase)))

            If field Is Nothing Then
                field = New sforce.Field()
                field.name = fieldNode.LocalName
                Dim typeValue As String = (If((fieldNode.Attributes("xsi:type") Is Nothing), String.Empty, fieldNode.Attributes("xsi:type").Value))
                If String.IsNullOrEmpty(typeValue) Then
                    typeValue = "xsd:string"
                End If
                field.soapType = GetSoapTypeFromEnum((typeValue))
                If field.soapType = sforce.soapType.xsdstring Then
                    field.length = 250
                End If
            End If
            Return field
        End Function

        ''' <summary>
        ''' Maps an XML schema type name such as "xsd:int" to the soapType member whose XmlEnum name
        ''' matches, ignoring case. When nothing matches, xsdstring is returned.
        ''' </summary>
        Private Function GetSoapTypeFromEnum(ByVal type As String) As sforce.soapType
            Dim fi As soapType = sforce.soapType.xsdstring
            Dim fcType As Type = GetType(sforce.soapType)
            For Each val As Object In [Enum].GetValues(fcType)
                Dim attr As XmlEnumAttribute = DirectCast((fcType.GetField(val.ToString())).GetCustomAttributes(GetType(XmlEnumAttribute), True)(0), XmlEnumAttribute)
                If attr.Name.Equals(type, StringComparison.OrdinalIgnoreCase) Then
                    fi = DirectCast(val, soapType)
                    Exit For
                End If
            Next
            Return fi
        End Function

        ''' <summary>
        ''' The source has a fixed shape with no inputs, so adding an input is refused.
        ''' </summary>
        Public Overrides Function InsertInput(insertPlacement As DTSInsertPlacement, inputID As Integer) As IDTSInput100
            Return SharedMethods.PreventInsertInput(ComponentMetaData)
        End Function

        ''' <summary>
        ''' The two outputs are fixed, so adding an output is refused.
        ''' </summary>
        Public Overrides Function InsertOutput(insertPlacement As DTSInsertPlacement, outputID As Integer) As IDTSOutput100
            ErrorSupport.FireError(ErrorCodes.DTS_E_CANTINSERTOUTPUT, False)
            Throw New PipelineComponentHResultException(ErrorCodes.DTS_E_CANTINSERTOUTPUT)
        End Function

        ''' <summary>
        ''' Output columns come only from SalesForce metadata, so manual column insertion is
        ''' refused.
        ''' </summary>
        Public Overrides Function InsertOutputColumnAt(outputID As Integer, outputColumnIndex As Integer, name As String, description As String) As IDTSOutputColumn100
            ErrorSupport.FireError(-1071611879, False)
            Throw New PipelineComponentHResultException(-1071611879)
        End Function

        ''' <summary>
        ''' The component defines no inputs, so deleting one is refused.
        ''' </summary>
        Public Overrides Sub DeleteInput(inputID As Integer)
            ErrorSupport.FireError(ErrorCodes.DTS_E_CANTDELETEINPUT, False)
            Throw New PipelineComponentHResultException(ErrorCodes.DTS_E_CANTDELETEINPUT)

        End Sub

        ''' <summary>
        ''' The two outputs are fixed, so deleting one is refused.
        ''' </summary>
        Public Overrides Sub DeleteOutput(outputID As Integer)
            ErrorSupport.FireError(ErrorCodes.DTS_E_CANTDELETEOUTPUT, False)
            Throw New PipelineComponentHResultException(ErrorCodes.DTS_E_CANTDELETEOUTPUT)
        End Sub

        ''' <summary>
        ''' Applies the requested data type settings to any output column without checks.
        ''' SetBufferValue then converts values according to whatever type was chosen.
        ''' </summary>
        Public Overrides Sub SetOutputColumnDataTypeProperties(outputID As Integer, outputColumnID As Integer, dataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, length As Integer, precision As Integer, scale As Integer, codePage As Integer)
            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.GetObjectByID(outputID)
            Dim column As IDTSOutputColumn100 = output.OutputColumnCollection.GetObjectByID(outputColumnID)
            column.SetDataTypeProperties(dataType, length, precision, scale, codePage)
        End Sub


    End Class
End Namespace
