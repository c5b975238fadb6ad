Imports System.Text
Imports System.Xml
Imports System.Globalization

Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Imports ZENMEFEN.TaskFactory.SharepointDestination
Imports ZENMEFEN.TaskFactory.SharepointDestination.Handlers
Imports System.Text.RegularExpressions


Namespace SharepointDestination
<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
<DtsPipelineComponentAttribute(DisplayName:="TF Sharepoint Destination", _
   Description:="The Sharepoint Destination will insert, update or delete data into the selected Sharepoint list", _
   UITypeName:="ZENMEFEN.TaskFactory.SharepointDestination.UI.SharepointDestinationUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
   IconResource:="ZENMEFEN.TaskFactory.sharepoint_destination.ico", _
   CurrentVersion:=2, _
   ComponentType:=ComponentType.DestinationAdapter)> _
       Partial Public Class SharepointDestination
    Inherits BasePipelineComponent

    Private Const DtsPipelineCtrRowswritten As Integer = 103


    Private _mConnection As SharePointConnection
    Private _mCulture As CultureInfo
    Private _mIdxErrorDesc As Integer = -1
    Private _mIdxInput() As Integer
    Private _mInputName() As String
    Private _mSbBatch As StringBuilder


#Region "Component Migration"

    Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)

        ' Read the target version from this class's own DtsPipelineComponentAttribute so it can't
        ' drift from the declared CurrentVersion.
        Dim currentVersion As Integer = DirectCast(Attribute.GetCustomAttribute(Me.GetType(), GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute).CurrentVersion
        If ComponentMetaData.Version < currentVersion Then
            If ComponentMetaData.Version <= 1 Then

                ' Version 1 stored the internal name in Name and the display name in Description.
                ' PreExecute now reads the internal name from Description, so the two are swapped.
                For Each col As IDTSExternalMetadataColumn100 In ComponentMetaData.InputCollection.Item(0).ExternalMetadataColumnCollection
                    Dim custProp As IDTSCustomProperty100 = Nothing
                    Try
                        ' Item throws when the property is missing. The empty Catch turns that
                        ' into Nothing, meaning "not yet swapped".
                        custProp = col.CustomPropertyCollection.Item("NameChanged")
                    Catch

                    End Try

                    If custProp Is Nothing Then
                        Dim oldName = col.Name
                        Dim oldDesc = col.Description
                        col.Name = oldDesc
                        col.Description = oldName


                        ' The marker makes the swap happen once. Columns built by
                        ' ReinitializeMetaData already carry it and are left alone.
                        Dim customProperty As IDTSCustomProperty100 = col.CustomPropertyCollection.New
                        customProperty.Name = "NameChanged"
                        customProperty.Value = True
                    End If


                Next

            End If
        End If
        ' Set unconditionally, so an upgrade from any older version ends at the current one.
        ComponentMetaData.Version = currentVersion

    End Sub

#End Region


#Region "Execute"

    ''' <summary>
    ''' Converts one buffer cell to the text SharePoint receives. Callers have already skipped null
    ''' cells.
    ''' </summary>
    Private Function GetValueFromBuffer(ByVal buffer As PipelineBuffer, ByVal index As Integer) As String
        Dim buffCol = buffer(index)
        Dim longCol = TryCast(buffCol, BlobColumn)
        If longCol IsNot Nothing Then
            Select Case longCol.ColumnInfo.DataType
                Case DataType.DT_IMAGE
                    ' DT_IMAGE is sent as Base64 of the whole blob.
                    Return Convert.ToBase64String(longCol.GetBlobData(0, CInt(longCol.Length)))
                Case DataType.DT_TEXT
                    Return RemoveInvalidXmlChars(Encoding.GetEncoding(longCol.ColumnInfo.CodePage).GetString(longCol.GetBlobData(0, CInt(longCol.Length))))
                Case DataType.DT_NTEXT
                    Return RemoveInvalidXmlChars(Encoding.Unicode.GetString(longCol.GetBlobData(0, CInt(longCol.Length))))
                Case Else
                    ' Any other blob type stops the load through ProcessInput's error handler.
                    Throw New Exception("Unhandled long data.")
            End Select
        Else
            ' This small set of data types is consciously replicated here. 
            ' Including value conversion to avoid problems with non-US locales.
            Select Case buffer.GetColumnInfo(index).DataType
                Case DataType.DT_BOOL
                    ' SharePoint booleans take 0 or 1, not True or False.
                    Return IIf(buffer.GetBoolean(index), "1", "0").ToString()
                Case DataType.DT_DBDATE
                    ' "u" gives "2010-03-05 00:00:00Z"; replacing the space gives the ISO 8601
                    ' form "2010-03-05T00:00:00Z". The culture plays no part here.
                    Return buffer.GetDate(index).ToString("u").Replace(" ", "T")
                Case DataType.DT_DATE, DataType.DT_DBTIMESTAMP, DataType.DT_DBTIMESTAMP2
                    Return buffer.GetDateTime(index).ToString("u").Replace(" ", "T")
                Case Else
                    ' Every other type is formatted with the component's LocaleID culture, set in
                    ' PreExecute.
                    Return RemoveInvalidXmlChars(Convert.ToString(buffCol, _mCulture))
            End Select
        End If
    End Function

    ''' <summary>
    ''' Matches a low surrogate with no high surrogate before it, a high surrogate with no low
    ''' surrogate after it, C0 controls other than tab, LF and CR, DEL and C1 controls, and U+FEFF,
    ''' U+FFFE and U+FFFF. None of these can appear in the XML batch.
    ''' </summary>
    Private Shared ReadOnly InvalidXmlChars As New Regex("(?<![\uD800-\uDBFF])[\uDC00-\uDFFF]|[\uD800-\uDBFF](?![\uDC00-\uDFFF])|" & _
           "[\x00-\x08\x0B\x0C\x0E-\x1F\x7F-\x9F\uFEFF\uFFFE\uFFFF]", RegexOptions.Compiled)

    Private Shared Function RemoveInvalidXmlChars(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then
            Return ""
        End If
        ' Each match becomes one space, so the text keeps its length. Null or empty input returns
        ' "".
        Return InvalidXmlChars.Replace(text, " ")
    End Function

    ''' <summary>
    ''' Messages for known SharePoint error codes, used only when a failed result has no text of its
    ''' own. Unknown codes give "Unspecified error".
    ''' </summary>
    Private Function GetErrorString(ByVal errorCode As UInteger) As String
        Select Case errorCode
            Case &H81020014UI
                Return "Invalid value for the column being updated"
            Case &H81020015UI
                Return "The changes requested are in conflict with changes by another user"
            Case &H81020016UI
                Return "A list item in the request does not exist"
            Case &H8102001AUI
                Return "Invalid number value for a column being updated"
            Case &H8102001BUI
                Return "Invalid currency value for a column being updated"
            Case &H8102001CUI
                Return "Invalid datetime value for a column being updated"
            Case &H8102001DUI
                Return "Invalid column value for a column being updated"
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
    ''' Builds one Field element per mapped column, in _mInputName order. Null cells are left out,
    ''' so a null never sends an empty value.
    ''' </summary>
    Private Function GetFieldsForUpdate(ByVal buffer As PipelineBuffer, ByVal skipId As Boolean) As String
        Dim updateFields As String = String.Empty
        For fieldIndex As Integer = 0 To _mInputName.Length - 1
            Dim fieldName As String = _mInputName(fieldIndex)
            Dim columnIndex As Integer = _mIdxInput(fieldIndex)

            If skipId AndAlso fieldName = "ID" Then
                ' Skip ID for updates
            ElseIf buffer.IsNull(columnIndex) Then
                ' Skip null fields
            Else
                Dim bufferValue As String = GetValueFromBuffer(buffer, columnIndex)
                ' Values are XML-escaped, so characters like < and & reach SharePoint as text.
                updateFields &= String.Format("<Field Name=""{0}"">{1}</Field>", fieldName, System.Security.SecurityElement.Escape(bufferValue))
            End If
        Next
        Return updateFields
    End Function

    Private Function GetXmlNode(ByVal xml As String) As System.Xml.XmlElement
        Dim doc As XmlDocument = New XmlDocument
        doc.LoadXml(xml)
        Return doc.DocumentElement
    End Function

    ''' <summary>
    ''' Sends the pending batch and returns how many Methods succeeded. If nothing is pending it
    ''' returns 0 and leaves the buffer position alone.
    ''' </summary>
    Private Function SetupSharepointData(ByVal buffer As PipelineBuffer) As UInteger
        Dim rowsAffected As UInteger = 0

        If _mSbBatch.Length <> 0 Then
            ' This Batch header specifies how update errors are handled ("Return" to quit on 
            ' the erroneous command, "Continue" to proceed to the next command in the batch)
            Dim batch As XmlNode = GetXmlNode(String.Format("<Batch OnError=""Continue"" ListVersion=""1"" ViewName="""">{0}</Batch>", _mSbBatch.ToString))

            ' With OnError="Continue" the server runs every Method and returns one Result per
            ' Method. numRows below relies on that count matching the rows in the batch.
            Dim outputXML As XmlNode = _mConnection.UpdateListItems(List, batch)

            ' Reset the batch
            _mSbBatch.Length = 0

            ' Index 0 is the only input and output. The overrides below refuse to add or remove
            ' any.
            Dim input As IDTSInput100 = ComponentMetaData.InputCollection.Item(0)
            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.Item(0)


            ' The returned XML should have as many results as the number 
            ' of entries you submitted in the batch.

            Dim numRows As Integer = outputXML.ChildNodes.Count

            Dim errorBuilder As New System.Text.StringBuilder

            Try
                ' Results come back in the order the Methods were sent, and the batch ends at the
                ' current row, so step back numRows - 1 rows to reach the batch's first row.
                ' Example: current row 449 with 200 results gives 250. This only works because a
                ' batch never spans buffers: ProcessInput clears the batch on entry and flushes it
                ' before returning. After the read loop has ended the buffer is already one past
                ' the last row, so one more row is stepped back.
                If buffer.CurrentRow >= buffer.RowCount Then
                    buffer.CurrentRow = buffer.CurrentRow - numRows
                Else
                    buffer.CurrentRow = buffer.CurrentRow - (numRows - 1)
                End If
            Catch ex As Exception
                ' If that position can't be set (as on the final flush after NextRow has run past
                ' the end), use the last numRows rows of the buffer, which is where the trailing
                ' partial batch sits.
                buffer.CurrentRow = buffer.RowCount - numRows
            End Try

            ' SharePoint returns a string representation of a hex value (0x00000), and can
            ' be parsed by calling the Uint32.Parse method, setting the System.Globalization
            ' namespace value to NumberStyles.HexNumber (or NumberStyles.AllowHexSpecifier).

            Dim xmlns As System.Xml.XmlNamespaceManager = New System.Xml.XmlNamespaceManager(outputXML.OwnerDocument.NameTable)

            xmlns.AddNamespace("pf", "http://schemas.microsoft.com/sharepoint/soap/")

            ' Check the return values for each row.

            For i As Integer = 0 To numRows - 1
                Dim result As XmlElement = CType(outputXML.ChildNodes(i), XmlElement)

                ' ErrorCode text has the form 0x81020016. AllowHexSpecifier does not accept the 0x
                ' prefix, so the first two characters are cut off before parsing.
                Dim values As UInteger = [UInteger].Parse(result.SelectSingleNode("pf:ErrorCode", xmlns).InnerText.Substring(2), NumberStyles.AllowHexSpecifier)
                ' When no error occurs, a value of 0x00000000 is returned - 
                ' so if there were no errors, value will equal 0
                If values = 0 Then
                    ' This batch update was successful
                    rowsAffected += 1
                Else
                    Dim error_message As String

                    ' Fall back to the fixed message table only when the result element has no
                    ' error text.
                    Dim errorTextNode As XmlNode = result.SelectSingleNode("pf:ErrorText", xmlns)
                    If errorTextNode Is Nothing OrElse errorTextNode.InnerText = "" Then
                        error_message = GetErrorString(values)
                    Else
                        error_message = errorTextNode.InnerText
                    End If

                    Select Case input.ErrorRowDisposition

                        Case DTSRowDisposition.RD_RedirectRow
                            ' _mIdxErrorDesc is still -1 if PreExecute could not find the
                            ' ErrorDescription column. The row is then redirected without a
                            ' message.
                            If (_mIdxErrorDesc <> -1) Then
                                buffer.Item(_mIdxErrorDesc) = error_message

                            End If

                            ' -1 for both the error code and the column means the error is not
                            ' tied to any single input column.
                            buffer.DirectErrorRow(output.ID, -1, -1)

                        Case DTSRowDisposition.RD_FailComponent

                            ' The number shown is the 1-based row position within the current
                            ' buffer, not within the whole load.
                            errorBuilder.Append(vbCrLf).Append(String.Format("({0}) ", buffer.CurrentRow + 1)).Append(error_message)

                    End Select

                End If

                ' Advance once per result so each error is applied to the row that produced it.
                ' After the loop, CurrentRow is one past the batch's last row.
                buffer.NextRow()

            Next

            Try
                ' Step back one row so the caller's While (buffer.NextRow()) resumes on the first
                ' row not yet sent instead of skipping it. Any failure here is ignored.
                buffer.CurrentRow = buffer.CurrentRow - 1
            Catch ex As Exception
            End Try

            ' Under RD_FailComponent the whole batch is checked first, so one exception lists
            ' every failed row. Rows that succeeded in the batch stay written.
            If (input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent AndAlso errorBuilder.Length > 0) Then
                Throw New Exception(errorBuilder.ToString)
            End If
        End If

        Return rowsAffected
    End Function

    Public Overrides Sub AcquireConnections(ByVal transaction As Object)

        _mConnection = Nothing

        Dim connection As IDTSRuntimeConnection100

        Try
            connection = ComponentMetaData.RuntimeConnectionCollection.Item("SharePointTF")
        Catch ex As Exception
            Dim cancelNotFound As Boolean
            ErrorSupport.FireErrorWithArgs(&HC020801A, cancelNotFound, New Object() {"SharePointTF"})
            Throw New PipelineComponentHResultException(&HC020801A)
        End Try

        ' SourceConnection contains the proper connection manager
        Dim connMgr As IDTSConnectionManager100

        connMgr = connection.ConnectionManager

        If connMgr Is Nothing Then
            ' General error that should never occur
            Dim cancelNoManager As Boolean
            ErrorSupport.FireErrorWithArgs(&HC020801B, cancelNoManager, New Object() {connection.ConnectionManagerID})
            Throw New PipelineComponentHResultException(&HC020801B)
        Else

            Try
                _mConnection = CType(connMgr.AcquireConnection(Nothing), SharePointConnection)
                _mConnection.Connect()

            Catch ex As Exception
                Dim cancelAcquire As Boolean
                ErrorSupport.FireErrorWithArgs(&HC002F304, cancelAcquire, New Object() {ex.Message})
                Throw New PipelineComponentHResultException(&HC020801C)
            End Try
        End If


    End Sub

#End Region
#Region "Component Modification"

    ' Typically, the design-time experience is modifying column mapping between an input and output.
    ' The PathAdded event doesn't check whether a path is being created between two different components
    ' or within the same component.  You can check the descriptions of the passed IDTSInput and IDTSOutput
    ' as index lookups are specific to the object type.  I explicitly call the ComponentMetaData object
    ' rather than that passed on the input or output.  I do this for clarity and in case the input or 
    ' output objects are ever shared.  By explicitly referencing the container object, you can keep
    ' code clean and bug-free.

    Public Overrides Sub DeleteInput(ByVal inputID As Integer)
        Dim cancel As Boolean
        ErrorSupport.FireError(&HC0208010, cancel)
        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException(&HC0208010)
    End Sub
    Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
        ' MSDN confirms that as good practice a component should not support the DeleteOutput
        Dim cancel As Boolean
        ErrorSupport.FireError(&HC0208011, cancel)
        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException(&HC0208011)
    End Sub
    Public Overrides Sub DeleteOutputColumn(ByVal outputID As Integer, ByVal outputColumnID As Integer)
        Dim cancel As Boolean
        ErrorSupport.FireError(&HC0208011, cancel)
        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException(&HC0208011)
    End Sub

    Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As IDTSInput100

        ' MSDN confirms that as good practice a component should not support the InsertInput
        Dim cancel As Boolean
        ErrorSupport.FireError(&HC020800E, cancel)
        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException(&HC020800E)
    End Function
    Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputID As Integer) As IDTSOutput100
        ' MSDN confirms that as good practice a component should not support the InsertOutput
        Dim cancel As Boolean
        ErrorSupport.FireError(&HC020800F, cancel)
        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException(&HC020800F)
    End Function
    Public Overrides Function InsertOutputColumnAt(ByVal outputID As Integer, ByVal outputColumnIndex As Integer, ByVal name As String, ByVal description As String) As IDTSOutputColumn100
        Dim cancel As Boolean
        ErrorSupport.FireError(&HC0208019, cancel)
        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException(&HC0208019)
    End Function

    ''' <summary>
    ''' Clears the per-run state built in PreExecute. _mIdxErrorDesc goes back to -1.
    ''' </summary>
    Public Overrides Sub PostExecute()
        MyBase.PostExecute()

        _mIdxErrorDesc = -1

        _mCulture = Nothing

        _mSbBatch.Length = 0
        _mSbBatch = Nothing

        _mInputName = Nothing
        _mIdxInput = Nothing
    End Sub

    ''' <summary>
    ''' Builds the per-run lookup arrays. _mInputName and _mIdxInput are parallel: entry i holds a
    ''' list field's internal name and the buffer index of the column mapped to it.
    ''' </summary>
    Public Overrides Sub PreExecute()
        MyBase.PreExecute()

        _mSbBatch = New StringBuilder

        ' ComponentMetaData and VirtualInput
        Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)
        Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)

        ' LineageIDs have to converted to indexes - they are probably the same but I'm erring on the safe side.
        Try
            ' The lookup is in a Try because a missing ErrorDescription column must not stop the
            ' run. _mIdxErrorDesc then stays -1.
            _mIdxErrorDesc = BufferManager.FindColumnByLineageID(input.Buffer, output.OutputColumnCollection("ErrorDescription").LineageID)
        Catch ex As Exception
        End Try

        ' LocaleID decides how numbers and other values without a fixed format become text.
        _mCulture = CultureInfo.GetCultureInfo(ComponentMetaData.LocaleID)

        ' These arrays avoid traversing the input columns for each row at runtime.
        ' input.InputColumnCollection can have more columns than the database table
        ' So I create an array (_mInputName) of the database column names, and another (_mIdxInput) to map to the
        ' columns in the data which was passed from the source.  They allow the source, lookup, and destination 
        ' columns to be in different orders in the Data Flow, which means you don't have to be concerned with 
        ' column order as you set the mapping.

        ' Note that input.InputColumnCollection.IndexOf performs a rather slow iterative search, so it's best 
        ' to store this information in arrays.

        ' This buffer map is actually a list of input columns which will be mapped to the database table.
        ' I use this list rather than _ExternalMetadata to get their index in the input buffer.
        Dim buffer_map As New List(Of Integer)

        For Each input_col As IDTSInputColumn100 In input.InputColumnCollection
            ' Only input columns mapped to an external column are sent. Unmapped columns that pass
            ' through are ignored.
            If input_col.ExternalMetadataColumnID > 0 Then
                buffer_map.Add(input_col.ID)
            End If
        Next

        ReDim _mInputName(buffer_map.Count - 1)
        ReDim _mIdxInput(buffer_map.Count - 1)

        Dim _ExternalMetadata As IDTSExternalMetadataColumnCollection100 = input.ExternalMetadataColumnCollection
        Dim iCol As Integer = 0
        For Each input_id As Integer In buffer_map
            Dim input_col As IDTSInputColumn100 = input.InputColumnCollection.GetObjectByID(input_id)
            ' Description holds the field's internal name (see PerformUpgrade and
            ' ReinitializeMetaData). That name goes into Field Name.
            _mInputName(iCol) = _ExternalMetadata.GetObjectByID(input_col.ExternalMetadataColumnID).Description
            _mIdxInput(iCol) = BufferManager.FindColumnByLineageID(input.Buffer, input_col.LineageID)

            iCol += 1
        Next
    End Sub

    Private Shared Function FindIdColumn(ByVal value As String) As Boolean
        Return value = "ID"
    End Function

    ''' <summary>
    ''' Rows are sent in batches of BatchSize. Each buffer ends with a flush of its remainder, so no
    ''' batch carries rows across buffers.
    ''' </summary>
    Public Overrides Sub ProcessInput(ByVal inputId As Integer, ByVal buffer As PipelineBuffer)
        Try

            Dim maxBatchSize As Integer = Me.BatchSize
            Dim actionType As Enums.SharepointActionTypesEnum = Me.Action
            Dim rowsAffected As UInt32 = 0 ' Keep track of number of rows Action-ed

            ' Determine which input column is the target of an update
            Dim idColumn As Integer = 0
            ' Update and Delete find the item by ID, so ID must be among the mapped fields. Create
            ' sends "New" instead.
            If actionType <> Enums.SharepointActionTypesEnum.Create Then
                idColumn = -1
                ' Find the ID column in the names
                idColumn = Array.FindIndex(_mInputName, AddressOf FindIdColumn)
                ' Validate that the ID column was mapped in this case
                If idColumn = -1 Then
                    Throw New System.Exception("Could not find the ID column mapped")
                End If
            End If
            ' Now convert index to the buffer column
            idColumn = _mIdxInput(idColumn)

            ' Start by clobbering the _mSbBatch
            _mSbBatch.Length = 0

            ' Method IDs run from 1 to BatchSize within each batch. Example: with BatchSize 200,
            ' the 200th row raises rowCounter to 201, which triggers a flush and a reset to 1.
            Dim rowCounter As Integer = 1
            Dim batchItemCommand As String = String.Empty
            Dim batchSetFields As String = String.Empty

            While (buffer.NextRow())

                ' Build batch one record at a time
                Select Case actionType
                    Case Enums.SharepointActionTypesEnum.Create
                        ' The ID field set to "New" asks the server to assign the item ID.
                        batchItemCommand = "New"
                        batchSetFields = String.Format("<Field Name=""{0}"">{1}</Field>", "ID", "New") & _
                           GetFieldsForUpdate(buffer, False)
                    Case Enums.SharepointActionTypesEnum.Update
                        batchItemCommand = "Update"
                        ' ID is written once here, so GetFieldsForUpdate is told to skip it and it
                        ' is not sent twice.
                        batchSetFields = String.Format("<Field Name=""{0}"">{1}</Field>", "ID", System.Security.SecurityElement.Escape(GetValueFromBuffer(buffer, idColumn))) & _
                           GetFieldsForUpdate(buffer, True)
                    Case Enums.SharepointActionTypesEnum.Delete
                        batchItemCommand = "Delete"
                        ' Delete needs only the item ID. Other mapped fields are not sent.
                        batchSetFields = String.Format("<Field Name=""{0}"">{1}</Field>", "ID", System.Security.SecurityElement.Escape(GetValueFromBuffer(buffer, idColumn)))
                    Case Else
                        Throw New Exception("Unhandled action type.")
                End Select

                _mSbBatch.Append( _
                   String.Format("<Method ID=""{0}"" Cmd=""{1}"">{2}</Method>", _
                      rowCounter, _
                      batchItemCommand, _
                      batchSetFields))

                rowCounter += 1

                If rowCounter > maxBatchSize Then
                    ' As soon as we have crossed the threshold of the batch size push to the comp_SharePoint webservice
                    ' set up using the StringBuilder
                    rowsAffected += SetupSharepointData(buffer)
                    rowCounter = 1
                End If

            End While
            ' Process any updates that didn't make it into a full batch

            rowsAffected += SetupSharepointData(buffer)
            ' Increment row affected counter
            ComponentMetaData.IncrementPipelinePerfCounter(DtsPipelineCtrRowswritten, rowsAffected)

        Catch ex As Exception
            ' Every failure, including the batch summary built under RD_FailComponent, is reported
            ' here and fails the component.
            Dim cancel As Boolean = False
            ErrorSupport.FireErrorWithArgs(&HC002F304, cancel, New Object() {ex.Message})
            ErrorSupport.FireErrorWithArgs(&HC02090F9, cancel, New Object() {ComponentMetaData.IdentificationString})
            Throw New PipelineComponentHResultException(&HC02090F9)
        End Try

    End Sub

    ' ProvideComponentProperties gets called at design-time when the component is first dropped onto
    ' the data flow surface and hook up any code-only, non-UI supporting functions.

    Public Overrides Sub ProvideComponentProperties()
        ' ProvideComponentProperties defines the component's fixed shape: one input, one error
        ' output, one runtime connection and three custom properties.
        MyBase.ProvideComponentProperties()

        ' In case the component is being dragged from one dataflow to another, remove
        ' whatever it already had
        RemoveAllInputsOutputsAndCustomProperties()

        ' You can attempt to validate all columns against external metadata, or elect not to.
        ComponentMetaData.ValidateExternalMetadata = True

        ' Needed for the Redirect Row disposition that SetupSharepointData checks.
        ComponentMetaData.UsesDispositions = True

        ' The name of my component and associated contact and version information.
        ' ContactInfo should contain three semicolon delimited values.  You use 
        ' semicolons to separate contact name, company, and phone or web address
        ComponentMetaData.Name = "TF Sharepoint Destination"
        ComponentMetaData.ContactInfo = "Sharepoint Destination;Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; " & _
                                        "http://www.vendor.example;support@vendor.example"


        ' Used to set the version information
        SetComponentVersion()

        ' Add the runtime connection to the Sharepoint server
        Dim connection As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.New()
        ' AcquireConnections looks up the connection by this exact name.
        connection.Name = "SharePointTF"
        connection.Description = "Connection to the Sharepoint server"

        Dim propDest As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
        propDest.Name = "DestinationList"
        propDest.Value = ""
        propDest.Description = "The name of the sharepoint list"
        ' CPET_NOTIFY lets DestinationList be set by a property expression.
        propDest.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

        Dim propBatchSize As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New
        propBatchSize.Name = "BatchSize"
        ' The default of 200 sits inside the 1 to 500 range that Validate accepts.
        propBatchSize.Value = 200
        propBatchSize.Description = "The number of records affected during each roundtrip to the sharepoint server"

        Dim propAction As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New
        propAction.Name = "Action"
        propAction.Value = Enums.SharepointActionTypesEnum.Create
        propAction.TypeConverter = GetType(Enums.SharepointActionTypesEnum).AssemblyQualifiedName
        propAction.Description = "The action which will be performed against the selected sharepoint list"

        Dim input As IDTSInput100 = ComponentMetaData.InputCollection.New()
        input.Name = "Sharepoint Destination Input"

        ' The input is marked as having side effects, so the data flow engine keeps the component
        ' even when nothing downstream reads its output.
        input.HasSideEffects = True

        ' Validate against external metadata
        input.ExternalMetadataColumnCollection.IsUsed = True

        ' Sets the Column Level Error Disposition Value
        input.ErrorOrTruncationOperation = "Insert"
        ' Failing the component is the default. Redirect Row routes failed rows to the error
        ' output instead.
        input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

        AddErrorOutput("Sharepoint Destination Error Output", input.ID, 1)

        Dim outputColumn As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New
        outputColumn.Name = "ErrorDescription"

        ' ErrorDescription holds the server's message for redirected rows, up to 1024 characters.
        outputColumn.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 1024, 0, 0, 0)

    End Sub

    ' ReinitializedMetaData restores any required metadata if the component is 
    ' dragged from one data flow to another and the connection managers get changed
    Public Overrides Sub ReinitializeMetaData()
        ' ReinitializeMetaData rebuilds the external columns from the list's current fields and
        ' keeps existing mappings where the column names still match.
        If String.IsNullOrEmpty(List) Then
            Dim cancel As Boolean
            ErrorSupport.FireErrorWithArgs(&HC02090A8, cancel, New Object() {"DestinationList", ComponentMetaData.IdentificationString})
            Throw New PipelineComponentHResultException(&HC02090A8)
        End If

        If (_mConnection Is Nothing) Then
            Throw New System.Exception("Please select a connection to retrieve the metadata from the sharepoint server")
        End If
        ' Reset the external columns and reload them based on what changed on the sharepoint server

        ' Get the current mapping with column names
        Dim columnMappings As List(Of ExternalColumnMapping) = GetCurrentColumnMappings()

        ' Existing mappings are captured before the columns are cleared below, so
        ' RemapColumnMappings can restore them afterwards.
        Dim dictColumns As Dictionary(Of String, XmlElement) = _mConnection.GetListAndViewFieldsInXml(List, String.Empty, False)

        ' Get the destination's default input and virtual input, and its outputs
        ' Only one input is permitted and must be attached to an upstream component
        Dim input As IDTSInput100 = ComponentMetaData.InputCollection.Item(0)

        ' Clear the existing input and external columns
        input.InputColumnCollection.RemoveAll()
        input.ExternalMetadataColumnCollection.RemoveAll()

        Dim actionType As Enums.SharepointActionTypesEnum = Me.Action

        For Each kvp As KeyValuePair(Of String, XmlElement) In dictColumns

            Dim field As XmlElement = kvp.Value

            ' Hidden fields are never offered for mapping.
            If field.HasAttribute("Hidden") AndAlso _
               Convert.ToBoolean(field.Attributes("Hidden").Value) = True Then
                Continue For
            End If

            Dim internalName As String = field.Attributes("Name").Value
            Dim displayName As String = field.Attributes("DisplayName").Value
            Dim [readOnly] As Boolean = field.HasAttribute("ReadOnly") AndAlso _
               Convert.ToBoolean(field.Attributes("ReadOnly").Value)

            ' Filter out columns
            Select Case actionType
                Case Enums.SharepointActionTypesEnum.Create
                    If [readOnly] Then
                        Continue For
                    End If
                Case Enums.SharepointActionTypesEnum.Update
                    If internalName = "ID" Then
                        ' Keep for update
                    ElseIf [readOnly] Then
                        Continue For
                    End If
                Case Enums.SharepointActionTypesEnum.Delete
                    If internalName <> "ID" AndAlso _
                       internalName <> "FsObjType" Then
                        ' Only keep ID and file/directory marker
                        Continue For
                    End If
                Case Else
                    Throw New Exception("Unhandled action type.")
            End Select
            Dim colType As DataType = Nothing
            Dim colLength As Integer = 0
            Dim colPrecision As Integer = 0
            Dim colScale As Integer = 0
            Dim colCodePage As Integer = 0

            SharePointConnection.GetDtsTypeFromField(field, colType, colLength, colPrecision, colScale, colCodePage)

            Dim col As IDTSExternalMetadataColumn100 = input.ExternalMetadataColumnCollection.New()
            ' Name shows the display name in the designer. Description keeps the internal name
            ' that is sent in the batch.
            col.Name = displayName
            col.Description = internalName
            col.DataType = colType
            col.Length = colLength
            col.Precision = colPrecision
            col.Scale = colScale
            col.CodePage = colCodePage

            Dim customProperty As IDTSCustomProperty100 = col.CustomPropertyCollection.New
            customProperty.Name = "AttributeType"
            customProperty.Value = field.Attributes("Type").Value


            customProperty = col.CustomPropertyCollection.New
            ' Marks the column as already in the current layout, so PerformUpgrade will not swap
            ' Name and Description again.
            customProperty.Name = "NameChanged"
            customProperty.Value = True


        Next

        SetupInputColumnsFromVirtualInput(input)

        MyBase.ReinitializeMetaData()

        ' Remap whatever columns we already had to what we have now
        RemapColumnMappings(columnMappings)


    End Sub
    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)

        SetupInputColumnsFromVirtualInput(ComponentMetaData.InputCollection.GetObjectByID(inputID))
    End Sub

#End Region

#Region "UI Access Methods"
    Public Overrides Sub ReleaseConnections()

        ' Closes and forgets the connection. Calling this twice does no harm.
        If (Not _mConnection Is Nothing) Then
            _mConnection.Close()
            _mConnection = Nothing
        End If

    End Sub
    Public Overrides Sub SetOutputColumnDataTypeProperties(ByVal outputID As Integer, ByVal outputColumnID As Integer, _
       ByVal dataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByVal length As Integer, ByVal precision As Integer, _
       ByVal scale As Integer, ByVal codePage As Integer)
        ComponentMetaData.OutputCollection.GetObjectByID(outputID).OutputColumnCollection.GetObjectByID(outputColumnID).SetDataTypeProperties(dataType, _
           length, precision, scale, codePage)
    End Sub

#End Region

#Region "Component Properties"

    ''' <summary>
    ''' A VS_ISCORRUPT result from the base class returns at once. Later checks may downgrade a
    ''' valid result to VS_NEEDSNEWMETADATA but never upgrade it.
    ''' </summary>
    Public Overrides Function Validate() As DTSValidationStatus

        ' Checks for license validation
        Licensing.CheckLicense("IsSharepointDestinationEnabled")

        Try
            ' Here you check for any conditions that make your component unable
            ' to run in the current environment.  This is different from design-time
            ' validation.  If base.Validate fails you must exit immediately or your
            ' code can crash.

            ' Get runtime errors from MyBase.Validate() and fix before running your custom logic.
            Dim validationStatus As DTSValidationStatus = MyBase.Validate()

            If validationStatus = DTSValidationStatus.VS_ISCORRUPT Then
                Return validationStatus
            End If

            Dim cancel As Boolean

            If ComponentMetaData.InputCollection.Count <> 1 Then
                ErrorSupport.FireErrorWithArgs(&HC020201A, cancel, New Object() {1})
                Return DTSValidationStatus.VS_ISCORRUPT
            End If

            If ComponentMetaData.OutputCollection.Count <> 1 Then
                ErrorSupport.FireErrorWithArgs(&HC0202018, cancel, New Object() {1})
                Return DTSValidationStatus.VS_ISCORRUPT
            End If

            ' Find an error path
            Dim outputID As Integer = -1
            Dim synchInputID As Integer = -1

            If Not GetErrorOutputInfo(outputID, synchInputID) Then
                ErrorSupport.FireErrorWithArgs(&HC8000008, cancel, New Object() {ComponentMetaData.InputCollection(0).ID})
                Return DTSValidationStatus.VS_ISCORRUPT
            End If

            If String.IsNullOrEmpty(List) Then
                ErrorSupport.FireError(&HC0202042, cancel)
                validationStatus = DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If
            ' Check for valid batch set
            If BatchSize <= 0 OrElse BatchSize > 500 Then
                ErrorSupport.FireErrorWithArgs(&HC0202021, cancel, New Object() {"BatchSize"})
                validationStatus = DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            ' Checks to see if there is any metadata on the input
            ' If this component comes from the database this should not be an issue
            ' If the user or programmer has added this via the Advanced Editor then
            ' A user should either be brought to the Advance Editor or prompted to
            ' refresh the metadata from the source system or target table.
            If validationStatus = DTSValidationStatus.VS_ISVALID AndAlso _
               Not _mConnection Is Nothing AndAlso _
               ComponentMetaData.ValidateExternalMetadata AndAlso _
               ComponentMetaData.InputCollection(0).ExternalMetadataColumnCollection.Count = 0 Then

                Return DTSValidationStatus.VS_ISBROKEN

            End If

            Return validationStatus
        Catch ex As Exception
            Return DTSValidationStatus.VS_NEEDSNEWMETADATA
        End Try


    End Function

    Friend ReadOnly Property Action() As Enums.SharepointActionTypesEnum
        Get
            Return DirectCast(ComponentMetaData.CustomPropertyCollection.Item("Action").Value, Enums.SharepointActionTypesEnum)
        End Get
    End Property


    Friend ReadOnly Property BatchSize() As Integer
        Get
            Return Convert.ToInt32(ComponentMetaData.CustomPropertyCollection.Item("BatchSize").Value)
        End Get
    End Property
    Friend ReadOnly Property List() As String
        Get
            Return ComponentMetaData.CustomPropertyCollection.Item("DestinationList").Value.ToString

        End Get
    End Property

#End Region


End Class
End Namespace
