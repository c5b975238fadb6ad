' Implements an SSIS pipeline source that reads items from a SharePoint list, optionally through a
' named view and a CAML query, and emits them as rows on one output. At design time
' ProvideComponentProperties creates the custom properties, connection slot and output.
' ReinitializeMetaData builds external and output columns from the list's field XML, and
' PerformUpgrade adds properties missing from packages saved at lower versions. At run time
' AcquireConnections must set the shared connection first. PreExecute then caches the attachment
' settings and the ID column position, and PrimeOutput pages through the list data, converting
' each attribute into the buffer and optionally downloading attachments. Output columns carry the
' SharePoint display name as Name and the internal field name as Description, and the run-time
' code matches on Description.
Imports System.Xml
Imports System.Globalization
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.TaskFactory.Sharepoint
Imports System.Text.RegularExpressions


Namespace SharepointSource

    ''' <summary>
    ''' CurrentVersion is read back by PerformUpgrade as the target version, so raising it needs a
    ''' matching upgrade step there for packages saved earlier. The SourceAdapter type fits the
    ''' overrides below that refuse any input.
    ''' </summary>
    <DtsPipelineComponent(DisplayName:="TF Sharepoint Source",
                          CurrentVersion:=7,
                          Description:="Retrieves data from sharepoint lists and views",
                          IconResource:="ZENMEFEN.TaskFactory.sharepoint_source.ico",
                          UITypeName:="ZENMEFEN.TaskFactory.SharepointSource.UI.SharepointSourceUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
                          ComponentType:=ComponentType.SourceAdapter,
                          LocalizationType:=GetType(SharePointSource))> _
    <System.Runtime.InteropServices.ComVisible(False)> _
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
    Public Class SharePointSource
        Inherits BasePipelineComponent

#Region "Class Members"

        'SharePoint connection
        Private _mConnection As SharePointConnection

        ' Other temp variables
        Private _downloadAttachments As Boolean = False
        ''' <summary>
        ''' Root folder for attachment downloads; each item's files go into a subfolder named after
        ''' its ID value. Filled in PreExecute.
        ''' </summary>
        Private _downloadDirectory As String = String.Empty
        ''' <summary>
        ''' Position of the output column named ID in the output column collection, which
        ''' PrimeOutput also uses as the buffer index. The value -1 means there is no such column,
        ''' so the comparison in PrimeOutput never matches and no item ID or attachment list is
        ''' captured.
        ''' </summary>
        Private _idColumnIndex As Integer = -1

#End Region

#Region "Properties"

        '' Property BatchSize, the number of records retrieved during a single call to the sharepoint server
        Friend ReadOnly Property BatchSize() As Integer
            Get
                ' Used unchanged as the RowLimit of each GetListData call, so it is the page size
                ' of the paging loop in PrimeOutput. Validate accepts only 1 to 5000.
                Return Convert.ToInt32(Me.ComponentMetaData.CustomPropertyCollection("BatchSize").Value)
            End Get
        End Property

        '' Query
        Friend ReadOnly Property Query() As String
            Get
                ' Raw CAML query text; GetQuery substitutes package variables into it before
                ' parsing, and an empty result becomes a bare Query element.
                Return Me.ComponentMetaData.CustomPropertyCollection("InputQuery").Value.ToString()
            End Get
        End Property

        '' Connection
        Friend ReadOnly Property Connection() As SharePointConnection
            Get
                ' Set only by AcquireConnections and cleared by ReleaseConnections, so it is
                ' Nothing outside that window.
                Return _mConnection
            End Get
        End Property


        Friend ReadOnly Property IncludeFolders() As Boolean
            Get
                ' Only filters rows: when False, PrimeOutput drops any returned row whose
                ' ows_ContentType attribute equals Folder. Unlike IsRecursive, it does not change
                ' the request.
                Return Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection(Constants.IncludeFolders).Value)
            End Get
        End Property


        Friend ReadOnly Property IncludeHidden() As Boolean
            Get
                ' Read both when building columns in CreateField and when requesting list fields
                ' in GetListFields, so hidden fields are skipped in both places unless this is
                ' True.
                Return Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection(Constants.IncludeHidden).Value)
            End Get
        End Property

        '' Property RemoveIDs (delete "123;#" from the data returned from sharepoint)
        Friend ReadOnly Property RemoveIDsFromResults() As Boolean
            Get
                ' Applies only to columns whose data type falls to the Case Else branch in
                ' PrimeOutput; integer, real, boolean, decimal, GUID, timestamp and text blob
                ' columns are converted without stripping.
                Return Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection("RemoveIDsFromResults").Value)
            End Get
        End Property

        '' Should we pick up subfolders from lists
        Friend ReadOnly Property IsRecursive() As Boolean
            Get
                ' When True, GetQueryOptions sets Scope to Recursive on ViewAttributes so the
                ' request covers subfolders; when False the Scope attribute is empty.
                Return Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection("IsRecursive").Value)
            End Get
        End Property

        '' List
        Friend ReadOnly Property List() As String
            Get
                ' Name of the list passed to every connection call; Validate reports the component
                ' as broken when it is empty, and GetListFields raises an error.
                Return Me.ComponentMetaData.CustomPropertyCollection("InputList").Value.ToString()
            End Get
        End Property

        '' View
        Friend ReadOnly Property View() As String
            Get
                ' A view name, not an ID; GetViewID resolves it to an ID through the connection's
                ' list of views each time one is needed.
                Return Me.ComponentMetaData.CustomPropertyCollection("InputView").Value.ToString()
            End Get
        End Property

        '' View
        Friend ReadOnly Property ViewID() As String
            Get
                ' Reads the InputViewID property, which PerformUpgrade fills from GetViewID for
                ' packages upgraded from version 2 or below.
                Return Me.ComponentMetaData.CustomPropertyCollection("InputViewID").Value.ToString()
            End Get
        End Property

        '' Extra Query Options
        Friend ReadOnly Property ExtraQueryOptions() As String
            Get
                ' Raw XML fragment that GetQueryOptions appends inside QueryOptions after variable
                ' substitution; it must be well-formed in that position or parsing of the options
                ' fails.
                Return Me.ComponentMetaData.CustomPropertyCollection("Extra Query Options").Value.ToString()
            End Get
        End Property

#End Region

#Region "Destinations"

        '' PreExecute
        Public Overrides Sub PreExecute()

            MyBase.PreExecute()

            ' Get variable values from the UI settings
            _downloadAttachments = Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection("Download Attachments").Value)
            ' Cached once per execution so PrimeOutput and DownloadAttachments do not reread
            ' custom properties for each row. PrimeOutput compares against the ID column position
            ' found next to capture each row's item ID.
            _downloadDirectory = Me.ComponentMetaData.CustomPropertyCollection("Download Attachments Directory").Value.ToString()

            ' Get the buffer index for the Id Column that will be used to retrieve the attachments
            _idColumnIndex = GetColumnIndex("ID")

        End Sub

        '' Do upgrade on package upgrade
        Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)

            ' The target version comes from the CurrentVersion of this class's
            ' DtsPipelineComponent attribute. The stored metadata is stamped with that value at
            ' the end even when no step ran.
            Dim currentVersion As Integer = CType(System.Attribute.GetCustomAttribute(Me.[GetType](), GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute).CurrentVersion

            ' The steps are cumulative, not exclusive: each block runs when the stored version is
            ' at or below its threshold. A package saved at version 4 runs the blocks for 4, 5 and
            ' 6 in order and is then stamped 7; a version 1 package runs all six.
            If (Me.ComponentMetaData.Version < currentVersion) Then

                If (Me.ComponentMetaData.Version <= 1) Then

                    'add custom property
                    SharedMethods.CreateCustomProperty(Me.ComponentMetaData, _
                                                       Constants.IncludeHidden, _
                                                       "Include Hidden Column from Sharepoint List", _
                                                       False, _
                                                       "", _
                                                       True)

                End If


                If (Me.ComponentMetaData.Version <= 2) Then

                    Dim viewIDProp As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, _
                                                                                                             "InputViewID", _
                                                                                                             "ID of the view", _
                                                                                                             "", _
                                                                                                             "", _
                                                                                                             True, _
                                                                                                             False)

                    ' The view ID is looked up only if a connection is already held and a view
                    ' name is set; otherwise the new property stays empty. Any lookup failure,
                    ' including a view name that no longer exists, is swallowed so the upgrade
                    ' still completes.
                    Try
                        If Me._mConnection IsNot Nothing AndAlso String.IsNullOrEmpty(Me.View) = False Then
                            viewIDProp.Value = GetViewID()
                        End If
                    Catch
                    End Try

                End If

                If (Me.ComponentMetaData.Version <= 3) Then

                    Dim remIdsProp As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, _
                                                               "RemoveIDsFromResults", _
                                                               "Remove ID's (123;#) from column data that include the ID in the resultset", _
                                                               "", _
                                                               "", _
                                                               True, _
                                                               False)

                    ' Default False keeps values passed through with their ID prefixes intact, as
                    ' before the property existed.
                    remIdsProp.Value = False

                End If

                ' Swaps Name and Description on each external and output column so that afterwards
                ' Name holds the former Description and Description the former Name, the layout
                ' CreateField produces. Example: Name OrderDate with Description Order Date
                ' becomes Name Order Date with Description OrderDate.
                If (Me.ComponentMetaData.Version <= 4) Then

                    ' We need to check and update all Ouput Column description values that differ
                    ' from the column name (problem with column names with spaces)
                    For Each extColumn As IDTSExternalMetadataColumn100 In Me.ComponentMetaData.OutputCollection(0).ExternalMetadataColumnCollection

                        Dim name As String = extColumn.Name
                        Dim description As String = extColumn.Description

                        ' We will set the name back to the description because it
                        ' fixes column names that have a space in them.
                        ' This is a compatible change

                        If (DoesNameExistInExternalCollection(Me.ComponentMetaData.OutputCollection(0).ExternalMetadataColumnCollection, description, extColumn.ID) = False) Then
                            ' The column's own ID is excluded from the check, so a column whose
                            ' name already equals its description does not count as its own
                            ' duplicate.
                            extColumn.Name = description
                        Else
                            ' If another column already uses the description as its name, the old
                            ' name is kept, so Name and Description end up equal for that column.
                            extColumn.Name = name
                        End If
                        ' Description is overwritten in every case with the old name, so the
                        ' internal name survives even when the rename was skipped.
                        extColumn.Description = name
                    Next

                    ' Now do it for the output columns
                    For Each outputColumn As IDTSOutputColumn100 In Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection

                        Dim name As String = outputColumn.Name
                        Dim description As String = outputColumn.Description

                        ' We will set the name back to the description if it fixes column names that have a space in them.
                        ' This is a compatible change.
                        If (String.IsNullOrEmpty(description) = False) Then
                            ' Output columns are checked by LineageID rather than ID; a column
                            ' with an empty description keeps its name and only has its
                            ' description replaced below.
                            If (DoesNameExistInOutputCollection(Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection, description, outputColumn.LineageID) = False) Then
                                outputColumn.Name = description
                            Else
                                outputColumn.Name = name
                            End If
                        End If

                        outputColumn.Description = name

                    Next
                End If

                ' Attachment downloading defaults to off with an empty directory, which Validate
                ' accepts because it checks the directory only when downloading is enabled.
                If (Me.ComponentMetaData.Version <= 5) Then

                    ' Add download attachment properties
                    Dim downloadAttachmentsProp As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, _
                                                                "Download Attachments", _
                                                                "Download Attachments with source data", _
                                                                "", _
                                                                "", _
                                                                True, _
                                                                False)

                    downloadAttachmentsProp.Value = False


                    Dim attachmentsDirProp As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, _
                                                                "Download Attachments Directory", _
                                                                "Which directory will store the attachments", _
                                                                "", _
                                                                "", _
                                                                True, _
                                                                False)

                    attachmentsDirProp.Value = String.Empty

                End If

                ' Both new properties default to empty or False, so GetQueryOptions appends
                ' nothing extra for upgraded packages.
                If (Me.ComponentMetaData.Version <= 6) Then

                    ' Add query option properties
                    Dim queryOptionsProp As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, _
                                                                "Extra Query Options", _
                                                                "Custom Query Options added in advanced mode", _
                                                                "", _
                                                                "", _
                                                                True, _
                                                                False)

                    queryOptionsProp.Value = String.Empty


                    Dim advancedQueryProp As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, _
                                                                "Use Advanced Query", _
                                                                "Use the advanced query in the UI", _
                                                                "", _
                                                                "", _
                                                                True, _
                                                                False)

                    advancedQueryProp.Value = False

                End If

            End If

            ' Save new version of the component
            Me.ComponentMetaData.Version = currentVersion

        End Sub

        Private Function DoesNameExistInExternalCollection(collection As IDTSExternalMetadataColumnCollection100, _
                                                           columnName As String, id As Integer) As Boolean
            ' Looks for another column with the same name, ignoring the one with the given ID, so
            ' a freshly created column or one being renamed is not taken as its own duplicate.
            Dim countOfColumns = From x As IDTSExternalMetadataColumn100 In collection
                                 Where x.Name = columnName AndAlso x.ID <> id
                                 Select x
            Return countOfColumns.Any()
        End Function

        Private Function DoesNameExistInOutputCollection(collection As IDTSOutputColumnCollection100, _
                                                         columnName As String, id As Integer) As Boolean
            ' Same check for output columns, keyed by LineageID because CreateField and
            ' PerformUpgrade pass the column's lineage ID.
            Dim countOfColumns = From x As IDTSOutputColumn100 In collection
                                 Where x.Name = columnName AndAlso x.LineageID <> id
                                 Select x
            Return countOfColumns.Any()
        End Function

        Private Sub CreateField(ByVal field As XmlElement)

            ' Hidden fields are skipped unless IncludeHidden is set, and a field without a Hidden
            ' attribute is always kept. Convert.ToBoolean accepts TRUE or True as well as true.
            If (Me.IncludeHidden = False AndAlso field.HasAttribute("Hidden") AndAlso Convert.ToBoolean(field.Attributes("Hidden").Value)) Then
                Return
            End If

            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)

            Dim strName As String = field.Attributes("Name").Value
            Dim strDisplayName As String = field.Attributes("DisplayName").Value

            Dim dt As DataType = DataType.DT_EMPTY
            Dim len As Integer = 0, prec As Integer = 0, scale As Integer = 0, codePage As Integer = 0

            ' The field definition is mapped to an SSIS type, length, precision, scale and code
            ' page through ByRef arguments; the same values go to both the external and the output
            ' column so the two agree.
            SharePointConnection.GetDtsTypeFromField(field, dt, len, prec, scale, codePage)

            ' The external column is added to the collection before its name is chosen, which is
            ' why the duplicate check excludes its own ID.
            Dim externalColumn As IDTSExternalMetadataColumn100 = output.ExternalMetadataColumnCollection.[New]()

            'First see if a field with that name already exists in the collection
            If (DoesNameExistInExternalCollection(output.ExternalMetadataColumnCollection, strDisplayName, externalColumn.ID) = False) Then
                ' The display name is preferred; if another external column already has it, the
                ' internal name is used instead. Example: two fields both displayed as Status,
                ' with internal names Status and Status0, become columns Status and Status0.
                externalColumn.Name = strDisplayName
            Else
                externalColumn.Name = strName
            End If
            ' Description always holds the internal field name. GetViewFields sends it as the
            ' FieldRef name and GetColumnIdx keys the run-time lookup on it, so changing this
            ' breaks data mapping.
            externalColumn.Description = strName
            externalColumn.DataType = dt
            externalColumn.Length = len
            externalColumn.Precision = prec
            externalColumn.Scale = scale
            externalColumn.CodePage = codePage

            ' Create a custom property to store the original field type
            SharedMethods.CreateCustomPropertyInCollection(externalColumn.CustomPropertyCollection, _
                                                           "FieldType", _
                                                           "Sharepoint field type", _
                                                           field.GetAttribute("Type").ToUpper, _
                                                           "", _
                                                           True, _
                                                           False)

            ' We need to add the column choices as they are required when importing data
            If (field.GetAttribute("Type").ToUpper = "CHOICE" AndAlso (String.IsNullOrEmpty(field.InnerXml) = False)) Then

                ' Choice values are stored only for CHOICE fields that have child XML, kept as the
                ' raw inner XML of the field element; the type test is upper-cased, so Choice also
                ' matches.
                SharedMethods.CreateCustomPropertyInCollection(externalColumn.CustomPropertyCollection, _
                                                           "Choices", _
                                                           "Choices for column", _
                                                           field.InnerXml, _
                                                           "", _
                                                           True, _
                                                           False)

            End If

            Dim newColumn As IDTSOutputColumn100 = output.OutputColumnCollection.[New]()

            'First see if a field with that name already exists in the collection
            If (DoesNameExistInOutputCollection(output.OutputColumnCollection, strDisplayName, newColumn.LineageID) = False) Then
                ' Output column naming mirrors the external column but is checked only against
                ' output names, so the two names can differ if just one collection already holds
                ' the display name.
                newColumn.Name = strDisplayName
            Else
                newColumn.Name = strName
            End If
            newColumn.Description = strName
            newColumn.SetDataTypeProperties(dt, len, prec, scale, codePage)
            ' Links the output column to its external column. GetViewFields, GetColumnIdx and
            ' GetColumnIndex all rely on this ID, and the latter two skip columns where it is 0.
            newColumn.ExternalMetadataColumnID = externalColumn.ID

            ' Conversion and truncation failures fail the component by default; PrimeOutput
            ' rethrows a conversion error only while the column still has this disposition.
            newColumn.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
            newColumn.TruncationRowDisposition = DTSRowDisposition.RD_FailComponent
            newColumn.ErrorOrTruncationOperation = "SharePoint"

        End Sub


        '' Helper method to return the column index for a column
        Private Function GetColumnIndex(columnName As String) As Integer

            ' Get the buffer index for the column
            Dim outputColumns As IDTSOutputColumnCollection100 = Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection
            Dim length As Integer = outputColumns.Count

            For j As Integer = 0 To length - 1
                Dim col As IDTSOutputColumn100 = outputColumns(j)
                ' Matches on Name, the display name, among columns linked to external metadata
                ' only, and returns the first match's position, which PrimeOutput treats as the
                ' buffer index. Example: columns Title, ID and Created give 1 for ID.
                If ((col.ExternalMetadataColumnID <> 0) And (col.Name = columnName)) Then
                    Return j
                End If
            Next
            ' If we did not find the column return -1
            Return -1
        End Function


        '' Helper method to get the buffer index for every column we need to add data to
        Private Function GetColumnIdx() As Hashtable

            Dim columnIdx As New Hashtable()

            Dim outputColumns As IDTSOutputColumnCollection100 = Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection
            Dim length As Integer = outputColumns.Count

            For j As Integer = 0 To length - 1
                Dim col As IDTSOutputColumn100 = outputColumns(j)
                If (col.ExternalMetadataColumnID <> 0) Then
                    ' Maps each linked column's Description, the internal field name, to its
                    ' position. Hashtable.Add throws on a repeated description, which then reaches
                    ' PrimeOutput's outer error handler. Example: Title at 0 and Created at 2 give
                    ' Title to 0 and Created to 2.
                    columnIdx.Add(col.Description, j)
                End If
            Next

            Return columnIdx

        End Function

        Private Function GetQuery() As XmlElement

            Dim queryText As String = ReplaceVariablesInSql(Query, VariableDispenser, False)

            ' An empty query after substitution becomes a bare Query element, so the request
            ' always carries a parseable query.
            If String.IsNullOrEmpty(queryText) Then
                queryText = "<Query/>"
            End If

            Return GetXmlNode(queryText)

        End Function

        Private Function GetQueryOptions() As XmlElement

            ' Built with invariant formatting. Scope is Recursive or empty depending on
            ' IsRecursive, and the substituted extra options are placed verbatim after
            ' ViewAttributes. The Paging element starts with an empty position; PrimeOutput
            ' selects it by name and rewrites the attribute before each page request.
            Dim queryOptions As String = String.Format(System.Globalization.CultureInfo.InvariantCulture, _
                "<QueryOptions><IncludeMandatoryColumns>FALSE</IncludeMandatoryColumns>" & _
                "<IncludeAttachmentUrls>TRUE</IncludeAttachmentUrls>" & _
                "<Paging ListItemCollectionPositionNext=""""/>" & _
                "<ViewAttributes Scope=""{0}""></ViewAttributes>{1}</QueryOptions>", _
                IIf(IsRecursive, "Recursive", ""), _
                ReplaceVariablesInSql(ExtraQueryOptions, VariableDispenser, False))

            Return GetXmlNode(queryOptions)

        End Function

        Private Function GetViewFields() As XmlElement

            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
            Dim col As IDTSOutputColumnCollection100 = output.OutputColumnCollection
            Dim len As Integer = col.Count
            ' One FieldRef per output column, in collection order, named by the linked external
            ' column's Description. Example: columns Title and ID give a ViewFields element
            ' holding FieldRef entries named Title and ID. With no columns the array is empty and
            ' the ViewFields element has no children.
            Dim fields(len - 1) As String
            For i As Integer = 0 To len - 1

                Dim outputColumn As IDTSOutputColumn100 = col(i)
                Dim extColumn As IDTSExternalMetadataColumn100 = output.ExternalMetadataColumnCollection.GetObjectByID(outputColumn.ExternalMetadataColumnID)

                fields(i) = String.Format(System.Globalization.CultureInfo.InvariantCulture, "<FieldRef Name=""{0}""/>", extColumn.Description)

            Next
            Dim xml As String = String.Format(System.Globalization.CultureInfo.InvariantCulture, "<ViewFields>{0}</ViewFields>", String.Join("", fields))

            Return GetXmlNode(xml)

        End Function

        Private Function GetViewID() As String
            Dim foundViewId As String = String.Empty
            Dim viewName As String = Me.View

            If (String.IsNullOrEmpty(viewName) = False) Then
                ' The connection returns views keyed by ID with the view name as the value, so the
                ' search runs over values and the key is what is returned.
                Dim views As Dictionary(Of String, String) = Me._mConnection.GetListViews(Me.List)

                For Each kvp As KeyValuePair(Of String, String) In views
                    If (kvp.Value = viewName) Then
                        ' This is the view we want, since view Names are not unique, first match wins
                        foundViewId = kvp.Key
                        Exit For
                    End If
                Next

                ' A non-empty view name that matches nothing raises an error rather than querying
                ' without a view; with no view name the method returns an empty ID.
                If String.IsNullOrEmpty(foundViewId) Then
                    Throw New ApplicationException(String.Format(System.Globalization.CultureInfo.InvariantCulture, "View {0} not found", viewName))
                End If
            End If

            Return foundViewId
        End Function


        Private Function GetXmlNode(xml As String) As XmlElement
            Dim doc As New XmlDocument()
            ' With the resolver set to Nothing, LoadXml does not fetch any external DTD or entity
            ' the text refers to. Malformed text raises XmlException to the caller. Only the root
            ' element is returned; its owner document stays reachable through it.
            doc.XmlResolver = Nothing
            doc.LoadXml(xml)
            Return doc.DocumentElement
        End Function

        '' Acquire connections
        Public Overrides Sub AcquireConnections(transaction As Object)

            '' Get runtime connection manager
            _mConnection = Nothing

            ' The field was cleared just above so that, if any step below fails, the component
            ' holds no connection.
            Dim runtimeConnection As IDTSRuntimeConnection100
            Try
                ' The slot name must match the runtime connection created in
                ' ProvideComponentProperties; a missing slot fires an error naming it and aborts
                ' with the same code.
                runtimeConnection = Me.ComponentMetaData.RuntimeConnectionCollection().Item("SharePointTF")
            Catch ex As Exception
                Dim cancel As Boolean
                Me.ErrorSupport.FireErrorWithArgs(-1071611878, cancel, "SharePointTF")
                Throw New PipelineComponentHResultException(-1071611878)
            End Try

            '' Get connection manager
            Dim connMgr As IDTSConnectionManager100 = runtimeConnection.ConnectionManager
            ' A slot with no connection manager assigned is reported with the manager ID it refers
            ' to.
            If connMgr Is Nothing Then
                Dim cancel As Boolean
                Me.ErrorSupport.FireErrorWithArgs(-1071611877, cancel, runtimeConnection.ConnectionManagerID)
                Throw New PipelineComponentHResultException(-1071611877)
            End If

            'open the connection
            Try
                ' The connection manager must return a SharePointConnection. A different type
                ' fails the cast and, like a failure in Connect, is reported with the exception
                ' message before aborting.
                _mConnection = CType(connMgr.AcquireConnection(Nothing), SharePointConnection)
                _mConnection.Connect()
            Catch ex As Exception
                Dim cancel As Boolean
                Me.ErrorSupport.FireErrorWithArgs(-1073548540, cancel, ex.Message)
                Throw New PipelineComponentHResultException(-1071611876)
            End Try

        End Sub


        '' Delete Input
        Public Overrides Sub DeleteInput(ByVal inputID As Integer)
            ' Inputs and outputs are fixed: each insert and delete override fires an error and
            ' throws, so the component keeps no inputs and the single output that Validate
            ' requires.
            Dim cancel As Boolean
            Me.ErrorSupport.FireError(-1071611888, cancel)
            Throw New PipelineComponentHResultException(-1071611888)
        End Sub

        '' Delete output
        Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
            Dim cancel As Boolean
            Me.ErrorSupport.FireError(-1071611887, cancel)
            Throw New PipelineComponentHResultException(-1071611887)
        End Sub

        '' Delete output column
        Public Overrides Sub DeleteOutputColumn(ByVal outputID As Integer, ByVal outputColumnID As Integer)
            ' Output columns come only from list fields through ReinitializeMetaData, so direct
            ' removal is refused with the same code as deleting the output.
            Dim cancel As Boolean
            Me.ErrorSupport.FireError(-1071611887, cancel)
            Throw New PipelineComponentHResultException(-1071611887)
        End Sub

        '' Describe error errors so we can handle them in an error output
        Public Overrides Function DescribeRedirectedErrorCode(iErrorCode As Integer) As String

            Dim ErrorReason As String = Nothing
            ' Only this one error code gets a description, taken from the component's error table;
            ' every other code yields Nothing.
            If iErrorCode = -1071628257 Then
                ErrorReason = Me.ComponentMetaData.GetErrorDescription(iErrorCode)
            End If

            Return ErrorReason

        End Function

        ''Return list fields of the List stored in InputList
        Friend Function GetListFields() As Dictionary(Of String, XmlElement)

            If String.IsNullOrEmpty(List) = True Then
                Dim cancel As Boolean
                ' A missing list name is reported with the property name and the component's
                ' identification string before aborting.
                Me.ErrorSupport.FireErrorWithArgs(-1071607640, cancel, "InputList", Me.ComponentMetaData.IdentificationString)
                Throw New PipelineComponentHResultException(-1071607640)
            Else
                ' Needs a held connection. The view name is resolved first, so an unknown view
                ' name raises from GetViewID before any fields are requested.
                Return _mConnection.GetListAndViewFieldsInXml(List, GetViewID, IncludeHidden)
            End If
        End Function

        '' Insert Input
        Public Overrides Function InsertInput(insertPlacement As DTSInsertPlacement, inputID As Integer) As IDTSInput100

            Dim cancel As Boolean
            Me.ErrorSupport.FireError(-1071611890, cancel)
            Throw New PipelineComponentHResultException(-1071611890)

        End Function

        '' Insert Output
        Public Overrides Function InsertOutput(insertPlacement As DTSInsertPlacement, outputID As Integer) As IDTSOutput100

            Dim cancel As Boolean
            Me.ErrorSupport.FireError(-1071611889, cancel)
            Throw New PipelineComponentHResultException(-1071611889)

        End Function

        '' Insert output column at index
        Public Overrides Function InsertOutputColumnAt(outputID As Integer, outputColumnIndex As Integer, name As String, description As String) As IDTSOutputColumn100

            ' Columns cannot be inserted by hand; only CreateField creates them, during
            ' ReinitializeMetaData.
            Dim cancel As Boolean
            Me.ErrorSupport.FireError(-1071611879, cancel)
            Throw New PipelineComponentHResultException(-1071611879)

        End Function

        '' Prime output
        Public Overrides Sub PrimeOutput(outputs As Integer, outputIDs As Integer(), buffers As PipelineBuffer())

            ' The whole run sits in one Try: any unhandled failure fires the exception text and a
            ' component failure message and then aborts, in which case SetEndOfRowset is never
            ' called.
            Try

                'Get buffer 0
                Dim destBuffer As PipelineBuffer = buffers(0)

                'create hashtable containing indexs for each output column
                Dim columnIdx As Hashtable = GetColumnIdx()

                ' Get the collection of columns. We need the collection so we can
                ' access each column object and retrieve the Column index in the buffer
                Dim col As IDTSOutputColumnCollection100 = Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection
                ' Used to null every column of a new row before its attributes are applied.
                Dim lenColumns As Integer = col.Count

                'get the list
                Dim listName As String = List
                ' View ID, query, view fields and options are built once and reused for every
                ' page; only the paging position changes between requests.
                Dim listViewId As String = GetViewID()

                Dim querymanager As XmlElement = GetQuery()
                Dim viewFields As XmlElement = GetViewFields()
                Dim maxBatchSize As Integer = BatchSize

                ' The maximum number of results to return
                Dim rowLimit As String = maxBatchSize.ToString()

                'query options
                Dim queryOptions As XmlElement = GetQueryOptions()
                ' A reference into the options document, so setting its attribute below changes
                ' the options element sent with the next request.
                Dim queryPaging As XmlElement = CType(queryOptions.SelectSingleNode("Paging"), XmlElement)

                Dim includeSubFolders As Boolean = IncludeFolders
                Dim position As String = String.Empty


                Dim namespaces As XmlNamespaceManager = Nothing


                ' Numbers and dates below are parsed in the list service's invariant format,
                ' whatever the component's locale or the machine culture.
                Dim culture As CultureInfo = CultureInfo.InvariantCulture
                Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(culture.TextInfo.OEMCodePage)
                ' Paging loop: the first request sends an empty position, and each response's
                ' rs:data element may carry ListItemCollectionPositionNext, which becomes the next
                ' position. Example: with BatchSize 1000 and 2500 matching items there are three
                ' requests returning 1000, 1000 and 500 rows, the last without a next position.
                Do


                    queryPaging.SetAttribute("ListItemCollectionPositionNext", position)

                    Dim itemsNode As XmlNode = _mConnection.GetListData(listName, listViewId, querymanager, _
                                                                        viewFields, rowLimit, _
                                                                        queryOptions, String.Empty)


                    ' The namespace manager is built from the first response's name table and
                    ' reused for later pages.
                    If namespaces Is Nothing Then
                        namespaces = New XmlNamespaceManager(itemsNode.OwnerDocument.NameTable)
                        namespaces.AddNamespace("rs", "urn:schemas-microsoft-com:rowset")
                    End If

                    ' Find the rows element in the XML
                    Dim data As XmlElement = CType(itemsNode.SelectSingleNode("rs:data", namespaces), XmlElement)


                    ' Removes numeric ID prefixes anywhere in the text and an alphabetic prefix
                    ' only at the very start. Example: 12;#Smith becomes Smith, and 1;#A;#2;#B
                    ' becomes A;#B, because A;# is not at the start.
                    Dim re As New Regex("[0-9]+;#|^[a-zA-Z]+;#")

                    ' ChildNodes can include non-element nodes such as whitespace; only element
                    ' nodes produce rows.
                    For Each row As XmlNode In data.ChildNodes

                        ' It appars that the data set is returning empty <z:row/> elements, which we don't expect
                        If (TypeOf row Is XmlElement) Then

                            'Add a row to the pipeline
                            Dim el As XmlElement = CType(row, XmlElement)
                            Dim rowAttachmentUrls As List(Of String) = Nothing
                            Dim rowIdValue As String = String.Empty

                            ' Folder rows are emitted only when IncludeFolders is set, and the
                            ' test is for the exact content type value Folder.
                            If (includeSubFolders = True) OrElse (el.GetAttribute("ows_ContentType") <> "Folder") Then
                                rowAttachmentUrls = Nothing
                                rowIdValue = String.Empty
                                destBuffer.AddRow()

                                For i As Integer = 0 To lenColumns - 1
                                    ' Every column starts null, so a field the service leaves out
                                    ' of a row, or one whose conversion fails, stays null in the
                                    ' output.
                                    destBuffer.SetNull(i)
                                Next

                                'Loop through the list's attributes
                                For Each attr As XmlAttribute In el.Attributes

                                    ' Remove ows_ from the name of the attribute so we can compare the value to the list
                                    ' The UI adds Description as actual list field name (without ows_)
                                    Dim attrName As String = attr.Name.Substring(4)

                                    'get the index of the attribute
                                    Dim idx As Object = columnIdx(attrName)

                                    'make sure the index is valid
                                    If idx IsNot Nothing Then

                                        ' Attributes whose stripped name is not a known internal
                                        ' field name are skipped. Example: ows_Title is looked up
                                        ' as Title and lands at that column's position.
                                        Dim i As Integer = CInt(idx)

                                        'get the column object
                                        Dim currCol As IDTSOutputColumn100 = col(i)

                                        'get the data in string format
                                        Dim text As String = attr.InnerText

                                        Try
                                            ' The ID column is recognised by position; its text is
                                            ' kept as the row's item ID. When downloading is on,
                                            ' the attachment URLs for that item are fetched at
                                            ' once, one extra connection call per row.
                                            If ((_idColumnIndex = i) AndAlso String.IsNullOrEmpty(text) = False) Then
                                                rowIdValue = text

                                                If (_downloadAttachments = True) Then
                                                    rowAttachmentUrls = _mConnection.GetAttachmentCollection(listName, rowIdValue)
                                                End If
                                            End If

                                            'setup the datatype
                                            Select Case currCol.DataType
                                                Case DataType.DT_I4
                                                    ' Integers, reals and dates are parsed with the
                                                    ' invariant culture, so a value such as 1.5 parses
                                                    ' the same on any machine locale.
                                                    destBuffer.Item(i) = Convert.ToInt32(text, culture)
                                                    Exit Select
                                                Case DataType.DT_R4
                                                    destBuffer.Item(i) = Convert.ToSingle(text, culture)
                                                    Exit Select
                                                Case DataType.DT_R8
                                                    destBuffer.Item(i) = Convert.ToDouble(text, culture)
                                                    Exit Select
                                                Case DataType.DT_BOOL
                                                    ' Only the exact strings 1 and true give True; every
                                                    ' other text gives False rather than an error.
                                                    destBuffer.Item(i) = (text.Equals("1") OrElse text.Equals("true"))
                                                    Exit Select
                                                Case DataType.DT_DECIMAL
                                                    ' NumberStyles.Any allows sign, thousands
                                                    ' separators, currency symbol and exponent in
                                                    ' invariant format. Example: 1,234.50 parses as
                                                    ' 1234.50.
                                                    destBuffer.Item(i) = [Decimal].Parse(text, System.Globalization.NumberStyles.Any, culture)
                                                    Exit Select
                                                Case DataType.DT_GUID
                                                    ' Text that is not a valid GUID throws here and goes
                                                    ' to the conversion handler below.
                                                    destBuffer.Item(i) = New Guid(text)
                                                    Exit Select
                                                Case DataType.DT_DBTIMESTAMP
                                                    destBuffer.Item(i) = Convert.ToDateTime(text, culture)
                                                    Exit Select
                                                Case DataType.DT_NTEXT
                                                    ' Text blob columns receive the value as UTF-16
                                                    ' bytes through AddBlobData instead of a direct
                                                    ' assignment.
                                                    destBuffer.AddBlobData(i, System.Text.Encoding.Unicode.GetBytes(text.ToString()))
                                                    Exit Select
                                                Case Else
                                                    ' Every other data type receives the text as is, or
                                                    ' with ID prefixes stripped by the regex when
                                                    ' RemoveIDsFromResults is set.
                                                    If (RemoveIDsFromResults) Then
                                                        destBuffer.Item(i) = re.Replace(text, "")
                                                    Else
                                                        destBuffer.Item(i) = text
                                                    End If
                                                    Exit Select
                                            End Select

                                        Catch ex As Exception
                                            Dim cancel As Boolean = False
                                            ' A failed conversion is reported. Unless the column
                                            ' is set to fail the component, the row is still
                                            ' emitted, with this column left null from the SetNull
                                            ' pass.
                                            Me.ErrorSupport.FireErrorWithArgs(-1073548540, cancel, String.Format("Could not retrieve data for column {0}. Error is {1}", currCol.Name, ex.Message))
                                            ' Rethrowing hands the error to the outer handler,
                                            ' which aborts the whole output; any other disposition
                                            ' moves on to the next attribute.
                                            If currCol.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent Then
                                                Throw
                                            End If
                                        End Try
                                    End If
                                Next

                                ' Runs after all attributes so this row's ID and URL list are
                                ' known. If the row had no ID value, the list is Nothing and
                                ' nothing is downloaded.
                                If (_downloadAttachments = True) Then
                                    DownloadAttachments(rowAttachmentUrls, rowIdValue)
                                End If
                            End If
                        End If
                    Next

                    ' A missing or empty next position ends the loop after this page.
                    If data.HasAttribute("ListItemCollectionPositionNext") Then
                        position = data.Attributes("ListItemCollectionPositionNext").Value
                    Else
                        position = String.Empty
                    End If

                Loop Until String.IsNullOrEmpty(position)


                'set the end of rowset
                destBuffer.SetEndOfRowset()

            Catch ex As Exception
                ' Two errors are fired, the full exception text first and then a message
                ' identifying this component, before the HRESULT exception aborts execution.
                Dim cancel As Boolean
                Me.ErrorSupport.FireErrorWithArgs(-1073548540, cancel, ex.ToString())
                Me.ErrorSupport.FireErrorWithArgs(-1071607563, cancel, ComponentMetaData.IdentificationString)
                Throw New PipelineComponentHResultException(-1071607563)
            End Try
        End Sub

        'helper method for downloading attachments
        Private Sub DownloadAttachments(attachments As List(Of String), idColumnValue As String)

            ' A Nothing list, as left when downloading is off or no ID was captured for the row,
            ' does nothing.
            If attachments IsNot Nothing Then
                Try
                    ' Files for each item go to a folder named after its ID under the configured
                    ' directory. Example: directory D:\Files and ID 42 give D:\Files\42.
                    Dim downloadPath As String = IO.Path.Combine(_downloadDirectory, idColumnValue)

                    ' Checked after building the path but before creating the folder, so items
                    ' without attachments leave no empty folder.
                    If attachments.Count = 0 Then
                        Return
                    End If

                    If (IO.Directory.Exists(downloadPath) = False) Then
                        IO.Directory.CreateDirectory(downloadPath)
                    End If

                    For Each attachmentUrl As String In attachments
                        Try
                            ' Empty entries and one-character entries are skipped.
                            If String.IsNullOrEmpty(attachmentUrl) OrElse attachmentUrl.Length = 1 Then
                                Continue For
                            End If

                            ' Get the filename from the url
                            Dim attachmentFileName As String = attachmentUrl.Substring(attachmentUrl.LastIndexOf("/") + 1)
                            ' The file name is everything after the last slash. Example: a URL
                            ' ending in /Attachments/42/report.pdf is saved as report.pdf in the
                            ' item's folder.
                            Dim fullPath As String = IO.Path.Combine(downloadPath, attachmentFileName)

                            FireInformation(String.Format(System.Globalization.CultureInfo.InvariantCulture, "Downloading '{0}' to '{1}'", attachmentUrl, fullPath))
                            _mConnection.DownloadFile(fullPath, attachmentUrl)

                        Catch ex As Exception
                            ' A failed file is logged as information and the loop moves on, so one
                            ' bad attachment does not stop the others or the data flow.
                            FireInformation(String.Format(System.Globalization.CultureInfo.InvariantCulture, "Could not download '{0}'. Error was '{1}'.", attachmentUrl, ex.Message))
                        End Try
                    Next
                Catch ex As Exception
                    ' Failures outside the per-file loop, such as being unable to create the
                    ' folder, are also only logged; attachment problems do not fail the component.
                    FireInformation(String.Format(System.Globalization.CultureInfo.InvariantCulture, "An error occurred while processing the download files. Error was '{0}'.", ex.Message))
                End Try
            End If
        End Sub


        Private Sub FireInformation(message As String)
            Dim fire As Boolean = False
            ' Information events use code 0 and no help file; the fire-again flag is passed by
            ' reference and not checked afterwards.
            Me.ErrorSupport.FireInformation(0, message, String.Empty, 0, fire)
        End Sub

        '' Provide component properties
        Public Overrides Sub ProvideComponentProperties()

            ' Base setup runs first, then all inputs, outputs and custom properties are removed,
            ' so calling this again rebuilds the component from scratch.
            MyBase.ProvideComponentProperties()

            '' Reset the component
            RemoveAllInputsOutputsAndCustomProperties()
            ' Validate requires this and reports the component as corrupt, with an error, when
            ' dispositions are not used.
            Me.ComponentMetaData.UsesDispositions = True


            '' Create component properties
            '// Name and description
            Me.ComponentMetaData.Description = "TF Sharepoint Source"
            Me.ComponentMetaData.ContactInfo = "Sharepoint Source;" _
                & "Example Vendor, Inc; " _
                & "Task Factory (c) 2009 - 2016 Example Vendor, Inc; " _
                & "http://www.vendor.example;" _
                & "support@vendor.example"


            '' Set the version
            SetComponentVersion()

            ' The slot must be named SharePointTF because AcquireConnections looks it up by that
            ' exact name.
            Dim runtimeConnection As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.[New]()
            runtimeConnection.Name = "SharePointTF"
            runtimeConnection.Description = "Connection to sharepoint server"

            '' New property: componentObject
            Dim componentObject As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
            componentObject.Name = "ComponentObject"
            ' Stores a reference to this component instance in the metadata, marked so property
            ' browsers do not show it.
            componentObject.Value = Me
            componentObject.TypeConverter = "NOTBROWSABLE"
            componentObject.TypeConverter = "NOTBROWSABLE"

            '' New property: BatchSize
            Dim listRowCount As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
            listRowCount.Name = "BatchSize"
            ' The default page size stays within the 1 to 5000 range Validate enforces.
            listRowCount.Value = 1000
            listRowCount.Description = "The number of records retrieved during a single call to the sharepoint server"

            '' New property: list
            Dim listProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
            listProp.Name = "InputList"
            listProp.Value = ""
            listProp.Description = "The name of the list in sharepoint to retrieve data from"
            ' CPET_NOTIFY marks list, query and view as properties that can be set through
            ' property expressions.
            listProp.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            '' New property: Query
            Dim queryProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
            queryProp.Name = "InputQuery"
            queryProp.Value = ""
            queryProp.Description = "The CAML filter query used to restrict what data is retrieved from the server (optional)"
            queryProp.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY

            '' New property: View
            Dim viewProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
            viewProp.Name = "InputView"
            viewProp.Value = ""
            viewProp.Description = "The name of the view of the list used to retrieve data from the server (optional)"
            viewProp.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY


            '' New property: InputViewID
            Dim viewIdProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
            viewIdProp.Name = "InputViewID"
            viewIdProp.Value = ""
            viewIdProp.Description = "The id of the view of the list used to retrieve data from the server (optional)"


            '' New property: IsRecursive
            Dim isRecursiveProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
            isRecursiveProp.Name = "IsRecursive"
            isRecursiveProp.Value = False
            isRecursiveProp.Description = "Include data from subfolders"


            '' New property: IncludeFolders
            Dim includeFoldersProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
            ' IsRecursive and IncludeFolders are independent: one changes the request scope, the
            ' other filters folder rows out of the results.
            includeFoldersProp.Name = Constants.IncludeFolders
            includeFoldersProp.Value = False
            includeFoldersProp.Description = "Include subfolders from lists"


            '' New property: Filter Criteria (used in the UI)
            Dim filterCriteria As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
            filterCriteria.Name = "FilterCriteria"
            filterCriteria.Value = String.Empty
            filterCriteria.Description = "Filter criteria defined in the UI"


            '' New property: IncludeHidden - used in when adding/refreshing fields in the UI
            Dim includeHiddenProp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
            includeHiddenProp.Name = Constants.IncludeHidden
            includeHiddenProp.Value = False
            includeHiddenProp.Description = "Include hidden columns defined in Sharepoint"


            '' New property: RemoveIDsFromResults
            Dim removeIDs As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
            removeIDs.Name = "RemoveIDsFromResults"
            removeIDs.Value = False
            removeIDs.Description = "Remove ID's (123;#) from column data that include the ID in the resultset"

            ' Add download attachment properties
            Dim downloadAttachmentsProp As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, _
                                                                "Download Attachments", _
                                                                "Download Attachments with source data", _
                                                                "", _
                                                                "", _
                                                                True, _
                                                                False)

            ' These property names and defaults must stay identical to the ones PerformUpgrade
            ' adds, so new and upgraded packages end up with the same property set.
            downloadAttachmentsProp.Value = False


            Dim attachmentsDirProp As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, _
                                                                "Download Attachments Directory", _
                                                                "Which directory will store the attachments", _
                                                                "", _
                                                                "", _
                                                                True, _
                                                                False)

            attachmentsDirProp.Value = String.Empty

            ' Add query option properties
            Dim queryOptionsProp As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, _
                                                                "Extra Query Options", _
                                                                "Custom Query Options added in advanced mode", _
                                                                "", _
                                                                "", _
                                                                True, _
                                                                False)

            queryOptionsProp.Value = String.Empty


            Dim advancedQueryProp As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, _
                                                                "Use Advanced Query", _
                                                                "Use the advanced query in the UI", _
                                                                "", _
                                                                "", _
                                                                True, _
                                                                False)

            advancedQueryProp.Value = False


            '' Create output
            Me.ComponentMetaData.OutputCollection.[New]()
            ' Every other method reaches the output through index 0, so this single output
            ' receives all columns and rows.
            Me.ComponentMetaData.OutputCollection(0).Name = "SharepointOutput"

            ' External metadata is used and validated, so Validate goes on to check the list name,
            ' batch size and column set instead of returning early.
            Me.ComponentMetaData.OutputCollection(0).ExternalMetadataColumnCollection.IsUsed = True
            ComponentMetaData.ValidateExternalMetadata = True

        End Sub


        '' Reinitialize metadata
        Public Overrides Sub ReinitializeMetaData()

            ' Fields are requested with the current list, view and hidden-field setting, so a
            ' connection must already be held.
            MyBase.ReinitializeMetaData()
            Dim fields As Dictionary(Of String, XmlElement) = GetListFields()
            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)

            '' Fix up columns
            For Each c As KeyValuePair(Of String, XmlElement) In fields

                Dim name As String = c.Value.Attributes("DisplayName").Value
                Dim outCol As IDTSOutputColumn100 = Nothing

                Try
                    ' Lookup is by display name. The indexer throws when no column has that name;
                    ' the exception is caught and leaves outCol Nothing, so the field is created
                    ' below.
                    outCol = Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection(name)
                Catch ex As Exception
                    'Nothing to do here
                End Try

                Dim extColumn As IDTSExternalMetadataColumn100 = Nothing

                Try
                    If outCol IsNot Nothing Then
                        ' Existing columns are refreshed rather than recreated, keeping their
                        ' lineage IDs: Description gets the internal name again, and FieldType and
                        ' Choices are set from the current field definition.
                        outCol.Description = c.Value.Attributes("Name").Value
                        Dim field As XmlElement = c.Value

                        extColumn = Me.ComponentMetaData.OutputCollection(0).ExternalMetadataColumnCollection.FindObjectByID(outCol.ExternalMetadataColumnID)

                        ' Value is also assigned on the returned property, so the stored type
                        ' follows the current field definition.
                        SharedMethods.CreateCustomPropertyInCollection(extColumn.CustomPropertyCollection, _
                                                                       "FieldType", _
                                                                       "Sharepoint field type", _
                                                                       field.GetAttribute("Type").ToUpper, _
                                                                       "", _
                                                                       True, _
                                                                       False).Value = field.GetAttribute("Type").ToUpper

                        ' We need to add the column choices as they are required when importing data
                        If (field.GetAttribute("Type").ToUpper = "CHOICE" AndAlso (String.IsNullOrEmpty(field.InnerXml) = False)) Then

                            SharedMethods.CreateCustomPropertyInCollection(extColumn.CustomPropertyCollection, _
                                                                       "Choices", _
                                                                       "Choices for column", _
                                                                       field.InnerXml, _
                                                                       "", _
                                                                       True, _
                                                                       False).Value = field.InnerXml
                        End If

                    End If
                Catch ex As Exception
                    'Nothing to do here
                End Try


                ' Fields with no column of that display name get new external and output columns
                ' through CreateField, which also applies the hidden-field filter.
                If outCol Is Nothing Then
                    CreateField(c.Value)
                End If

            Next

            '' Remove Old Columns
            Dim idsToCheck As New List(Of Integer)

            ' Get the list of output columns whose IDs we need to check for removal
            For Each c As IDTSOutputColumn100 In output.OutputColumnCollection

                ' A column is kept only if some field matches both its Description, the internal
                ' name, and its Name, the display name. A column whose field was removed, or whose
                ' Name no longer equals the field's display name, is dropped.
                Dim exists As Boolean = False

                For Each f As KeyValuePair(Of String, XmlElement) In fields

                    Dim fieldName As String = f.Value.Attributes("Name").Value
                    Dim displayName As String = f.Value.Attributes("DisplayName").Value

                    If c.Description = fieldName AndAlso c.Name = displayName Then
                        exists = True
                    End If

                Next
                ' IDs are collected first and removed afterwards so the output column collection
                ' is not changed while it is being enumerated.
                If exists = False Then
                    idsToCheck.Add(c.ID)
                End If
            Next


            ' Now loop through each ID and remove it from the external metadata collection
            ' and the output column collection
            For Each id As Integer In idsToCheck
                ' The linked external column is removed before its output column, while the output
                ' column still exists to supply the external ID.
                output.ExternalMetadataColumnCollection.RemoveObjectByID(output.OutputColumnCollection.GetObjectByID(id).ExternalMetadataColumnID)
                output.OutputColumnCollection.RemoveObjectByID(id)
            Next

            ' Zero exclusion group and no synchronous input make the output asynchronous with no
            ' exclusion group, as a source needs.
            output.ExclusionGroup = 0
            output.SynchronousInputID = 0

        End Sub

        '' Release connections
        Public Overrides Sub ReleaseConnections()
            ' Guarded so it can run after a failed acquisition or a second time; clearing the
            ' field leaves later code with no connection.
            If _mConnection IsNot Nothing Then
                _mConnection.Close()
                _mConnection = Nothing
            End If
        End Sub

        '' Set output column data type properties
        Public Overrides Sub SetOutputColumnDataTypeProperties(outputID As Integer, outputColumnID As Integer, dataType As DataType, length As Integer, precision As Integer, scale As Integer, codePage As Integer)
            ' Applies whatever type the caller sets directly to the output column; the external
            ' column is left unchanged.
            Me.ComponentMetaData.OutputCollection().GetObjectByID(outputID).OutputColumnCollection().GetObjectByID(outputColumnID).SetDataTypeProperties(dataType, length, precision, scale, codePage)
        End Sub

        '' Validate
        Public Overrides Function Validate() As DTSValidationStatus

            ' The license check runs before any metadata check.
            Licensing.CheckLicense("IsSharepointSourceEnabled")

            Dim baseResult As DTSValidationStatus = MyBase.Validate()
            ' A corrupt base result is returned at once; any other base result is carried in
            ' baseResult and may be downgraded below.
            If baseResult = DTSValidationStatus.VS_ISCORRUPT Then
                Return baseResult
            End If

            'no inputs
            If Me.ComponentMetaData.InputCollection.Count <> 0 Then
                ' A source must have no inputs and exactly one output; anything else is corrupt,
                ' matching the refusals in the insert and delete overrides.
                Return DTSValidationStatus.VS_ISCORRUPT
            End If

            'one output
            If Me.ComponentMetaData.OutputCollection.Count <> 1 Then
                Return DTSValidationStatus.VS_ISCORRUPT
            End If

            'should use disposition
            If Me.ComponentMetaData.UsesDispositions = False Then
                Dim fCancel As Boolean
                Me.ErrorSupport.FireError(-1073450961, fCancel)
                Return DTSValidationStatus.VS_ISCORRUPT
            End If

            'if we don't need to validate external metatdata, we're done
            If Me.ComponentMetaData.ValidateExternalMetadata = False Then
                ' Skipping external metadata validation also skips the list, batch size, column
                ' and attachment checks below.
                Return baseResult
            End If

            If String.IsNullOrEmpty(List) = True Then
                Dim fCancel As Boolean
                Me.ErrorSupport.FireErrorWithArgs(-1073548540, fCancel, "List not specified")
                ' A missing list returns at once, since the checks below depend on it.
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            ' A batch size outside 1 to 5000 marks the result broken, but validation continues so
            ' later problems are also reported. Example: BatchSize 6000 with no external columns
            ' still returns VS_NEEDSNEWMETADATA, because that return comes later.
            If (Me.BatchSize <= 0 OrElse Me.BatchSize > 5000) Then
                Dim fCancel As Boolean
                Me.ErrorSupport.FireErrorWithArgs(-1071636447, fCancel, "BatchSize not specified or greater than 5000")
                baseResult = DTSValidationStatus.VS_ISBROKEN
            End If

            If Me.ComponentMetaData.OutputCollection(0).ExternalMetadataColumnCollection.Count = 0 Then
                ' No external columns means ReinitializeMetaData has not yet built the column set;
                ' this status is returned even when the batch size check already failed.
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            ' Custom validation if downloadAttachment is True
            Dim attachmentsEnabled As Boolean = Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection("Download Attachments").Value)
            ' Attachment settings are checked only when downloading is enabled; each failure is
            ' reported separately and leaves the result broken.
            If (attachmentsEnabled = True) Then

                Dim downloadDirectory As String = Me.ComponentMetaData.CustomPropertyCollection("Download Attachments Directory").Value.ToString()

                If String.IsNullOrEmpty(downloadDirectory) Then
                    Dim fCancel As Boolean
                    Me.ErrorSupport.FireErrorWithArgs(-1073548540, fCancel, "Download Attachments is enabled but the Download Attachments Directory is not specified.")
                    baseResult = DTSValidationStatus.VS_ISBROKEN
                ElseIf (IO.Directory.Exists(downloadDirectory) = False) Then
                    Dim fCancel As Boolean
                    Me.ErrorSupport.FireErrorWithArgs(-1073548540, fCancel, "Could not find directory " & downloadDirectory & " that is specified in the Download Attachments Directory property.")
                    baseResult = DTSValidationStatus.VS_ISBROKEN
                End If

                ' The ID column must be among the output columns, found by the display name ID,
                ' because PrimeOutput reads item IDs only from that column.
                Dim idColumnIdx As Integer = GetColumnIndex("ID")
                If idColumnIdx = -1 Then
                    Dim fCancel As Boolean
                    Me.ErrorSupport.FireErrorWithArgs(-1073548540, fCancel, "Could not find the ID column needed to download the attachment files. Ensure that the ID column is specified as a column included in the output.")
                    baseResult = DTSValidationStatus.VS_ISBROKEN
                End If

            End If

            Return baseResult

        End Function

#End Region

    End Class
End Namespace
