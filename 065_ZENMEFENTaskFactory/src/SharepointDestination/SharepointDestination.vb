' Writes rows from an SSIS data flow into a SharePoint list, creating, updating or deleting items
' according to the Action property. At design time ReinitializeMetaData reads the list's fields
' over the SharePoint connection, turns them into external metadata columns and keeps the user's
' input mappings across the refresh. At run time AcquireConnections opens the connection, and
' PreExecute maps each input column to a buffer index and a list field name. ProcessInput then
' turns each row into a Method element and sends them in batches of BatchSize through
' UpdateListItems. AddMarkupFromBuffer walks the returned results back over the same buffer rows
' to count successes and redirect or collect failures, and PostExecute clears the per-run state.
Imports System.ComponentModel
Imports System.Text
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Xml

Namespace SharepointDestination
''' <summary>
''' The TF Sharepoint Destination component
''' </summary>
<EditorBrowsable(EditorBrowsableState.Never)> _
<DtsPipelineComponent(UITypeName:="ZENMEFEN.TaskFactory.SharepointDestination.UI.SharepointDestinationUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
   CurrentVersion:=2, DisplayName:="TF Sharepoint Destination", _
   Description:="The Sharepoint Destination will insert, update or delete data into the selected Sharepoint list", _
   ComponentType:=ComponentType.DestinationAdapter, _
   IconResource:="ZENMEFEN.TaskFactory.sharepoint_destination.ico")> _
Public Class SharepointDestination
    Inherits BasePipelineComponent

    Private Const DataFlowPerfCounterRowsSentTotal As Integer = 103

    ''' <summary>
    ''' Set by AcquireConnections and closed and cleared by ReleaseConnections; ReinitializeMetaData
    ''' refuses to run without it, and Validate checks external metadata only while it is set.
    ''' </summary>
    Private cnnTransaction As SharePointConnection
    Private currentCulture As CultureInfo

    ''' <summary>
    ''' Buffer index of the error output's ErrorDescription column, found in PreExecute; stays -1
    ''' when the lookup fails, and redirected rows then carry no description.
    ''' </summary>
    Private errorIdCol As Integer = -1
    ''' <summary>
    ''' Despite its name this holds buffer column indexes, parallel to columnDestinations: entry i
    ''' is the buffer index whose value is written to the field named columnDestinations(i).
    ''' </summary>
    Private columnDataTypes As Integer()
    ''' <summary>
    ''' Internal SharePoint field names, taken from each external metadata column's Description, in
    ''' the same order as columnDataTypes.
    ''' </summary>
    Private columnDestinations As String()
    ''' <summary>
    ''' Accumulates the Method elements of the batch in progress; AddMarkupFromBuffer sends and
    ''' empties it.
    ''' </summary>
    Private xmlBuilder As StringBuilder

    ''' <summary>
    ''' Matches an unpaired low or high surrogate, or a control or non-character code point, none of
    ''' which can be sent inside the XML batch.
    ''' </summary>
    Private Shared ReadOnly cleanRegex As Regex = New Regex("(?<![\uD800-\uDBFF])[\uDC00-\uDFFF]|[\uD800-\uDBFF](?![\uDC00-\uDFFF])|[\x00-\x08\x0B\x0C\x0E-\x1F\x7F-\x9F\uFEFF\uFFFE\uFFFF]", RegexOptions.Compiled)
#Region "Design Time"
    ''' <summary>
    ''' Columns saved at version 1 or lower kept the display name in Description and the internal
    ''' name in Name; this swaps them to the current layout, where Name is the display name and
    ''' Description is the internal field name.
    ''' </summary>
    Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)
        ' Reads CurrentVersion from this class's own DtsPipelineComponent attribute, so raising
        ' that attribute value is what triggers an upgrade.
        Dim thisVersion As Integer = (DirectCast(Attribute.GetCustomAttribute(Me.[GetType](), GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute)).CurrentVersion

        If Me.ComponentMetaData.Version < thisVersion Then
            If Me.ComponentMetaData.Version <= 1 Then
                'Fix the prefixed column names sins
                For Each col As IDTSExternalMetadataColumn100 In Me.ComponentMetaData.InputCollection(0).ExternalMetadataColumnCollection
                    Dim ncp As IDTSCustomProperty100 = Nothing
                    Try
                        ' Indexing a missing property throws; the swallowed exception leaves ncp
                        ' as Nothing, which marks the column as not yet swapped.
                        ncp = col.CustomPropertyCollection("NameChanged")
                    Catch
                    End Try
                    If ncp Is Nothing Then
                        'Reverse the name and description
                        Dim tempName As String = col.Name
                        Dim tempDesc As String = col.Description
                        col.Name = tempDesc
                        col.Description = tempName

                        'Add a custom property so we won't do this backwards reversal if called again.
                        Dim cp As IDTSCustomProperty100 = col.CustomPropertyCollection.[New]()
                        cp.Name = "NameChanged"
                        cp.Value = True
                    End If

                Next

            End If

        End If
        ' The version is stamped even when no column needed changing, so the upgrade is not
        ' attempted again.
        Me.ComponentMetaData.Version = thisVersion
    End Sub
#End Region

#Region "Run Time"
    ''' <summary>
    ''' Converts one buffer cell to the text placed inside a Field element; long columns arrive as
    ''' BlobColumn objects and are read in full from offset 0, while other columns are formatted by
    ''' their buffer data type.
    ''' </summary>
    Private Function getValueAsString(buffer As PipelineBuffer, col As Int32) As String
        Dim objValue = buffer(col)
        Dim blobCol As BlobColumn = TryCast(objValue, BlobColumn)
        If blobCol IsNot Nothing Then
            Select Case blobCol.ColumnInfo.DataType
                Case DataType.DT_IMAGE
                    'Treat the value as a byte array
                    Return Convert.ToBase64String(blobCol.GetBlobData(0, CInt(blobCol.Length)))
                Case DataType.DT_TEXT
                    'Treat as strings
                    Return CleanString(Encoding.GetEncoding(blobCol.ColumnInfo.CodePage).GetString(blobCol.GetBlobData(0, CInt(blobCol.Length))))
                Case DataType.DT_NTEXT
                    Return CleanString(Encoding.Unicode.GetString(blobCol.GetBlobData(0, CInt(blobCol.Length))))
                Case Else
                    Throw New Exception("Unhandled long data.")
            End Select
        Else
            Dim columnInfo As BufferColumn = buffer.GetColumnInfo(col)

            Select Case columnInfo.DataType
                Case DataType.DT_BOOL
                    ' Booleans become "1" or "0", the form the error table below names as valid
                    ' for boolean fields.
                    Return IIf(buffer.GetBoolean(col), "1", "0").ToString()
                Case DataType.DT_DBDATE
                    ' The "u" format gives yyyy-MM-dd HH:mm:ssZ; replacing the space yields
                    ' yyyy-MM-ddTHH:mm:ssZ.
                    Return buffer.GetDate(col).ToString("u").Replace(" ", "T")
                Case DataType.DT_DATE, DataType.DT_DBTIMESTAMP, DataType.DT_DBTIMESTAMP2
                    Return buffer.GetDateTime(col).ToString("u").Replace(" ", "T")
                Case Else
                    ' Remaining types are formatted with the culture captured from the component's
                    ' LocaleID in PreExecute, so number and decimal separators follow that locale.
                    Return CleanString(Convert.ToString(objValue, currentCulture))
            End Select
        End If
    End Function

    ''' <summary>
    ''' Replaces each character matched by cleanRegex with a space, so "a", U+0001, "b" becomes "a
    ''' b"; Nothing and "" both return "".
    ''' </summary>
    Private Shared Function CleanString(input As String) As String
        If String.IsNullOrEmpty(input) Then
            Return ""
        Else
            Return (cleanRegex.Replace(input, " "))
        End If
    End Function

    ''' <summary>
    ''' Supplies text for a failed result when the server sent no ErrorText; codes outside the table
    ''' fall to "Unspecified error".
    ''' </summary>
    Private Function GetErrorCodeDescription(errorCode As UInteger) As String
        Select Case errorCode
            Case &H81020014UI
                Return "Invalid value for the column being updated"
            Case &H81020015UI
                Return "The changes requested are in conflict with changes by another user"
            Case &H81020016UI
                Return "A list item in the request does not exist"
            Case &H81020017UI, &H81020018UI, &H81020019UI
                Return "Unspecified error"
            Case &H8102001AUI
                Return "Invalid number value for a column being updated"
            Case &H8102001BUI
                Return "Invalid currency value for a column being updated"
            Case &H8102001CUI
                Return "Invalid datetime value for a column being updated"
            Case &H8102001DUI
                Return "Invalid column value for a column being updated"
            Case &H8102001EUI
                Return "Unspecified error"
            Case &H8102001FUI
                Return "Invalid boolean value (0 or 1) for a column being updated"
            Case &H81020020UI
                Return "Invalid hyperlink value for a column being updated"
            Case &H80020005UI
                Return "Invalid lookup value for a column being updated"
            Case &H8107090DUI
                Return "Folder already exists"
            Case Else
                Return "Unspecified error"
        End Select
    End Function

    ''' <summary>
    ''' Builds one Field element per mapped column for the current buffer row, using the parallel
    ''' arrays filled in PreExecute.
    ''' </summary>
    Private Function GetValueWithMarkup(buffer As PipelineBuffer, omitIdColumn As Boolean) As String
        Dim value = String.Empty
        For i As Integer = 0 To columnDestinations.Length - 1
            Dim col As String = columnDestinations(i)
            Dim columnId = columnDataTypes(i)

            ' Update writes the ID field itself before calling this, so skipping the mapped ID
            ' here keeps it from appearing twice.
            If omitIdColumn AndAlso col = "ID" Then
                Continue For
            End If

            ' A null cell produces no Field element at all rather than an empty one.
            If buffer.IsNull(columnId) Then
                Continue For
            End If
            Dim objValue = getValueAsString(buffer, columnId)

            ' SecurityElement.Escape replaces &, <, >, quotes and apostrophes, so a value "A&B" is
            ' sent as "A&amp;B" and cannot break the batch XML.
            value &= String.Format("<Field Name=""{0}"">{1}</Field>", col, Security.SecurityElement.Escape(objValue))
        Next
        Return value
    End Function

    ''' <summary>
    ''' Parses the batch text into an element for UpdateListItems; with no XmlResolver, external
    ''' entities and DTDs are not fetched while loading.
    ''' </summary>
    Private Function getXmlElementFromString(xmlString As String) As XmlElement
        Dim doc As XmlDocument = New XmlDocument()
        doc.XmlResolver = Nothing
        doc.LoadXml(xmlString)

        Return doc.DocumentElement
    End Function

    ''' <summary>
    ''' Sends the pending batch, then walks its results in order over the same buffer rows,
    ''' returning how many succeeded; with nothing pending it returns 0 and leaves the buffer
    ''' position alone.
    ''' </summary>
    Private Function AddMarkupFromBuffer(buffer As PipelineBuffer) As UInteger
        Dim rowCount As UInteger = 0
        Dim rowIncrement As UInteger = 1
        If (xmlBuilder.Length <> 0) Then
            ' OnError="Continue" makes the server go on past a failing Method, so one Result comes
            ' back for each Method and they line up with the buffer rows.
            Dim results = cnnTransaction.UpdateListItems(DestinationList, getXmlElementFromString(String.Format("<Batch OnError=""Continue"" ListVersion=""1"" ViewName="""">{0}</Batch>", xmlBuilder.ToString())))
            ' Emptied before the results are read, so the next batch starts clean even if result
            ' handling throws.
            xmlBuilder.Length = 0

            Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection(0)
            Dim output As IDTSOutput100 = Me.ComponentMetaData.OutputCollection(0)

            Dim resultCount As Integer = results.ChildNodes.Count
            Dim errorBuilder = New StringBuilder()

            Try
                ' Each Method appended a row and moved the buffer one row forward, so stepping
                ' back resultCount - 1 rows lands on the first row of this batch. Example: 200
                ' results with the buffer on the last of them moves back 199 rows.
                ' After the read loop has ended the buffer is already one past the last row, so
                ' one more row is stepped back.
                If buffer.CurrentRow >= buffer.RowCount Then
                    buffer.CurrentRow -= resultCount
                Else
                    buffer.CurrentRow -= (resultCount - 1)
                End If
            Catch ex As Exception
                ' If stepping back fails, the batch is assumed to be the last resultCount rows of
                ' the buffer.
                buffer.CurrentRow = buffer.RowCount - resultCount
            End Try

            Dim ns As XmlNamespaceManager = New XmlNamespaceManager(results.OwnerDocument.NameTable)
            ns.AddNamespace("pf", "http://schemas.microsoft.com/sharepoint/soap/")

            For result As Integer = 0 To resultCount - 1
                'Get the result element
                Dim resultEl As XmlElement = CType(results.ChildNodes(result), XmlElement)
                ' ErrorCode text has a two-character prefix before the hex digits; it is stripped
                ' and the rest parsed as hex, so "0x00000000" gives 0, meaning success.
                Dim resultCode As UInteger = UInteger.Parse(resultEl.SelectSingleNode("pf:ErrorCode", ns).InnerText.Substring(2), NumberStyles.AllowHexSpecifier)

                If resultCode = 0 Then
                    rowCount += rowIncrement
                Else
                    Dim errorDescription As String
                    Dim errorTextNode As XmlNode = resultEl.SelectSingleNode("pf:ErrorText", ns)
                    ' The server's own error text wins; the code table is only a fallback.
                    If errorTextNode Is Nothing OrElse errorTextNode.InnerText = "" Then
                        errorDescription = GetErrorCodeDescription(resultCode)
                    Else
                        errorDescription = errorTextNode.InnerText
                    End If

                    ' RedirectRow sends the current row to the error output at once; FailComponent
                    ' only gathers messages; any other disposition just leaves the row uncounted.
                    Select Case input.ErrorRowDisposition
                        Case DTSRowDisposition.RD_RedirectRow
                            If errorIdCol <> -1 Then
                                buffer(errorIdCol) = errorDescription
                            End If

                            buffer.DirectErrorRow(output.ID, -1, -1)
                        Case DTSRowDisposition.RD_FailComponent
                            ' Messages are tagged with the 1-based row position in the buffer, so
                            ' a failure at CurrentRow 4 reads "(5) ..." after a line break.
                            errorBuilder.Append(vbCrLf).Append((String.Format("({0}) ", (buffer.CurrentRow + 1)))).Append(errorDescription)
                    End Select
                End If
                'Advance the row
                buffer.NextRow()
            Next

            'Rewind the row position
            Try
                ' The loop leaves the buffer one past the batch's last row; stepping back one lets
                ' the NextRow call in ProcessInput move on to the first row after the batch. A
                ' failure here is ignored.
                buffer.CurrentRow -= 1
            Catch
            End Try
            ' Thrown only after every result has been processed, so the message lists all failed
            ' rows of the batch.
            If input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent AndAlso errorBuilder.Length > 0 Then
                Throw New Exception(errorBuilder.ToString)
            End If
        End If
        Return rowCount
    End Function

    ''' <summary>
    ''' Resolves the "SharePointTF" runtime connection created in ProvideComponentProperties,
    ''' acquires its object as a SharePointConnection and connects; each failing step fires an error
    ''' event and throws an HRESULT exception.
    ''' </summary>
    Public Overrides Sub AcquireConnections(transaction As Object)
        'Get the connection manager for the connection we just acquired 
        'And try to get it into the SharePointConnections
        cnnTransaction = Nothing
        Dim cnRT As IDTSRuntimeConnection100
        Dim cancel As Boolean

        Try
            cnRT = Me.ComponentMetaData.RuntimeConnectionCollection("SharePointTF")
        Catch ex As Exception
            ErrorSupport.FireErrorWithArgs(-1071611878, cancel, New Object() {"SharePointTF"})
            Throw New PipelineComponentHResultException(-1071611878)
        End Try

        Dim cm As IDTSConnectionManager100 = cnRT.ConnectionManager

        If cm Is Nothing Then
            ErrorSupport.FireErrorWithArgs(-1071611877, cancel, New Object() {cnRT.ConnectionManagerID})
            Throw New PipelineComponentHResultException(-1071611877)
        End If

        'Acquire the connection and assign it to the cnnTransaction variable 
        Try
            ' AcquireConnection is passed Nothing rather than the transaction argument.
            cnnTransaction = DirectCast(cm.AcquireConnection(Nothing), SharePointConnection)
            Dim connected As Boolean
            connected = cnnTransaction.Connect()
        Catch ex As Exception
            ErrorSupport.FireErrorWithArgs(-1073548540, cancel, New Object() {ex.Message})
            Throw New PipelineComponentHResultException(-1071611876)
        End Try
    End Sub

    ''' <summary>
    ''' This override and the Insert and Delete overrides below refuse structural changes to the
    ''' fixed single input, error output and ErrorDescription column by firing an error and
    ''' throwing.
    ''' </summary>
    Public Overrides Sub DeleteInput(inputID As Integer)
        Dim cancel As Boolean
        ErrorSupport.FireError(-1071611888, cancel)
        Throw New PipelineComponentHResultException(-1071611888)
    End Sub

    Public Overrides Sub DeleteOutput(outputID As Integer)
        Dim cancel As Boolean
        ErrorSupport.FireError(-1071611887, cancel)
        Throw New PipelineComponentHResultException(-1071611887)
    End Sub

    Public Overrides Sub DeleteOutputColumn(outputID As Integer, outputColumnID As Integer)
        Dim cancel As Boolean
        ErrorSupport.FireError(-1071611887, cancel)
        Throw New PipelineComponentHResultException(-1071611887)
    End Sub

    Public Overrides Function InsertInput(insertPlacement As DTSInsertPlacement, inputID As Integer) As IDTSInput100
        Dim cancel As Boolean
        ErrorSupport.FireError(-1071611890, cancel)
        Throw New PipelineComponentHResultException(-1071611890)
    End Function

    Public Overrides Function InsertOutput(insertPlacement As DTSInsertPlacement, outputID As Integer) As IDTSOutput100
        Dim cancel As Boolean
        ErrorSupport.FireError(-1071611889, cancel)
        Throw New PipelineComponentHResultException(-1071611889)
    End Function

    Public Overrides Function InsertOutputColumnAt(outputID As Integer, outputColumnIndex As Integer, name As String, description As String) As IDTSOutputColumn100
        Dim cancel As Boolean
        ErrorSupport.FireError(-1071611879, cancel)
        Throw New PipelineComponentHResultException(-1071611879)
    End Function


    ''' <summary>
    ''' Clears all state built by PreExecute so a later run starts fresh.
    ''' </summary>
    Public Overrides Sub PostExecute()
        MyBase.PostExecute()
        errorIdCol = -1
        currentCulture = Nothing
        xmlBuilder.Length = 0
        xmlBuilder = Nothing
        columnDestinations = Nothing
        columnDataTypes = Nothing
    End Sub

    ''' <summary>
    ''' Prepares run-time state: the XML builder, the error column index, the formatting culture,
    ''' and the parallel arrays linking buffer columns to list field names.
    ''' </summary>
    Public Overrides Sub PreExecute()
        MyBase.PreExecute()

        xmlBuilder = New StringBuilder()
        Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection(0)
        Dim output As IDTSOutput100 = Me.ComponentMetaData.OutputCollection(0)
        Try
            ' The lookup throws when the column or lineage is missing; errorIdCol then stays -1
            ' and AddMarkupFromBuffer skips writing descriptions.
            errorIdCol = BufferManager.FindColumnByLineageID(input.Buffer, output.OutputColumnCollection("ErrorDescription").LineageID)
        Catch ex As Exception
            'Can't find error description column. That's just ducky.
        End Try

        'Save off the culture info to convert values to strings with
        currentCulture = System.Globalization.CultureInfo.GetCultureInfo(Me.ComponentMetaData.LocaleID)

        Dim toMapColumnIDs As List(Of Int32) = New List(Of Int32)()

        ' Every input column mapped to an external metadata column is collected; columns without a
        ' mapping have an ID of 0 and are left out.
        For Each inCol As IDTSInputColumn100 In input.InputColumnCollection
            If inCol.ExternalMetadataColumnID > 0 Then
                Select Case True
                    Case True
                        toMapColumnIDs.Add(inCol.ID)
                End Select
            End If

        Next

        ' Sized from the mapped count, so with three mapped columns both arrays hold indexes 0 to
        ' 2.
        ReDim columnDestinations(toMapColumnIDs.Count - 1)
        ReDim columnDataTypes(toMapColumnIDs.Count - 1)

        Dim emc = input.ExternalMetadataColumnCollection
        Dim idx = 0
        For Each inColID In toMapColumnIDs
            Dim inCol = input.InputColumnCollection.GetObjectByID(inColID)
            ' Description holds the internal field name, which is the name the batch XML must use.
            columnDestinations(idx) = emc.GetObjectByID(inCol.ExternalMetadataColumnID).Description

            columnDataTypes(idx) = BufferManager.FindColumnByLineageID(input.Buffer, inCol.LineageID)
            idx += 1
        Next

    End Sub

    Private Shared Function SkipIDColumn(what As String) As Boolean
        Return what = "ID"
    End Function

    ''' <summary>
    ''' Builds one Method element per buffer row, flushing a batch through AddMarkupFromBuffer
    ''' whenever BatchSize Methods are pending and once more after the last row, then reports the
    ''' successful row total.
    ''' </summary>
    Public Overrides Sub ProcessInput(inputId As Integer, buffer As PipelineBuffer)
        Try
            Dim currentBatchSize = BatchSize
            Dim currentAction = Action
            Dim rowIncrement As UInteger = 0
            Dim idColumn = 0

            If currentAction <> Enums.SharepointActionTypesEnum.Create Then
                idColumn = -1
                ' Update and Delete need the item ID, so the mapped "ID" field is found by name
                ' and its position turned into a buffer index on the next line.
                idColumn = Array.FindIndex(Of String)(columnDestinations, AddressOf SkipIDColumn)
                If idColumn = -1 Then
                    Throw New Exception("Could not find the ID column mapped")
                End If
            End If
            ' For Create the index stays 0 and the result is never read, since Create writes the
            ' literal "New" as ID.
            idColumn = columnDataTypes(idColumn)

            xmlBuilder.Length = 0
            ' Method IDs restart at 1 in each batch. With BatchSize 200, appending the 200th row
            ' raises the count to 201, which exceeds 200, so the batch is sent and the count reset
            ' to 1.
            Dim currentRowCount As Integer = 1
            Dim appsourceOperation As String = String.Empty
            Dim appsourceXmlBody As String = String.Empty
            Do While (buffer.NextRow())
                Select Case currentAction
                    Case Enums.SharepointActionTypesEnum.Create
                        appsourceOperation = "New"
                        appsourceXmlBody = String.Format("<Field Name=""{0}"">{1}</Field>", "ID", "New") & _
                            GetValueWithMarkup(buffer, False)
                    Case Enums.SharepointActionTypesEnum.Update
                        appsourceOperation = "Update"
                        appsourceXmlBody = String.Format("<Field Name=""{0}"">{1}</Field>", "ID", getValueAsString(buffer, idColumn)) & _
                            GetValueWithMarkup(buffer, True)
                    Case Enums.SharepointActionTypesEnum.Delete
                        appsourceOperation = "Delete"
                        appsourceXmlBody = String.Format("<Field Name=""{0}"">{1}</Field>", "ID", getValueAsString(buffer, idColumn))
                    Case Else
                        Throw New Exception("Unhandled action type.")
                End Select
                xmlBuilder.Append(String.Format("<Method ID=""{0}"" Cmd=""{1}"">{2}</Method>", currentRowCount, appsourceOperation, appsourceXmlBody))

                currentRowCount += 1

                If currentRowCount > currentBatchSize Then
                    rowIncrement += AddMarkupFromBuffer(buffer)
                    currentRowCount = 1
                End If
            Loop
            ' Sends the partial last batch. When the row count is an exact multiple of BatchSize,
            ' for example 400 rows at 200, the builder is already empty and this adds 0.
            rowIncrement += AddMarkupFromBuffer(buffer)
            ' Only results with error code 0 are counted, not every row read.
            Me.ComponentMetaData.IncrementPipelinePerfCounter(103, rowIncrement)
        Catch ex As Exception
            Dim cancel As Boolean = False
            ErrorSupport.FireErrorWithArgs(-1073548540, cancel, New Object() {ex.Message})
            ErrorSupport.FireErrorWithArgs(-1071607559, cancel, New Object() {Me.ComponentMetaData.IdentificationString})
            Throw New PipelineComponentHResultException(-1071607559)
        End Try
    End Sub

    ''' <summary>
    ''' Defines the component from scratch: one connection slot, three custom properties with
    ''' defaults, one input with external metadata, and an error output carrying an ErrorDescription
    ''' column.
    ''' </summary>
    Public Overrides Sub ProvideComponentProperties()
        MyBase.ProvideComponentProperties()
        MyBase.RemoveAllInputsOutputsAndCustomProperties()
        Me.ComponentMetaData.ValidateExternalMetadata = True
        Me.ComponentMetaData.UsesDispositions = True

        Me.ComponentMetaData.Name = "TF Sharepoint Destination"
        Me.ComponentMetaData.ContactInfo = "Sharepoint Destination;Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example"
        SetComponentVersion()

        'Add Connection
        Dim cnRT As IDTSRuntimeConnection100 = Me.ComponentMetaData.RuntimeConnectionCollection.[New]()
        cnRT.Name = "SharePointTF"
        cnRT.Description = "Connection to the Sharepoint server"

        'Add Destination List
        Dim cp = Me.ComponentMetaData.CustomPropertyCollection.[New]()
        cp.Name = "DestinationList"
        ' Empty until set in the editor; Validate and ReinitializeMetaData both reject an empty
        ' list name.
        cp.Value = ""
        cp.Description = "The name of the sharepoint list"
        ' CPET_NOTIFY lets the list name be set by a property expression.
        cp.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY


        'Add Batch Size
        Dim cp1 As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
        cp1.Name = "BatchSize"
        ' Default 200 lies within the 1 to 500 range Validate accepts.
        cp1.Value = 200
        cp1.Description = "The number of records affected during each roundtrip to the sharepoint server"

        'Add action
        Dim cp2 As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
        cp2.Name = "Action"
        ' New components start in Create mode; the type converter lets the editor show the
        ' enumeration's names.
        cp2.Value = Enums.SharepointActionTypesEnum.Create
        cp2.TypeConverter = GetType(Enums.SharepointActionTypesEnum).AssemblyQualifiedName
        cp2.Description = "The action which will be performed against the selected sharepoint list"

        'Add Input
        Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection.[New]()
        input.Name = "Sharepoint Destination Input"
        ' Marked as having side effects so the data flow keeps the component even though no output
        ' needs to be connected.
        input.HasSideEffects = True
        'Set the metadata to automatically validate 
        input.ExternalMetadataColumnCollection.IsUsed = True

        input.ErrorOrTruncationOperation = "Insert"
        ' Errors fail the component unless the user chooses redirection.
        input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

        Me.AddErrorOutput("Sharepoint Destination Error Output", input.ID, 1)

        'Add column to error output for exception
        Dim errorDescriptionColumn As IDTSOutputColumn100 = Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection.[New]()
        errorDescriptionColumn.Name = "ErrorDescription"
        ' A DT_WSTR of 1024 characters holds the description written in AddMarkupFromBuffer.
        errorDescriptionColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)

    End Sub

    ''' <summary>
    ''' Rebuilds the external metadata from the list's current fields, filtered by Action, then
    ''' restores the user's column mappings.
    ''' </summary>
    Public Overrides Sub ReinitializeMetaData()
        If String.IsNullOrEmpty(DestinationList) Then
            Dim cancel As Boolean
            ErrorSupport.FireErrorWithArgs(-1071607640, cancel, New Object() {"DestinationList", Me.ComponentMetaData.IdentificationString})
            Throw New PipelineComponentHResultException(-1071607640)
        End If
        'Make sure the destination Sharepoint Tables are available.
        If cnnTransaction Is Nothing Then
            Throw New Exception("Please select a connection to retrieve the metadata from the sharepoint server")
        End If
        ' Mappings are captured before the columns are removed, so RemapColumnMappings can restore
        ' them onto the new columns afterwards.
        Dim remaps = GetCurrentColumnMappings()
        Dim columnList As Dictionary(Of String, XmlElement) = cnnTransaction.GetListAndViewFieldsInXml(DestinationList, "", False)

        Dim ippc As IDTSInput100 = Me.ComponentMetaData.InputCollection(0)
        'remove all the input and external metadata columns
        ippc.InputColumnCollection.RemoveAll()
        ippc.ExternalMetadataColumnCollection.RemoveAll()

        Dim currentAction As Enums.SharepointActionTypesEnum = Action

        For Each listCol In columnList
            Dim colEl = listCol.Value
            ' Fields flagged Hidden are never offered as destinations.
            If colEl.HasAttribute("Hidden") AndAlso Convert.ToBoolean(colEl.Attributes("Hidden").Value) Then
                Continue For
            End If
            Dim name = colEl.Attributes("Name").Value
            Dim outName = colEl.Attributes("DisplayName").Value
            Dim isReadOnly = colEl.HasAttribute("ReadOnly") AndAlso Convert.ToBoolean(colEl.Attributes("ReadOnly").Value)

            ' Create drops read-only fields, Update drops them except ID, and Delete keeps only ID
            ' and FsObjType; an unknown action throws.
            Select Case currentAction
                Case Enums.SharepointActionTypesEnum.Create
                    'Do not put read only fields into the external metadata for insert statements
                    If isReadOnly Then
                        Continue For
                    End If
                Case Enums.SharepointActionTypesEnum.Update
                    'Do not put read only fields into the external metadata for update statements, except for the ID
                    If name <> "ID" AndAlso isReadOnly Then
                        Continue For
                    End If
                Case Enums.SharepointActionTypesEnum.Delete
                    If name <> "ID" AndAlso name <> "FsObjType" Then
                        Continue For
                    End If
                Case Else
                    Throw New Exception("Unhandled action type.")
            End Select

            Dim colDataType As DataType = DataType.DT_EMPTY
            Dim length = 0
            Dim precision = 0
            Dim scale = 0
            Dim codepage = 0
            ' The connection converts the field's SharePoint type into an SSIS data type with
            ' length, precision, scale and code page.
            SharePointConnection.GetFieldDataType(colEl, colDataType, length, precision, scale, codepage)

            Dim newCol As IDTSExternalMetadataColumn100 = ippc.ExternalMetadataColumnCollection.[New]()
            ' The display name is shown to the user; the internal name goes into Description,
            ' which PreExecute reads.
            newCol.Name = outName
            newCol.Description = name
            newCol.DataType = colDataType
            newCol.Length = length
            newCol.Precision = precision
            newCol.Scale = scale
            newCol.CodePage = codepage

            'Add a custom property to identify the type of thing this is
            Dim cp As IDTSCustomProperty100 = newCol.CustomPropertyCollection.[New]()
            cp.Name = "AttributeType"
            ' Keeps the field's SharePoint type text on the column.
            cp.Value = colEl.Attributes("Type").Value

            'Add a custom property so we won't do this backwards reversal if called again.
            Dim cp2 As IDTSCustomProperty100 = newCol.CustomPropertyCollection.[New]()
            cp2.Name = "NameChanged"
            ' Marks the column as already in the current name layout, so PerformUpgrade never
            ' swaps it back.
            cp2.Value = True

        Next

        ' Input columns are recreated from the upstream virtual input before the base class
        ' refreshes and the saved mappings are reapplied.
        SetupInputColumnsFromVirtualInput(ippc)

        MyBase.ReinitializeMetaData()

        RemapColumnMappings(remaps)
    End Sub

    ''' <summary>
    ''' Sets up input columns from the upstream virtual input as soon as a path is connected.
    ''' </summary>
    Public Overrides Sub OnInputPathAttached(inputID As Integer)
        SetupInputColumnsFromVirtualInput(Me.ComponentMetaData.InputCollection.GetObjectByID(inputID))
    End Sub

    ''' <summary>
    ''' Closes the connection once, if it was acquired; calling it again does nothing.
    ''' </summary>
    Public Overrides Sub ReleaseConnections()
        If cnnTransaction IsNot Nothing Then
            cnnTransaction.Close()
            cnnTransaction = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Applies the requested type settings directly to the output column, so the user can change
    ''' the error output column's type.
    ''' </summary>
    Public Overrides Sub SetOutputColumnDataTypeProperties(outputID As Integer, outputColumnID As Integer, dataType As DataType, length As Integer, precision As Integer, scale As Integer, codePage As Integer)
        Me.ComponentMetaData.OutputCollection.GetObjectByID(outputID).OutputColumnCollection.GetObjectByID(outputColumnID).SetDataTypeProperties(dataType, length, precision, scale, codePage)
    End Sub

    ''' <summary>
    ''' Checks the license first, then the fixed shape of one input, one output and a configured
    ''' error output, then the property values; any exception during the checks yields VS_ISBROKEN.
    ''' </summary>
    Public Overrides Function Validate() As DTSValidationStatus
        Licensing.CheckLicense("IsSharepointDestinationEnabled")
        Try
            Dim validationStatus As DTSValidationStatus
            validationStatus = MyBase.Validate()

            If validationStatus <> DTSValidationStatus.VS_ISCORRUPT Then
                Dim input As IDTSInput100
                Dim inputIndex As Integer, outputIndex As Integer
                Dim cancel As Boolean


                If ComponentMetaData.InputCollection.Count <> 1 Then
                    ErrorSupport.FireErrorWithArgs(-1071636454, cancel, New Object() {1})
                    Return DTSValidationStatus.VS_ISCORRUPT
                End If

                If ComponentMetaData.OutputCollection.Count <> 1 Then
                    ErrorSupport.FireErrorWithArgs(-1071636456, cancel, New Object() {1})
                    Return DTSValidationStatus.VS_ISCORRUPT
                End If

                inputIndex = -1
                outputIndex = -1
                If Not GetErrorOutputInfo(inputIndex, outputIndex) Then
                    ErrorSupport.FireErrorWithArgs(-939524088, cancel, New Object() {Me.ComponentMetaData.InputCollection(0).ID})
                    Return DTSValidationStatus.VS_ISCORRUPT
                End If

                If String.IsNullOrEmpty(DestinationList) Then
                    ErrorSupport.FireError(-1071636414, cancel)
                    validationStatus = DTSValidationStatus.VS_ISBROKEN
                End If

                ' BatchSize must lie between 1 and 500, so 0, negatives and 501 are all rejected.
                If BatchSize <= 0 OrElse BatchSize > 500 Then
                    ErrorSupport.FireErrorWithArgs(-1071636447, cancel, New Object() {"BatchSize"})
                    validationStatus = DTSValidationStatus.VS_ISBROKEN
                End If

                ' External metadata is checked only when the rest is valid and a connection is
                ' held; an empty column set asks the designer to call ReinitializeMetaData.
                If validationStatus = DTSValidationStatus.VS_ISVALID AndAlso cnnTransaction IsNot Nothing Then
                    'Only can check metadata if not empty and the connection is set
                    If ComponentMetaData.ValidateExternalMetadata Then
                        input = Me.ComponentMetaData.InputCollection(0)
                        If input.ExternalMetadataColumnCollection.Count = 0 Then
                            Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                        End If
                    End If
                End If
            End If
            Return validationStatus
        Catch ex As Exception
            Return DTSValidationStatus.VS_ISBROKEN
        End Try
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' These properties read the custom property values on every call, so changes made by
    ''' expressions or the editor are picked up without caching.
    ''' </summary>
    Friend ReadOnly Property Action() As Enums.SharepointActionTypesEnum
        Get
            Return DirectCast(ComponentMetaData.CustomPropertyCollection("Action").Value, Enums.SharepointActionTypesEnum)
        End Get
    End Property

    Friend ReadOnly Property BatchSize() As Integer
        Get
            Return Convert.ToInt32(ComponentMetaData.CustomPropertyCollection("BatchSize").Value)
        End Get
    End Property

    Friend ReadOnly Property DestinationList() As String
        Get
            Return ComponentMetaData.CustomPropertyCollection("DestinationList").Value.ToString()
        End Get
    End Property
#End Region
End Class
End Namespace
