' Implements an SSIS pipeline source that reads rows from a SharePoint list, optionally through a
' named view and a CAML query, and can save each item's attachments to disk. At design time
' ProvideComponentProperties creates the custom properties and the single output,
' ReinitializeMetaData builds columns from the list's fields, and PerformUpgrade brings older
' saved metadata up to the current version. At run time AcquireConnections opens the connection
' kept in _connection1, PreExecute caches the attachment settings and the ID column position, and
' PrimeOutput pages through the list data, converting each row attribute into its matching buffer
' column. List fields and columns are linked through the column Description, which holds the
' field's internal name, while Name holds the display name whenever that name is free.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper


Namespace SharepointSource


    ''' <summary>
    ''' CurrentVersion here is the target that PerformUpgrade reads, so raising it needs a matching
    ''' upgrade block for older saved packages.
    ''' </summary>
    <DtsPipelineComponent(DisplayName:="TF Sharepoint Source", _
                          Description:="Retrieves data from sharepoint lists and views", _
                          UITypeName:="ZENMEFEN.TaskFactory.SharepointSource.UI.SharepointSourceUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
                          CurrentVersion:=7, LocalizationType:=GetType(SharePointSource), IconResource:="ZENMEFEN.TaskFactory.sharepoint_source.ico", _
                          ComponentType:=ComponentType.SourceAdapter)> _
    <ComVisible(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Class SharePointSource
        Inherits BasePipelineComponent
        ''' <summary>
        ''' Set by AcquireConnections and cleared by ReleaseConnections. GetViewIdFromConnection,
        ''' GetListAndViewFields and PrimeOutput all call through it, so they need a connection
        ''' acquired first.
        ''' </summary>
        Private _connection1 As SharePointConnection
        ''' <summary>
        ''' Cached from the "Download Attachments" properties in PreExecute so PrimeOutput and
        ''' GetSharepointAttachments don't read the property collection for every row; these
        ''' defaults apply only until then.
        ''' </summary>
        Private _downloadAttachments As Boolean = False
        Private _downloadAttachmentsDirectory As String = String.Empty

        ''' <summary>
        ''' Position of the "ID" output column in the output column collection, which is the same
        ''' position GetColumnNameIdMap maps to and PrimeOutput uses as the buffer index. -1 means
        ''' there is no such column, and then no attachment lookups happen because no column
        ''' position equals -1.
        ''' </summary>
        Private _idcolumnmetadataindex As Integer = -1


        Public Overrides Sub PreExecute()
            MyBase.PreExecute()

            ' Both properties arrive in version 6; for packages saved earlier, PerformUpgrade
            ' creates them with defaults False and empty.
            _downloadAttachments = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("Download Attachments").Value)
            _downloadAttachmentsDirectory = ComponentMetaData.CustomPropertyCollection("Download Attachments Directory").Value.ToString()

            'Get index of the "ID" column, that's needed for getting the attachments
            _idcolumnmetadataindex = GetOutputColumnIndex("ID")
        End Sub

        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            ' The target version is read from the DtsPipelineComponent attribute on this class
            ' rather than kept as a separate constant.
            Dim currentVersion As Integer = DirectCast(Attribute.GetCustomAttribute(Me.GetType(), GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute).CurrentVersion
            ' The blocks are cumulative, not exclusive: each tests Version <= n, so a package
            ' saved at version 3 passes through the <=3, <=4, <=5 and <=6 blocks in that order and
            ' receives every property added since.
            If Me.ComponentMetaData.Version < currentVersion Then
                If Me.ComponentMetaData.Version <= 1 Then

                    'Add Include Hidden custom property
                    SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.IncludeHidden, "Include Hidden Column from Sharepoint List", False, "", True)

                End If

                If Me.ComponentMetaData.Version <= 2 Then

                    'Add InputViewID


                    'Attempt to convert the inputViewID from the input view
                    Dim inputViewIdProperty As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, _
                        "InputViewID", "ID of the view", "", "", True, False)
                    ' If the view ID can't be resolved, the empty Catch absorbs the error and
                    ' leaves the new property empty, so the upgrade never fails at this step.
                    Try

                        ' The ID is filled in only when a connection already exists and a view
                        ' name is set; otherwise the property stays empty.
                        If Not _connection1 Is Nothing Then

                            If Not String.IsNullOrEmpty(Me.InputView) Then
                                ' GetViewIdFromConnection looks the view up by name through the
                                ' connection and throws when no view matches, which the Catch
                                ' above swallows.
                                inputViewIdProperty.Value = GetViewIdFromConnection()
                            End If

                        End If

                    Catch
                    End Try
                End If

                If Me.ComponentMetaData.Version <= 3 Then
                    SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "RemoveIDsFromResults", "Remove ID's (123;#) from column data that include the ID in the resultset", "", "", True, False).Value = False
                End If

                If Me.ComponentMetaData.Version <= 4 Then
                    'begin version 4
                    'added code to upgrade the meta data
                    'up to version 4 an issue that was not properly handled
                    'if multiple columns with the same name were pulled from sharepoint.
                    'this changes that behavior and if a duplicate results then the column
                    'name will be renamed to the description.  The meta data needs to be renamed
                    'in order to fix the metadata mismatch

                    For Each metadatacolumn As IDTSExternalMetadataColumn100 In ComponentMetaData.OutputCollection(0).ExternalMetadataColumnCollection

                        ' Swaps Name and Description. Example: a column with Name "LinkTitle" and
                        ' Description "Title" becomes Name "Title" and Description "LinkTitle",
                        ' unless another column is already named "Title", in which case Name stays
                        ' "LinkTitle". Columns are handled in order, so each check sees the names
                        ' that earlier iterations have already changed. Unlike the output loop
                        ' below, an empty Description is not skipped here.
                        Dim colname As String = metadatacolumn.Name
                        Dim coldesc As String = metadatacolumn.Description

                        'the colname (name) and coldesc (description) were switched for Sharepoint
                        'because there was an issue with field names that were restricted from being used
                        'names used in SQL are not restricted so the metadata name will be the Description

                        If Not HasColumnName(ComponentMetaData.OutputCollection(0).ExternalMetadataColumnCollection, coldesc, metadatacolumn.ID) Then
                            'change the metadata name to the description
                            metadatacolumn.Name = coldesc
                        Else
                            'if the description is already used as a metadata name
                            'then keep the original name
                            metadatacolumn.Name = colname
                        End If

                        ' Description always receives the former Name, because CreateViewFields
                        ' reads the field reference from the metadata Description.
                        metadatacolumn.Description = colname
                    Next

                    'here we need to verify that the name is not already used
                    'and then if not then change the name of the column to the description
                    For Each outputcol As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection

                        Dim colname As String = outputcol.Name
                        Dim coldesc As String = outputcol.Description

                        ' With an empty Description, Name is left alone, but Description is still
                        ' overwritten with the Name below so the output column stays in step with
                        ' its metadata column.
                        If Not String.IsNullOrEmpty(coldesc) Then
                            ' HasColumnName100 excludes the column itself by LineageID, so a
                            ' column whose Name already equals its Description is not counted as a
                            ' clash.
                            If Not HasColumnName100(ComponentMetaData.OutputCollection(0).OutputColumnCollection, coldesc, outputcol.LineageID) Then
                                'change the output name to the description
                                outputcol.Name = coldesc
                            Else
                                'if the description is already used as an output name
                                'then keep the original name
                                outputcol.Name = colname
                            End If
                        End If
                        'change the description to the former name to match metadata
                        outputcol.Description = colname
                    Next

                    'end version 4
                End If


                ' Both properties are given default values so that PreExecute and Validate can
                ' read them on upgraded packages.
                If Me.ComponentMetaData.Version <= 5 Then

                    'begin version 6
                    'add download attachments and directory property
                    SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Download Attachments", "Download Attachments with source data", "", "", True, False).Value = False
                    SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Download Attachments Directory", "Which directory will store the attachments", "", "", True, False).Value = String.Empty
                    'end version 6

                End If

                ' Extra Query Options defaults to empty, so CreateQueryOptions appends nothing for
                ' upgraded packages until it is set.
                If Me.ComponentMetaData.Version <= 6 Then
                    SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Extra Query Options", "Custom Query Options added in advanced mode", "", "", True, False).Value = String.Empty
                    SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Use Advanced Query", "Use the advanced query in the UI", "", "", True, False).Value = False
                End If


            End If

            ' The version is stamped only after every block has run, so an exception in a block
            ' above leaves the old version in place and the upgrade runs again the next time.
            ComponentMetaData.Version = currentVersion
        End Sub

        ''' <summary>
        ''' True when some other external metadata column already uses colname as its Name. Despite
        ''' its name, the lineageid parameter is compared against the column ID, which lets a caller
        ''' exclude the column being named. The comparison is case-sensitive.
        ''' </summary>
        Private Function HasColumnName(ByVal cols As IDTSExternalMetadataColumnCollection100, ByVal colname As String, ByVal lineageid As Integer) As Boolean
            Return cols.Cast(Of IDTSExternalMetadataColumn100)().Any(Function(p) p.Name = colname AndAlso p.ID <> lineageid)
        End Function

        ''' <summary>
        ''' The same test over output columns, excluding the column whose LineageID is passed; it is
        ''' also case-sensitive.
        ''' </summary>
        Private Function HasColumnName100(ByVal cols As IDTSOutputColumnCollection100, ByVal colname As String, ByVal lineageid As Integer) As Boolean
            Return cols.Cast(Of IDTSOutputColumn100).Any(Function(p) p.Name = colname AndAlso p.LineageID <> lineageid)
        End Function

        ''' <summary>
        ''' Adds one external metadata column and one output column for a list field described by
        ''' its XML element. ReinitializeMetaData calls it for fields that have no existing column.
        ''' </summary>
        Private Sub AddOutputColumn(ByVal xmlcolumn As XmlElement)

            ' Hidden fields are skipped unless Include Hidden is set. A field without a Hidden
            ' attribute is always added.
            If Not Me.IncludeHidden AndAlso xmlcolumn.HasAttribute("Hidden") AndAlso Convert.ToBoolean(xmlcolumn.Attributes("Hidden").Value) Then
                'if the column is hidden and IncludeHidden is disabled then don't add
                Return
            End If

            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)

            Dim columnname As String = xmlcolumn.Attributes("Name").Value
            Dim displayname As String = xmlcolumn.Attributes("DisplayName").Value

            Dim dataTypeValue As DataType = DataType.DT_EMPTY
            Dim length As Integer = 0
            Dim precision As Integer = 0
            Dim scale As Integer = 0
            Dim codepage As Integer = 0

            ' The five locals are passed to SharePointConnection.GetFieldDataType, and whatever
            ' they hold afterwards is copied to both the metadata column and the output column.
            SharePointConnection.GetFieldDataType(xmlcolumn, dataTypeValue, length, precision, scale, codepage)
            ' The new metadata column is already in the collection when it is named, which is why
            ' the clash check below excludes it by ID.
            Dim metadataColumn As IDTSExternalMetadataColumn100 = output.ExternalMetadataColumnCollection.New()

            'Save columnname into the description so we can reference the field by it
            'this gets around the restricted field name issue that SQLServer has.  We can just reference
            'the field from the metadata description but use the display name for displaying of the field


            If Not HasColumnName(output.ExternalMetadataColumnCollection, displayname, metadataColumn.ID) Then
                ' Example: two fields with display name "Status" and internal names "Status" and
                ' "Status0". The first is named "Status"; the second finds that name taken and is
                ' named "Status0".
                metadataColumn.Name = displayname
            Else
                'if the display name is already used as an external metadata name then
                'use the column name instead
                metadataColumn.Name = columnname
            End If


            ' Description keeps the internal field name, and CreateViewFields sends it as the
            ' FieldRef Name.
            metadataColumn.Description = columnname
            metadataColumn.DataType = dataTypeValue
            metadataColumn.Length = length
            metadataColumn.Precision = precision
            metadataColumn.Scale = scale
            metadataColumn.CodePage = codepage

            ' FieldType stores the upper-cased Type attribute. A missing Type gives an empty
            ' string, because GetAttribute returns an empty string for absent attributes.
            SharedMethods.CreateCustomPropertyInCollection(metadataColumn.CustomPropertyCollection, "FieldType", "Sharepoint field type", xmlcolumn.GetAttribute("Type").ToUpper(), "", True, False)
            If xmlcolumn.GetAttribute("Type").ToUpper() = "CHOICE" Then
                If Not String.IsNullOrEmpty(xmlcolumn.InnerXml) Then
                    ' For CHOICE fields, the raw inner XML of the field element is kept as the
                    ' Choices property, but only when it is not empty.
                    SharedMethods.CreateCustomPropertyInCollection(metadataColumn.CustomPropertyCollection, "Choices", "Choices for column", xmlcolumn.InnerXml, "", True, False)
                End If
            End If

            Dim outputColumn As IDTSOutputColumn100 = output.OutputColumnCollection.New()

            ' The output column is checked against the other output column names separately, so
            ' its Name can differ from its metadata column's Name when the clashes differ.
            If Not HasColumnName100(output.OutputColumnCollection, displayname, outputColumn.LineageID) Then
                outputColumn.Name = displayname
            Else
                'if the display name is already used by another output column then use the actual
                'column name for the name of the output column
                outputColumn.Name = columnname
            End If

            ' GetColumnNameIdMap keys on this Description, so it must equal the field name that
            ' follows the ows_ prefix in the row attributes PrimeOutput reads.
            outputColumn.Description = columnname


            outputColumn.SetDataTypeProperties(dataTypeValue, length, precision, scale, codepage)
            outputColumn.ExternalMetadataColumnID = metadataColumn.ID
            ' PrimeOutput rethrows a conversion failure only for columns whose ErrorRowDisposition
            ' is RD_FailComponent, so with this default a bad value stops the run.
            outputColumn.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
            outputColumn.TruncationRowDisposition = DTSRowDisposition.RD_FailComponent
            outputColumn.ErrorOrTruncationOperation = "SharePoint"

        End Sub
        ''' <summary>
        ''' Returns the position, not the ID, of the first output column that is bound to external
        ''' metadata and whose Name matches exactly, with case counted; returns -1 when there is
        ''' none. Because Name is usually the display name, renaming the output column away from
        ''' "ID" makes PreExecute and Validate treat it as absent.
        ''' </summary>
        Private Function GetOutputColumnIndex(ByVal columnname As String) As Integer

            'Loop through the output columns.  Find the id that is linked to the metadata as we want ID's linked to the View
            Dim collection As IDTSOutputColumnCollection100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection
            For index As Integer = 0 To collection.Count() - 1
                Dim col As IDTSOutputColumn100 = collection(index)
                If (col.ExternalMetadataColumnID <> 0) And (col.Name = columnname) Then
                    Return index
                End If
            Next

            Return -1
        End Function

        ''' <summary>
        ''' Maps each bound column's Description, the internal field name, to its position in the
        ''' collection. Hashtable.Add throws ArgumentException when two bound columns share a
        ''' Description, and PrimeOutput's outer Catch turns that into a component failure. Columns
        ''' with ExternalMetadataColumnID 0 are left out, so their buffer cells stay NULL.
        ''' </summary>
        Private Function GetColumnNameIdMap() As Hashtable
            Dim result As New Hashtable
            Dim collection As IDTSOutputColumnCollection100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection
            For index As Integer = 0 To collection.Count() - 1
                Dim col As IDTSOutputColumn100 = collection(index)
                If (col.ExternalMetadataColumnID <> 0) Then
                    result.Add(col.Description, index)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Builds the CAML Query element from InputQuery after ReplaceVariablesInSql has been
        ''' applied with the package's VariableDispenser. An empty result becomes an empty
        ''' &lt;Query/&gt; so a query element is always sent. Text that isn't well-formed XML makes
        ''' LoadXml throw.
        ''' </summary>
        Private Function CreateQueryPart() As XmlElement

            Dim queryText = ReplaceVariablesInSql(Me.InputQuery, VariableDispenser, False)
            If String.IsNullOrEmpty(queryText) Then
                queryText = "<Query/>"
            End If
            Return CreateXmlElement(queryText)
        End Function

        Private Function CreateQueryOptions() As XmlElement
            ' Example: with IsRecursive True and no extra options, the output ends in
            ' <ViewAttributes Scope="Recursive"></ViewAttributes></QueryOptions>; with IsRecursive
            ' False, Scope is empty. Extra Query Options, after variable substitution, are
            ' inserted verbatim as the last children, so they must be well-formed XML fragments.
            ' The empty paging attribute is a placeholder that PrimeOutput overwrites before each
            ' request.
            Dim queryOptions As String = String.Format(CultureInfo.InvariantCulture, "<QueryOptions><IncludeMandatoryColumns>FALSE</IncludeMandatoryColumns><IncludeAttachmentUrls>TRUE</IncludeAttachmentUrls><Paging ListItemCollectionPositionNext=""""/><ViewAttributes Scope=""{0}""></ViewAttributes>{1}</QueryOptions>", IIf(Me.IsRecursive, "Recursive", ""), ReplaceVariablesInSql(Me.ExtraQueryOptions, VariableDispenser, False))
            Return CreateXmlElement(queryOptions)
        End Function

        ''' <summary>
        ''' Emits one FieldRef for each output column, in collection order, using the Description of
        ''' the column's bound metadata column. With zero columns, ReDim to -1 gives an empty array
        ''' and the result is &lt;ViewFields&gt;&lt;/ViewFields&gt;.
        ''' </summary>
        Private Function CreateViewFields() As XmlElement
            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
            Dim collection As IDTSOutputColumnCollection100 = output.OutputColumnCollection
            Dim numberOfColumns As Integer = collection.Count
            Dim viewfields As String()
            ReDim viewfields(numberOfColumns - 1)
            For index As Integer = 0 To numberOfColumns - 1
                Dim col As IDTSOutputColumn100 = collection(index)
                Dim metadataColumn As IDTSExternalMetadataColumn100 = output.ExternalMetadataColumnCollection.GetObjectByID(col.ExternalMetadataColumnID)
                viewfields(index) = String.Format(CultureInfo.InvariantCulture, "<FieldRef Name=""{0}""/>", metadataColumn.Description)
            Next
            Dim viewfieldsElementText As String = String.Format(CultureInfo.InvariantCulture, "<ViewFields>{0}</ViewFields>", String.Join("", viewfields))
            Return CreateXmlElement(viewfieldsElementText)
        End Function

        ''' <summary>
        ''' Resolves InputView, a view name, to its ID by scanning the list's views through the live
        ''' connection, comparing each dictionary Value with the name and returning its Key. An
        ''' empty InputView returns an empty string without using the connection. A name with no
        ''' match throws ApplicationException. The stored InputViewID property is not consulted.
        ''' </summary>
        Private Function GetViewIdFromConnection() As String
            Dim result = String.Empty
            Dim viewName As String = Me.InputView
            If Not String.IsNullOrEmpty(viewName) Then

                Dim viewList As Dictionary(Of String, String) = _connection1.GetListViews(Me.InputList)
                For Each kvp As KeyValuePair(Of String, String) In viewList
                    If kvp.Value = viewName Then
                        result = kvp.Key
                        Exit For
                    End If
                Next
                If String.IsNullOrEmpty(result) Then
                    Throw New ApplicationException(String.Format(CultureInfo.InvariantCulture, "View {0} not found", viewName))
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Parses a fragment into its own XmlDocument and returns the root element. XmlResolver is
        ''' cleared so no external DTDs or entities are fetched while loading; malformed text raises
        ''' XmlException.
        ''' </summary>
        Private Function CreateXmlElement(ByVal xmlText As String) As XmlElement
            Dim xml As New XmlDocument
            xml.XmlResolver = Nothing
            xml.LoadXml(xmlText)
            Return xml.DocumentElement()
        End Function

        Public Overrides Sub AcquireConnections(ByVal transaction As Object)
            ' Cleared first so that a failure below can't leave a connection from an earlier call
            ' in place.
            _connection1 = Nothing
            Dim runtimeConn As IDTSRuntimeConnection100
            Try
                ' The name must match the runtime connection created in
                ' ProvideComponentProperties; a failed lookup is reported and rethrown as a
                ' component error.
                runtimeConn = ComponentMetaData.RuntimeConnectionCollection("SharePointTF")
            Catch e As Exception
                Dim cancel As Boolean
                ErrorSupport.FireErrorWithArgs(-1071611878, cancel, "SharePointTF")
                Throw New PipelineComponentHResultException(-1071611878)
            End Try

            ' A runtime connection with no connection manager assigned is reported using its
            ' ConnectionManagerID.
            Dim connMgr As IDTSConnectionManager100 = runtimeConn.ConnectionManager
            If connMgr Is Nothing Then

                Dim cancel As Boolean
                ErrorSupport.FireErrorWithArgs(-1071611877, cancel, runtimeConn.ConnectionManagerID)
                Throw New PipelineComponentHResultException(-1071611877)

            End If

            Try

                ' The connection manager must return a SharePointConnection. Any other type makes
                ' DirectCast throw, and that lands in the Catch below, as does a failure from
                ' Connect.
                _connection1 = DirectCast(connMgr.AcquireConnection(Nothing), SharePointConnection)
                Dim ok As Boolean = _connection1.Connect()

            Catch ex As Exception
                Dim cancel As Boolean
                ErrorSupport.FireErrorWithArgs(-1073548540, cancel, ex.Message)
                Throw New PipelineComponentHResultException(-1071611876)
            End Try
        End Sub

        ''' <summary>
        ''' Each of these overrides refuses a layout change by firing an error and then throwing the
        ''' same code. This keeps the component at no inputs and one output whose columns come only
        ''' from ReinitializeMetaData.
        ''' </summary>
        Public Overrides Sub DeleteInput(ByVal inputID As Integer)
            'we have no inputs
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611888, cancel)
            Throw New PipelineComponentHResultException(-1071611888)
        End Sub

        Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
            'we have exactly 1 output, and it can't be deleted
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611887, cancel)
            Throw New PipelineComponentHResultException(-1071611887)
        End Sub

        ''' <summary>
        ''' Removing a single column uses the same code as removing the output. Columns are removed
        ''' only by ReinitializeMetaData, when their fields disappear from the list.
        ''' </summary>
        Public Overrides Sub DeleteOutputColumn(ByVal outputID As Integer, ByVal outputColumnID As Integer)
            'the output is not user-manipulable
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611887, cancel)
            Throw New PipelineComponentHResultException(-1071611887)
        End Sub

        ''' <summary>
        ''' Only one error code gets a description, taken from the component metadata; any other
        ''' code returns Nothing.
        ''' </summary>
        Public Overrides Function DescribeRedirectedErrorCode(ByVal iErrorCode As Integer) As String
            Dim errorDesc As String = Nothing
            If iErrorCode = -1071628257 Then
                errorDesc = ComponentMetaData.GetErrorDescription(iErrorCode)
            End If
            Return errorDesc
        End Function

        ''' <summary>
        ''' Used by ReinitializeMetaData. It requires InputList and an acquired connection. The view
        ''' ID is resolved by name first, so a missing view throws before any fields are requested.
        ''' Include Hidden is passed to the connection here and is also checked again in
        ''' AddOutputColumn.
        ''' </summary>
        Friend Function GetListAndViewFields() As Dictionary(Of String, XmlElement)
            If String.IsNullOrEmpty(Me.InputList) Then
                Dim cancel As Boolean
                ErrorSupport.FireErrorWithArgs(-1071607640, cancel, "InputList", ComponentMetaData.IdentificationString)
                Throw New PipelineComponentHResultException(-1071607640)
            End If

            Return _connection1.GetListAndViewFieldsInXml(InputList, GetViewIdFromConnection(), IncludeHidden)
        End Function

        Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInput100
            'the input is not user-manipulable
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611890, cancel)
            Throw New PipelineComponentHResultException(-1071611890)
        End Function

        Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputID As Integer) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutput100
            'the output is not user-manipulable
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611889, cancel)
            Throw New PipelineComponentHResultException(-1071611889)
        End Function

        Public Overrides Function InsertOutputColumnAt(ByVal outputID As Integer, ByVal outputColumnIndex As Integer, ByVal name As String, ByVal description As String) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100
            Dim cancel As Boolean
            ErrorSupport.FireError(-1071611879, cancel)
            Throw New PipelineComponentHResultException(-1071611879)
        End Function

#Region "Main Logic"

        Public Overrides Sub PrimeOutput(ByVal outputs As Integer, ByVal outputIDs() As Integer, ByVal buffers() As PipelineBuffer)
            Try
                ' A source with a single output receives a single buffer.
                Dim buffer As PipelineBuffer = buffers(0)
                ' Built once for each run from the current metadata. It maps internal field name
                ' to column position, and that position is used to index both outputColumns and
                ' the buffer.
                Dim columnnameToId As Hashtable = GetColumnNameIdMap()
                Dim outputColumns As IDTSOutputColumnCollection100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection
                Dim numColumns As Integer = outputColumns.Count
                Dim listName As String = Me.InputList
                ' The view is resolved by name on every run, so a view renamed or removed in
                ' SharePoint makes this throw and fails the component.
                Dim ViewID As String = GetViewIdFromConnection()
                ' viewFieldsElement holds the CAML query from CreateQueryPart and viewFields holds
                ' the ViewFields element; GetListData receives them in that order.
                Dim viewFieldsElement As XmlElement = CreateQueryPart()
                Dim viewFields As XmlElement = CreateViewFields()


                ' Passed as text with each GetListData call; Validate limits BatchSize to 1
                ' through 5000.
                Dim batchSizeText As String = Me.BatchSize.ToString()
                Dim queryOptionsElement As XmlElement = CreateQueryOptions()


                'Paging is implemented by reading the Paging node inside the queryOptionsElement node
                'and setting the "ListItemCollectionPositionNext" attribute on it
                Dim pagingElement As XmlElement = queryOptionsElement.SelectSingleNode("Paging")
                ' If reading Include Folders throws, the flag stays False and folder rows are
                ' skipped.
                Dim includeFolderRows As Boolean = False
                Try
                    includeFolderRows = Me.IncludeFolders
                Catch
                End Try
                ' An empty position requests the first page; after that, it holds the token
                ' returned with the previous page.
                Dim position As String = String.Empty
                Dim xpathNamespaceManager As XmlNamespaceManager = Nothing
                Dim invariantCulture As CultureInfo = CultureInfo.InvariantCulture
                Encoding.GetEncoding(invariantCulture.TextInfo.OEMCodePage)

                Do
                    ' The same queryOptionsElement is reused for every call, so the paging token
                    ' is the only thing that changes between requests.
                    pagingElement.SetAttribute("ListItemCollectionPositionNext", position)

                    Dim responseElement As XmlNode = _connection1.GetListData(listName, ViewID, viewFieldsElement, viewFields, batchSizeText, queryOptionsElement, String.Empty)

                    ' The namespace manager is built from the first response's name table and then
                    ' reused. The rs prefix is needed because the data element is
                    ' namespace-qualified.
                    If xpathNamespaceManager Is Nothing Then
                        xpathNamespaceManager = New XmlNamespaceManager(responseElement.OwnerDocument.NameTable)
                        xpathNamespaceManager.AddNamespace("rs", "urn:schemas-microsoft-com:rowset")
                    End If

                    ' rs:data holds one child element per item, plus the next-page token
                    ' attribute. If a response lacks it, the loop below throws and the outer Catch
                    ' fails the component.
                    Dim moreDataElement As XmlElement = responseElement.SelectSingleNode("rs:data", xpathNamespaceManager)
                    ' Example with RemoveIDsFromResults on: "12;#Smith" becomes "Smith", and
                    ' "1;#A;#2;#B" becomes "A;#B", because digit-led ";#" prefixes are removed
                    ' anywhere in the value but a letter-led one only at the very start.
                    Dim commaRegex As New Regex("[0-9]+;#|^[a-zA-Z]+;#")

                    For Each dataChildNode As XmlNode In moreDataElement.ChildNodes

                        ' Whitespace and other nodes that are not elements are skipped.
                        If TypeOf dataChildNode Is XmlElement Then
                            Dim row As XmlElement = DirectCast(dataChildNode, XmlElement)

                            Dim attachmentCollection As List(Of String) = Nothing
                            Dim itemID As String = String.Empty

                            If Not includeFolderRows Then
                                ' Folder items are recognised by ows_ContentType equal to
                                ' "Folder", with case counted. Unless Include Folders is on, they
                                ' are dropped before AddRow, so they produce no row.
                                If row.GetAttribute("ows_ContentType") = "Folder" Then
                                    Continue For
                                End If
                            End If

                            attachmentCollection = Nothing
                            itemID = String.Empty
                            buffer.AddRow()

                            'set all values to null in output 
                            For index As Integer = 0 To numColumns - 1
                                ' Every cell starts as NULL, so fields absent from this item's
                                ' attributes, and cells whose conversion fails, stay NULL.
                                buffer.SetNull(index)
                            Next


                            For Each propertyNode As XmlAttribute In row.Attributes
                                ' Row attributes carry a four-character prefix: "ows_Title"
                                ' becomes "Title", the key GetColumnNameIdMap built from
                                ' Description. Attributes with no matching column are ignored,
                                ' because the Hashtable indexer returns Nothing for a missing key.
                                Dim propertyName As String = propertyNode.Name.Substring(4)

                                Dim columnIdObject = columnnameToId(propertyName)

                                If columnIdObject IsNot Nothing Then
                                    Dim columnId As Integer = CInt(columnIdObject)
                                    Dim column As IDTSOutputColumn100 = outputColumns(columnId)
                                    Dim propertyValue As String = propertyNode.InnerText

                                    'Save the ID
                                    Try
                                        ' Attachments are looked up while the ID column's cell is
                                        ' being written. An error from GetAttachmentCollection is
                                        ' caught below like a conversion error, and the ID cell
                                        ' then stays NULL.
                                        If _idcolumnmetadataindex = columnId Then
                                            If Not String.IsNullOrEmpty(propertyValue) Then
                                                itemID = propertyValue
                                                If _downloadAttachments Then
                                                    'Open up the document via the connection and get the attachments if available
                                                    attachmentCollection = _connection1.GetAttachmentCollection(listName, itemID)
                                                End If
                                            End If
                                        End If

                                        ' invariantCulture is the invariant culture. Numbers and
                                        ' dates therefore parse in the list service's format,
                                        ' whatever the package locale.
                                        Select Case column.DataType
                                            Case DataType.DT_I4
                                                buffer(columnId) = Convert.ToInt32(propertyValue, invariantCulture)
                                            Case DataType.DT_R4
                                                buffer(columnId) = Convert.ToSingle(propertyValue, invariantCulture)
                                            Case DataType.DT_BOOL
                                                ' Only "1" or lower-case "true" give True. Anything
                                                ' else, including "TRUE", becomes False rather than
                                                ' an error.
                                                buffer(columnId) = propertyValue.Equals("1") OrElse propertyValue.Equals("true")
                                            Case DataType.DT_GUID
                                                ' New Guid accepts the usual string forms and throws
                                                ' FormatException for anything else, which the Catch
                                                ' below reports.
                                                buffer(columnId) = New Guid(propertyValue)
                                            Case DataType.DT_R8
                                                buffer(columnId) = Convert.ToDouble(propertyValue, invariantCulture)
                                            Case DataType.DT_DBTIMESTAMP
                                                buffer(columnId) = Convert.ToDateTime(propertyValue, invariantCulture)
                                            Case DataType.DT_DECIMAL
                                                ' NumberStyles.Any allows thousands separators,
                                                ' currency symbols and exponents, so "1,234.50"
                                                ' parses as 1234.50 under the invariant culture.
                                                buffer(columnId) = Decimal.Parse(propertyValue, NumberStyles.Any, invariantCulture)
                                            Case DataType.DT_WSTR
                                                ' RemoveIDsFromResults reads the custom property
                                                ' again for every cell; when it is on, the regex
                                                ' above strips the ID prefixes.
                                                If (RemoveIDsFromResults) Then
                                                    buffer(columnId) = commaRegex.Replace(propertyValue, "")
                                                Else
                                                    buffer(columnId) = propertyValue
                                                End If
                                            Case DataType.DT_STR
                                                If (RemoveIDsFromResults) Then
                                                    buffer(columnId) = commaRegex.Replace(propertyValue, "")
                                                Else
                                                    buffer(columnId) = propertyValue
                                                End If
                                            Case DataType.DT_IMAGE
                                                ' DT_IMAGE cells receive the text as UTF-16 bytes
                                                ' through AddBlobData.
                                                buffer.AddBlobData(columnId, Encoding.Unicode.GetBytes(propertyValue.ToString()))
                                            ' Any other column type is assigned the string itself,
                                            ' with ID prefixes stripped when that option is on.
                                            Case Else
                                                If (RemoveIDsFromResults) Then
                                                    buffer(columnId) = commaRegex.Replace(propertyValue, "")
                                                Else
                                                    buffer(columnId) = propertyValue
                                                End If
                                        End Select

                                    Catch ex As Exception
                                        Dim cancel As Boolean = False
                                        ErrorSupport.FireErrorWithArgs(-1073548540, cancel, String.Format("Could not retrieve data for column {0}. Error is {1}", column.Name, ex.Message))
                                        ' Only RD_FailComponent rethrows, to the outer Catch. With
                                        ' any other disposition the error is reported, the cell
                                        ' stays NULL, and the row is still sent.
                                        If column.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent Then
                                            Throw
                                        End If
                                    End Try
                                End If
                            Next
                            ' This runs after all of the row's attributes, so itemID and
                            ' attachmentCollection hold this item's values; both were reset at the
                            ' start of the row.
                            If _downloadAttachments Then
                                'call fucntion to download the files 
                                'from the sharepoint server
                                GetSharepointAttachments(attachmentCollection, itemID)
                            End If
                        End If
                    Next
                    ' A missing token ends paging; a present one is written into the Paging
                    ' element for the next request.
                    If moreDataElement.HasAttribute("ListItemCollectionPositionNext") Then
                        position = moreDataElement.Attributes("ListItemCollectionPositionNext").Value
                    Else
                        position = String.Empty
                    End If
                Loop While Not String.IsNullOrEmpty(position)

                ' Tells downstream components that no more rows will come. It is reached only
                ' after every page has been read without an exception escaping.
                buffer.SetEndOfRowset()
            Catch ex As Exception
                ' Any failure, including a rethrown column error, is reported twice, first with
                ' the full exception text and then with the component's identification string, and
                ' ends the run by throwing.
                Dim cancel As Boolean
                ErrorSupport.FireErrorWithArgs(-1073548540, cancel, ex.ToString())
                ErrorSupport.FireErrorWithArgs(-1071607563, cancel, ComponentMetaData.IdentificationString)
                Throw New PipelineComponentHResultException(-1071607563)
            End Try
        End Sub


        ''' <summary>
        ''' Downloads one item's attachment URLs into a subfolder, named after the item ID, under
        ''' the download directory. No failure here is fatal: a single file's error and any wider
        ''' error are both logged as information, and rows keep flowing. A Nothing or empty
        ''' collection does nothing and creates no folder.
        ''' </summary>
        Private Sub GetSharepointAttachments(ByVal attachmentCollection As List(Of String), ByVal ID As String)
            'pass in the attachmentCollection from the attachments
            'pass in the sharepoint id to get the attachments

            If attachmentCollection IsNot Nothing Then
                ' An item ID such as "12" gives the folder <directory>\12.
                Try
                    'create the secondary subdirectory based on the ID
                    Dim attachmentFolder As String = Path.Combine(_downloadAttachmentsDirectory, ID)

                    If attachmentCollection.Count = 0 Then
                        Exit Sub
                    End If

                    ' Rejects an ID that would resolve outside the download directory, for example
                    ' one containing "..". The folder must lie strictly below the directory.
                    If Not IsInsideFolder(_downloadAttachmentsDirectory, attachmentFolder) Then
                        WriteInformationalMessage(String.Format(CultureInfo.InvariantCulture, "Skipping attachments for item '{0}' because the folder would be outside the Download Attachments Directory.", ID))
                        Exit Sub
                    End If

                    'create the folder if it doesnt exist
                    If Not Directory.Exists(attachmentFolder) Then
                        ' Directory.CreateDirectory also creates any missing parent folders.
                        Directory.CreateDirectory(attachmentFolder)
                    End If

                    'iterate through each attachment and download it 
                    For Each remoteFile As String In attachmentCollection
                        Try
                            If Not String.IsNullOrEmpty(remoteFile) Then
                                If remoteFile.Length = 1 Then
                                    'if only one character is present the skip it
                                    Continue For
                                End If
                                'finds the last '/' in the url and then finds everything after
                                Dim fileName As String = remoteFile.Substring(remoteFile.LastIndexOf("/") + 1)
                                ' When the URL contains no '/', LastIndexOf returns -1 and the
                                ' whole string becomes the file name. Example:
                                ' "/Lists/Tasks/Attachments/12/report.pdf" is saved as
                                ' <directory>\12\report.pdf.
                                Dim localFile As String = Path.Combine(attachmentFolder, fileName)
                                ' A file name that would resolve outside the item folder is
                                ' skipped instead of written.
                                If Not IsInsideFolder(attachmentFolder, localFile) Then
                                    WriteInformationalMessage(String.Format(CultureInfo.InvariantCulture, "Skipping '{0}' because the file name would be outside the attachment folder.", remoteFile))
                                    Continue For
                                End If
                                WriteInformationalMessage(String.Format(CultureInfo.InvariantCulture, "Downloading '{0}' to '{1}'", remoteFile, localFile))
                                ' DownloadFile takes the local path first and the remote URL
                                ' second.
                                _connection1.DownloadFile(localFile, remoteFile)
                            End If
                        Catch ex As Exception
                            WriteInformationalMessage(String.Format(CultureInfo.InvariantCulture, "Could not download '{0}'. Error was '{1}'.", remoteFile, ex.Message))
                        End Try
                    Next
                Catch ex2 As Exception
                    WriteInformationalMessage(String.Format(CultureInfo.InvariantCulture, "An error occurred while processing the download files. Error was '{0}'.", ex2.Message))
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Resolves both paths to full form and checks that candidate lies strictly below
        ''' baseFolder. A trailing separator is added to the base so "C:\att" does not match
        ''' "C:\attic\x", and the length test rejects the base itself. Empty strings resolve to the
        ''' current directory, and the comparison ignores case. Path.GetFullPath throws on invalid
        ''' paths, and both callers' Try blocks catch that.
        ''' </summary>
        Private Shared Function IsInsideFolder(ByVal baseFolder As String, ByVal candidate As String) As Boolean
            Dim basePath As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder))
            If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString(), StringComparison.Ordinal) Then
                basePath &= Path.DirectorySeparatorChar
            End If
            Dim fullPath As String = Path.GetFullPath(If(String.IsNullOrEmpty(candidate), ".", candidate))
            Return fullPath.Length > basePath.Length AndAlso fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Messages go out as information events, not errors, so attachment problems are logged but
        ''' never fail the component.
        ''' </summary>
        Private Sub WriteInformationalMessage(ByVal message As String)
            Dim fire As Boolean = False
            ErrorSupport.FireInformation(0, message, String.Empty, 0, fire)
        End Sub

#End Region
#Region "Design-Time Methods"

        Public Overrides Sub ProvideComponentProperties()
            MyBase.ProvideComponentProperties()
            ' Inputs, outputs and properties are cleared first, so calling this again rebuilds the
            ' component from scratch.
            RemoveAllInputsOutputsAndCustomProperties()

            ComponentMetaData.UsesDispositions = True
            ComponentMetaData.Description = "TF Sharepoint Source"
            ComponentMetaData.ContactInfo = "Sharepoint Source;Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example"
            SetComponentVersion()
            'huge block of create properties below

            Dim tfConnection As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.New()
            ' AcquireConnections looks up the runtime connection by this exact name.
            tfConnection.Name = "SharePointTF"
            tfConnection.Description = "Connection to sharepoint server"

            Dim componentObjectProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            componentObjectProperty.Name = "ComponentObject"
            ' The component instance itself is stored as a property value and is hidden from the
            ' property grid by the NOTBROWSABLE converter.
            componentObjectProperty.Value = Me
            componentObjectProperty.TypeConverter = "NOTBROWSABLE"
            componentObjectProperty.TypeConverter = "NOTBROWSABLE"

            Dim batchsizeProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            batchsizeProperty.Name = "BatchSize"
            ' The default page size of 1000 lies inside Validate's allowed range of 1 to 5000.
            batchsizeProperty.Value = 1000
            batchsizeProperty.Description = "The number of records retrieved during a single call to the sharepoint server"
            Dim inputListProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            inputListProperty.Name = "InputList"
            inputListProperty.Value = ""
            inputListProperty.Description = "The name of the list in sharepoint to retrieve data from"
            ' CPET_NOTIFY lets property expressions set the list, the query and the view.
            inputListProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            Dim inputQueryProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            inputQueryProperty.Name = "InputQuery"
            inputQueryProperty.Value = ""
            inputQueryProperty.Description = "The CAML filter query used to restrict what data is retrieved from the server (optional)"
            inputQueryProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            Dim inputViewProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            inputViewProperty.Name = "InputView"
            inputViewProperty.Value = ""
            inputViewProperty.Description = "The name of the view of the list used to retrieve data from the server (optional)"
            inputViewProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            'Add InputViewID
            Dim inputViewIdProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            ' Holds a view ID, but PrimeOutput and ReinitializeMetaData resolve the view from
            ' InputView by name instead.
            inputViewIdProperty.Name = "InputViewID"
            inputViewIdProperty.Value = ""
            inputViewIdProperty.Description = "The id of the view of the list used to retrieve data from the server (optional)"


            Dim isRecursiveProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            isRecursiveProperty.Name = "IsRecursive"
            isRecursiveProperty.Value = False
            isRecursiveProperty.Description = "Include data from subfolders"

            Dim includeFoldersProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            includeFoldersProperty.Name = Constants.IncludeFolders
            includeFoldersProperty.Value = False
            includeFoldersProperty.Description = "Include subfolders from lists"

            'Not used anymore...
            Dim filterCriteria As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            filterCriteria.Name = "FilterCriteria"
            filterCriteria.Value = String.Empty
            filterCriteria.Description = "Filter criteria defined in the UI"

            Dim includeHiddenColumns As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            ' Read through IncludeHidden by AddOutputColumn and GetListAndViewFields.
            includeHiddenColumns.Name = Constants.IncludeHidden
            includeHiddenColumns.Value = False
            includeHiddenColumns.Description = "Include hidden columns defined in Sharepoint"

            Dim removeIDsFromResultsColumns As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            removeIDsFromResultsColumns.Name = "RemoveIDsFromResults"
            removeIDsFromResultsColumns.Value = False
            removeIDsFromResultsColumns.Description = "Remove ID's (123;#) from column data that include the ID in the resultset"

            'begin version 6
            'Add download attachments and directory property with the sharepointsource
            SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Download Attachments", "Download Attachments with source data", "", "", True, False).Value = False

            'The directory to download the attachments for attachments pulled from sharepoint
            SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Download Attachments Directory", "Which directory will store the attachments", "", "", True, False).Value = String.Empty
            'end version 6
            SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Extra Query Options", "Custom Query Options added in advanced mode", "", "", True, False).Value = String.Empty
            ' These are the same four properties that PerformUpgrade's last two blocks add to
            ' older packages.
            SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Use Advanced Query", "Use the advanced query in the UI", "", "", True, False).Value = False

            'add output
            ComponentMetaData.OutputCollection.New()
            ' There is exactly one output. Validate rejects any other count, and the rest of the
            ' class always indexes OutputCollection(0).
            ComponentMetaData.OutputCollection(0).Name = "SharepointOutput"

            ' ReinitializeMetaData creates the external metadata columns; while there are none,
            ' Validate returns VS_NEEDSNEWMETADATA.
            ComponentMetaData.OutputCollection(0).ExternalMetadataColumnCollection.IsUsed = True
            'We ask for validation
            ComponentMetaData.ValidateExternalMetadata = True
        End Sub

        ''' <summary>
        ''' Existing columns are found by field name, or else by a display name not used by another
        ''' field, and get their Description and field-type properties refreshed. Fields with no
        ''' such column are added. Columns that match no field are then removed.
        ''' </summary>
        Public Overrides Sub ReinitializeMetaData()
            MyBase.ReinitializeMetaData()
            ' Needs an acquired connection and InputList. The field XML elements come back as the
            ' dictionary's values.
            Dim columnNameToXmlElementMap As Dictionary(Of String, XmlElement) = GetListAndViewFields()
            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)

            'Detect fields updates
            'Loop through the column collection
            'For each element we check if the column exist in output index
            'then if we haven't find, or if displayname different, we add it just like Flatfile
            For Each nameToXmlElementKvp As KeyValuePair(Of String, XmlElement) In columnNameToXmlElementMap
                Dim displayName As String = nameToXmlElementKvp.Value.Attributes("DisplayName").Value
                Dim outputColumn As IDTSOutputColumn100 = Nothing
                Try
                    ' When no column matches, outputColumn stays Nothing, so the field is
                    ' treated as new.
                    outputColumn = FindOutputColumnForField(columnNameToXmlElementMap, nameToXmlElementKvp.Value)
                Catch
                End Try

                Dim externalMetadataColumn As IDTSExternalMetadataColumn100 = Nothing
                Try
                    If outputColumn IsNot Nothing Then
                        ' Keeps Description equal to the current internal name, which lets a
                        ' column matched only by display name survive the removal pass below.
                        outputColumn.Description = nameToXmlElementKvp.Value.Attributes("Name").Value

                        'next add metadata field for the FieldType
                        Dim xmlcolumn As XmlElement = nameToXmlElementKvp.Value
                        ' The field-type properties are refreshed on the column's bound metadata
                        ' column, looked up by ExternalMetadataColumnID.
                        externalMetadataColumn = ComponentMetaData.OutputCollection(0).ExternalMetadataColumnCollection.FindObjectByID(outputColumn.ExternalMetadataColumnID)

                        ' Value is also assigned after the call, so the returned property ends up
                        ' holding the current type.
                        SharedMethods.CreateCustomPropertyInCollection(externalMetadataColumn.CustomPropertyCollection, "FieldType", "Sharepoint field type", xmlcolumn.GetAttribute("Type").ToUpper(), "", True, False).Value = xmlcolumn.GetAttribute("Type").ToUpper()
                        If xmlcolumn.GetAttribute("Type").ToUpper() = "CHOICE" Then
                            If Not String.IsNullOrEmpty(xmlcolumn.InnerXml) Then
                                SharedMethods.CreateCustomPropertyInCollection(externalMetadataColumn.CustomPropertyCollection, "Choices", "Choices for column", xmlcolumn.InnerXml, "", True, False).Value = xmlcolumn.InnerXml
                            End If
                        End If
                    End If
                Catch
                End Try

                ' Fields with no matching column get new metadata and output columns, subject to
                ' the hidden-field rule in AddOutputColumn. A column whose refresh failed above is
                ' not added again, because outputColumn is already set.
                If outputColumn Is Nothing Then
                    AddOutputColumn(nameToXmlElementKvp.Value)
                End If


            Next

            'Detect fields deletions
            'Loop through output field
            'Look if it's in the dictionary
            'if not then remove it
            Dim columnsToRemove As List(Of Integer) = New List(Of Integer)
            ' A column is kept only when its Description equals the field's Name attribute and its
            ' Name equals the field's DisplayName or Name attribute. Here displayName holds Name and
            ' columnName holds DisplayName.
            For Each outputColumn As IDTSOutputColumn100 In output.OutputColumnCollection
                Dim foundFlag As Boolean = False
                For Each nameToXmlElementKvp As KeyValuePair(Of String, XmlElement) In columnNameToXmlElementMap

                    Dim displayName As String = nameToXmlElementKvp.Value.Attributes("Name").Value
                    Dim columnName As String = nameToXmlElementKvp.Value.Attributes("DisplayName").Value
                    If outputColumn.Description = displayName Then
                        If outputColumn.Name = columnName OrElse outputColumn.Name = displayName Then
                            foundFlag = True
                        End If
                    End If

                Next
                If Not foundFlag Then
                    columnsToRemove.Add(outputColumn.ID)
                End If
            Next
            ' IDs are collected first and removed afterwards, so the collection isn't changed
            ' while it is being enumerated. The metadata column goes first because its ID is read
            ' from the output column that is removed next.
            For Each columnId As Integer In columnsToRemove
                output.ExternalMetadataColumnCollection.RemoveObjectByID(output.OutputColumnCollection.GetObjectByID(columnId).ExternalMetadataColumnID)
                output.OutputColumnCollection.RemoveObjectByID(columnId)
            Next

            ' ExclusionGroup 0 and SynchronousInputID 0 keep the output asynchronous, as a
            ' source's output must be.
            output.ExclusionGroup = 0
            output.SynchronousInputID = 0
        End Sub

        ''' <summary>
        ''' The first choice is a column whose Description is the field's internal name and whose
        ''' Name is its display name or internal name; it is returned at once. Otherwise the first
        ''' column named with the display name, whose Description matches no field in the list, is
        ''' returned. Example: a field whose internal name changed from "Cost" to "Cost0" while its
        ''' display name stayed "Cost" reuses the old column. Nothing means the field is new.
        ''' </summary>
        Private Function FindOutputColumnForField(ByVal fields As Dictionary(Of String, XmlElement), ByVal xmlcolumn As XmlElement) As IDTSOutputColumn100
            Dim fieldName As String = xmlcolumn.Attributes("Name").Value
            Dim displayName As String = xmlcolumn.Attributes("DisplayName").Value
            Dim byDisplayName As IDTSOutputColumn100 = Nothing
            For Each col As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                If col.Description = fieldName AndAlso (col.Name = displayName OrElse col.Name = fieldName) Then
                    Return col
                End If
                If byDisplayName Is Nothing AndAlso col.Name = displayName AndAlso Not fields.Values.Any(Function(f) f.Attributes("Name").Value = col.Description) Then
                    byDisplayName = col
                End If
            Next
            Return byDisplayName
        End Function

        ''' <summary>
        ''' A second call finds Nothing and does nothing.
        ''' </summary>
        Public Overrides Sub ReleaseConnections()

            If _connection1 IsNot Nothing Then
                _connection1.Close()
                _connection1 = Nothing
            End If
        End Sub


        Public Overrides Sub SetOutputColumnDataTypeProperties(ByVal outputID As Integer, ByVal outputColumnID As Integer, ByVal dataType As DataType, ByVal length As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal codePage As Integer)
            ' The requested type is applied without checks. PrimeOutput picks its conversion from
            ' column.DataType, so the chosen type decides how each value is parsed, and text that
            ' can't be parsed raises a column error.
            ComponentMetaData.OutputCollection.GetObjectByID(outputID).OutputColumnCollection.GetObjectByID(outputColumnID).SetDataTypeProperties(dataType, length, precision, scale, codePage)
        End Sub


        Public Overrides Function Validate() As DTSValidationStatus
            'make sure the licence key applies
            Licensing.CheckLicense("IsSharepointSourceEnabled")

            ' Base validation runs after the license check, and a broken base result is returned
            ' at once.
            Dim status As DTSValidationStatus = MyBase.Validate()
            If status = DTSValidationStatus.VS_ISBROKEN Then
                Return status
            End If


            ' A source must have no inputs and exactly one output.
            If ComponentMetaData.InputCollection.Count <> 0 Then
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            If ComponentMetaData.OutputCollection.Count <> 1 Then
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            If Not ComponentMetaData.UsesDispositions Then
                Dim cancel As Boolean

                ErrorSupport.FireError(-1073450961, cancel)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            ' When external metadata validation is off, the list, batch size and attachment checks
            ' below are skipped.
            If Not ComponentMetaData.ValidateExternalMetadata Then
                Return status
            End If

            ' A missing list returns at once. The later checks set status and continue, so several
            ' errors can be reported in one pass.
            If String.IsNullOrEmpty(Me.InputList) Then
                Dim cancel As Boolean
                ErrorSupport.FireErrorWithArgs(-1073548540, cancel, "List not specified")
                Return DTSValidationStatus.VS_ISCORRUPT
            End If
            If Me.BatchSize <= 0 OrElse Me.BatchSize > 5000 Then
                Dim cancel As Boolean
                ErrorSupport.FireErrorWithArgs(-1071636447, cancel, "BatchSize not specified or greater than 5000")
                status = DTSValidationStatus.VS_ISCORRUPT
            End If

            ' This is returned even when BatchSize was flagged, so the corrupt status from that
            ' check is replaced here.
            If ComponentMetaData.OutputCollection(0).ExternalMetadataColumnCollection.Count = 0 Then
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If


            'begin version 6
            If Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("Download Attachments").Value) Then
                ' Checked only when attachments are enabled: a directory must be set and must
                ' exist, and a bound output column named "ID" must be present, which is what
                ' PreExecute and PrimeOutput rely on.
                Dim attachmentDirectory As String = ComponentMetaData.CustomPropertyCollection("Download Attachments Directory").Value.ToString()

                If String.IsNullOrEmpty(attachmentDirectory) Then
                    Dim cancel As Boolean
                    ErrorSupport.FireErrorWithArgs(-1073548540, cancel, "Download Attachments is enabled but the Download Attachments Directory is not specified.")
                    status = DTSValidationStatus.VS_ISCORRUPT
                ElseIf Not Directory.Exists(attachmentDirectory) Then
                    Dim cancel As Boolean
                    ErrorSupport.FireErrorWithArgs(-1073548540, cancel, "Could not find directory " & attachmentDirectory & " that is specified in the Download Attachments Directory property.")
                    status = DTSValidationStatus.VS_ISCORRUPT
                End If

                If GetOutputColumnIndex("ID") = -1 Then
                    Dim cancel As Boolean
                    ErrorSupport.FireErrorWithArgs(-1073548540, cancel, "Could not find the ID column needed to download the attachment files. Ensure that the ID column is specified as a column included in the output.")
                    status = DTSValidationStatus.VS_ISCORRUPT
                End If
            End If
            'end version 6

            Return status
        End Function
#End Region
#Region "Properties"
        ''' <summary>
        ''' Each of these properties reads its custom property on every access, with no caching, so
        ''' values used inside loops, such as RemoveIDsFromResults in PrimeOutput, are looked up
        ''' again for each use.
        ''' </summary>
        Friend ReadOnly Property BatchSize() As Integer
            Get
                Return Convert.ToInt32(ComponentMetaData.CustomPropertyCollection("BatchSize").Value)
            End Get
        End Property
        Friend ReadOnly Property InputQuery() As String
            Get
                Return ComponentMetaData.CustomPropertyCollection("InputQuery").Value.ToString()
            End Get
        End Property
        ''' <summary>
        ''' Returns the live connection, which is Nothing before AcquireConnections and after
        ''' ReleaseConnections.
        ''' </summary>
        Friend ReadOnly Property ConnectionManager() As SharePointConnection
            Get
                Return _connection1
            End Get
        End Property
        Friend ReadOnly Property IncludeFolders() As Boolean
            Get
                Return Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection(Constants.IncludeFolders).Value)
            End Get
        End Property
        Friend ReadOnly Property IncludeHidden() As Boolean
            Get
                Return Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection(Constants.IncludeHidden).Value)
            End Get
        End Property
        Friend ReadOnly Property RemoveIDsFromResults() As Boolean
            Get
                Return Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("RemoveIDsFromResults").Value)
            End Get
        End Property
        Friend ReadOnly Property IsRecursive() As Boolean
            Get
                Return Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("IsRecursive").Value)
            End Get
        End Property
        Friend ReadOnly Property InputList() As String
            Get
                Return ComponentMetaData.CustomPropertyCollection("InputList").Value.ToString()
            End Get
        End Property
        Friend ReadOnly Property InputView() As String
            Get
                Return ComponentMetaData.CustomPropertyCollection("InputView").Value.ToString()
            End Get
        End Property
        ''' <summary>
        ''' Exposes the stored view ID, while the view lookups in this class go through InputView.
        ''' </summary>
        Friend ReadOnly Property InputViewID() As String
            Get
                Return ComponentMetaData.CustomPropertyCollection("InputViewID").Value.ToString()
            End Get
        End Property
        'added for the advanced tab of the ui
        Friend ReadOnly Property ExtraQueryOptions() As String
            Get
                ' CreateQueryOptions inserts this verbatim into QueryOptions after variable
                ' substitution.
                Return ComponentMetaData.CustomPropertyCollection("Extra Query Options").Value.ToString()
            End Get
        End Property
#End Region
    End Class
End Namespace
