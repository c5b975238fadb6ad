' Lets a user set up a pipeline source component that reads from Salesforce, and saves those
' settings into the component's custom properties. On load, the form fills its controls from the
' saved properties. It fetches the object list from Salesforce only when the object box is
' clicked. Picking an object writes a SELECT over the described fields into the query editor.
' Preview runs the query through query or queryMore and turns each record's XML elements into
' DataTable columns with getHeaderRow, getRowData and getKeyValuesFromElement. Save writes the
' properties back and rebuilds the component metadata, while _describeObjectResults and
' _isFormLoading carry state between the event handlers.
Option Explicit On 
Option Strict On
Imports System.Collections.Generic
Imports ZENMEFEN.TaskFactory.SalesForce.Service
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory.SalesForceConnectionManager
Imports GarbeNix.TaskFactory.BaseForm
Imports GarbeNix.TaskFactory.MessageHandler
Imports GarbeNix.TaskFactory.ControlsHelper
Imports GarbeNix.TaskFactory.CryptoHelper
Imports ZENMEFEN.ExpressionEngine
Imports System.Text
Imports System.Xml

Namespace SalesForceSource.UI
Partial Public Class SalesForceSourceForm

#Region "Declarations"
    ''' <summary>
    ''' Set by BuildQuery to the index of the last described field, e.g. 12 for an object with 13
    ''' fields.
    ''' </summary>
    Private NumArgs As Integer = 0
    ''' <summary>
    ''' Describe results keyed by object name, filled by DescribeObject and cleared whenever a
    ''' different connection manager is chosen, so descriptions fetched through one connection are
    ''' not reused for another.
    ''' </summary>
    Private _describeObjectResults As New Dictionary(Of String, ZENMEFEN.TaskFactory.SalesForce.Service.DescribeSObjectResult)
    ''' <summary>
    ''' The package connections, variables and component metadata come from the designer host
    ''' through the constructor and are read by nearly every handler below.
    ''' </summary>
    Private _connections As Connections = Nothing
    Private VariableDispenser As Variables = Nothing
    Private TaskUIMetaDatasss As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Created on the first online save and kept, so later saves reuse the same design-time
    ''' instance.
    ''' </summary>
    Private pipelinComponenttWrapper As CManagedComponentWrapper = Nothing
    Private _tbl As DataTable = Nothing
    Private _serviceProvider As System.IServiceProvider
    ''' <summary>
    ''' True while controls are filled in code, during form load and while ObjectComboBox_Click
    ''' reselects the saved object; ObjectComboBox_SelectedIndexChanged checks it so those
    ''' selections do not regenerate the query and overwrite the saved one.
    ''' </summary>
    Private _isFormLoading As Boolean = False
    ''' <summary>
    ''' Image-list indices used by LoadVariables and AddVariableToNode for the two folder nodes and
    ''' the leaf variable nodes.
    ''' </summary>
    Private Const Constants_FolderOpenIconIndex As Integer = 36
    Private Const Constants_FileSystemIconIndex As Integer = 35
    Private Const Constants_NodeIndex As Integer = 34
#End Region

    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider)
        ' The skin setup has an empty handler, so a failure to apply the look and feel never stops
        ' the dialog from being built.
        Try

            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The references must be stored before the Load event, because LoadUserForm and every
        ' later handler read them.
        Try
            ' Add any initialization after the InitializeComponent() call.
            _connections = connections
            VariableDispenser = variables
            TaskUIMetaDatasss = metaData
            _serviceProvider = serviceProvider
            ' Sets up the editor with a syntax definition and no text. The saved query is put in
            ' later by LoadExistingCustomProperties, and the editor stays read-only until the user
            ' opts into a custom query.
            LoadSyntaxBox("", SyntaxBoxControl1, "ZENMEFEN.TaskFactory.SQLServer7_SQL.syn", True, True)
            SyntaxBoxControl1.ReadOnly = True
        Catch ex As Exception
            ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each caller opens the SalesForceConnection and closes it in its own Finally block. With
    ''' Option Strict On, CType throws if Connect returns something other than an SforceService.
    ''' </summary>
    Private Function GetConnection(ByVal con As ZENMEFEN.TaskFactory.SalesForceConnectionManager.SalesForceConnection) As SforceService
        Return CType(con.Connect, SforceService)
    End Function

#Region "Override Variables"
    ''' <summary>
    ''' The getter returns a fixed key and the setter discards any assignment, so the value cannot
    ''' be changed from outside.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-salesforcesource"
        End Get
        Set(ByVal value As String)
        End Set
    End Property
#End Region

#Region "Functions"
    ''' <summary>
    ''' Fills the object box with the names of queryable objects only. Errors are shown as an
    ''' information message and not rethrown. The Finally block runs even on the early Exit Sub, so
    ''' the connection is closed and the loading panel hidden on every path.
    ''' </summary>
    Private Sub LoadSalesForceObjects(ByVal _selectedConnectionManager As ConnectionManager)

        ShowLoading(String.Empty, "Loading SalesForce Objects...")
        Dim SalesForceConnection As SalesForceConnection = Nothing
        Try
            SalesForceConnection = SalesForceConnectionManager.SharedMethods.GetConnectionFromConnectionManager(_selectedConnectionManager)

            ' The box is cleared before the call, so a failed describeGlobal leaves it empty
            ' instead of half-filled.
            ObjectComboBox.Properties.Items.Clear()

            Dim dgr As DescribeGlobalResult = GetConnection(SalesForceConnection).describeGlobal()
            If dgr.sobjects Is Nothing Then 'Need to check if the server is null as at no time will the connection string be null.
                MessageHandler.ShowMessage("Unable to retrieve tables. Check the server url to verify it is correct.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If
            ' For example, if describeGlobal returns one queryable object and one that is not
            ' queryable, only the first name is added.
            For i As Integer = 0 To dgr.sobjects.Length - 1
                If (dgr.sobjects(i).queryable) Then
                    ObjectComboBox.Properties.Items.Add(dgr.sobjects(i).name)
                End If
            Next

        Catch ex As Exception
            ShowMessage("Could not load objects: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Finally
            If (SalesForceConnection IsNot Nothing) Then
                SalesForceConnection.Close()
            End If
            HideLoading()
        End Try

    End Sub


    ''' <summary>
    ''' Builds a plain-text report of one object for the metadata tab. A Nothing describe means
    ''' DescribeObject has already shown its error, and the textbox is then left as it was.
    ''' </summary>
    Private Sub LoadMetaData(ByVal objectName As String)

        ' get the sObject describe
        Dim describeObjectResult As DescribeSObjectResult = DescribeObject(objectName)
        If (describeObjectResult IsNot Nothing) Then
            MetaDataTextbox.Text = String.Empty
            Dim result As New StringBuilder(500)
            result.Append("Object Name: " & describeObjectResult.name & vbCrLf)
            If (describeObjectResult.custom) Then
                result.Append("Custom Object" & vbCrLf)
            End If
            If (describeObjectResult.label IsNot Nothing) Then
                result.Append("Label: " & describeObjectResult.label & vbCrLf)
            End If
            If (describeObjectResult.activateable) Then
                result.Append("Activateable" & vbCrLf)
            End If
            If (describeObjectResult.createable) Then
                result.Append("Createable" & vbCrLf)
            End If
            If (describeObjectResult.deletable) Then
                result.Append("Deleteable" & vbCrLf)
            End If
            If (describeObjectResult.queryable) Then
                result.Append("Queryable" & vbCrLf)
            End If
            If (describeObjectResult.replicateable) Then
                result.Append("Replicateable" & vbCrLf)
            End If
            If (describeObjectResult.retrieveable) Then
                result.Append("Retrieveable" & vbCrLf)
            End If
            If (describeObjectResult.searchable) Then
                result.Append("Searchable" & vbCrLf)
            End If
            If (describeObjectResult.undeletable) Then
                result.Append("Undeleteable" & vbCrLf)
            End If
            If (describeObjectResult.updateable) Then
                result.Append("Updateable" & vbCrLf)
            End If
            ' Each field gets its name, label and type. Length, scale, precision and digits appear
            ' only when above zero, so a field with length 255 and scale 0 prints "Length: 255"
            ' and no Scale line.
            For i As Integer = 0 To describeObjectResult.fields.Length - 1
                Dim d As Field = describeObjectResult.fields(i)
                result.Append("Field name: " & d.name & vbCrLf)
                result.Append(vbTab & "Field Label: " & d.label & vbCrLf)
                If (d.nameField) Then
                    result.Append(vbTab & "This is a name field." & vbCrLf)
                End If
                If (d.restrictedPicklist) Then
                    result.Append("This is a RESTRICTED picklist field." & vbCrLf)
                End If
                result.Append(vbTab & "Type is: " & d.type.ToString & vbCrLf)
                If (d.length > 0) Then
                    result.Append(vbTab & "Length: " & CType(d.length, String) & vbCrLf)
                End If
                If (d.scale > 0) Then
                    result.Append(vbTab & "Scale: " & CType(d.scale, String) & vbCrLf)
                End If
                If (d.precision > 0) Then
                    result.Append(vbTab & "Precision: " & CType(d.precision, String) & vbCrLf)
                End If
                If (d.digits > 0) Then
                    result.Append(vbTab & "Digits: " & CType(d.digits, String) & vbCrLf)
                End If
                If (d.custom) Then
                    result.Append(vbTab & "This is a custom field." & vbCrLf)
                End If
                If (d.nillable) Then
                    result.Append(vbTab & "Can be nulled." & vbCrLf)
                End If
                If (d.createable) Then
                    result.Append(vbTab & "Createable" & vbCrLf)
                End If
                If (d.filterable) Then
                    result.Append(vbTab & "Filterable" & vbCrLf)
                End If
                If (d.updateable) Then
                    result.Append(vbTab & "Updateable" & vbCrLf)
                End If
                ' -------------------------------------------------------------
                '  picklist values
                ' -------------------------------------------------------------
                If (d.type.Equals(fieldType.picklist)) Then
                    result.Append(vbTab & "Picklist Values" & vbCrLf)
                    Dim pickListArray As PicklistEntry() = d.picklistValues
                    For j As Integer = 0 To pickListArray.Length - 1
                        result.Append(vbTab & vbTab & pickListArray(j).value & vbCrLf)
                    Next
                End If
                ' -------------------------------------------------------------
                '  references
                ' -------------------------------------------------------------
                If (d.type.Equals(fieldType.reference)) Then
                    result.Append(vbTab & "Can reference these objects:" & vbCrLf)
                    Dim referenceToArray As String() = d.referenceTo
                    For j As Integer = 0 To referenceToArray.Length - 1
                        result.Append(vbTab & vbTab & referenceToArray(j) & vbCrLf)
                    Next
                End If
                ' The blank line keeps one field's block apart from the next.
                result.Append(vbCrLf)
            Next
            MetaDataTextbox.Text = result.ToString
        End If
    End Sub

    ''' <summary>
    ''' Serves from the cache when it can, and then no connection is opened, so the Finally block
    ''' has nothing to close. On a miss it resolves the connection manager from the connection box,
    ''' calls describeSObject and caches the result. A failure shows a message and returns Nothing
    ''' without caching, so the next call tries again.
    ''' </summary>
    Private Function DescribeObject(ByVal objectName As String) As DescribeSObjectResult
        Dim SalesForceConnection As SalesForceConnection = Nothing
        Try
            If (_describeObjectResults.ContainsKey(objectName)) Then
                Return _describeObjectResults(objectName)
            Else
                SalesForceConnection = SalesForceConnectionManager.SharedMethods.GetConnectionFromConnectionManager(GetConnectionManagerByName(ConnectionComboBox.EditValue.ToString, _connections))
                Dim d As DescribeSObjectResult = GetConnection(SalesForceConnection).describeSObject(objectName)
                _describeObjectResults.Add(objectName, d)
                Return d
            End If
        Catch ex As Exception
            ShowMessage("Could not retrieve metadata for " & objectName & ". Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Return Nothing
        Finally
            If (SalesForceConnection IsNot Nothing) Then
                SalesForceConnection.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Replaces the editor text with a SELECT of every described field except location fields. For
    ''' fields Id and Name plus one location field on Account, the text becomes "SELECT ", CRLF, "
    ''' ", TAB, "Id, ", CRLF, TAB, "Name ", CRLF, " FROM ", CRLF, TAB, "Account".
    ''' </summary>
    Private Sub BuildQuery(ByVal objectName As String)
        Dim describeObjectResult As DescribeSObjectResult = DescribeObject(objectName)
        ' The editor is emptied first, so it stays blank if the steps below throw.
        LoadSyntaxBox("", SyntaxBoxControl1, "", False, False)
        Dim queryTemplate As String = "SELECT " & vbCrLf & " {0} " & vbCrLf & " FROM " & vbCrLf & vbTab & "{1}"
        Dim fieldList As String = String.Empty
        NumArgs = describeObjectResult.fields.Length - 1
        For i As Integer = 0 To describeObjectResult.fields.Length - 1
            Dim f As Field = describeObjectResult.fields(i)
            If f.type <> fieldType.location Then
                ' A separator goes before every field except the first, so the list never starts
                ' or ends with a comma.
                If fieldList.Length > 0 Then
                    fieldList &= ", " & vbCrLf
                End If
                fieldList = fieldList & vbTab & f.name
            End If
        Next
        ' The FROM target is the name in the describe result, not the combo text.
        LoadSyntaxBox(String.Format(queryTemplate, fieldList, describeObjectResult.name), SyntaxBoxControl1, "", False, False)
        ' The generated query stays read-only unless the custom query box is checked.
        SyntaxBoxControl1.ReadOnly = Not UseQueryCheckbox.Checked
    End Sub
#End Region

#Region "Variables"

    ''' <summary>
    ''' Added at the end of the connection list. Choosing it makes
    ''' ConnectionComboBox_SelectedIndexChanged ask the designer to create a new connection.
    ''' </summary>
    Private Const CreateNewConnectionItem As String = "<Create New SalesForce.com Connection...>"

    ''' <summary>
    ''' Load order matters: the connection managers are listed first, then the saved properties fill
    ''' the controls, then the variable tree is built.
    ''' </summary>
    Private Sub LoadUserForm(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim g As System.Drawing.Graphics = CreateGraphics()
            ' Font size is scaled by 125/DpiX whenever the horizontal DPI is not 120. At 96 DPI, a
            ' size of 8.25 becomes 8.25 * 125 / 96, about 10.74.
            If g.DpiX <> 120 Then Me.Font = New System.Drawing.Font(Me.Font.FontFamily, Me.Font.Size * 125 / g.DpiX)
            g.Dispose()

            ' Set before the controls are filled, so that selecting the saved object in
            ' LoadExistingCustomProperties does not trigger BuildQuery.
            _isFormLoading = True
            'Load Package Connection Managers
            Me.LoadConnectionManagers("SALESFORCE", ConnectionComboBox, _connections, Me.GetConnectionManagerID("SALESFORCE", TaskUIMetaDatasss), CreateNewConnectionItem, False)

            LoadExistingCustomProperties()

            'Set the title and description of the UI
            TaskNameLabel.Text = "SalesForce.com Source"
            TaskDescriptionLabel.Text = "Configure the properties below to retrieve data from a SalesForce.com object"

            'Load the small icon
            IconPictureBox.Image = My.Resources.SalesforceSource_small

            'Load Variables & Functions
            LoadVariables()
            _isFormLoading = False
        Catch ex As Exception
            ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the saved custom properties into the controls. A missing property or an unconvertible
    ''' value throws, and LoadUserForm's handler reports it.
    ''' </summary>
    Private Sub LoadExistingCustomProperties()
        'Set the value of the syntax box since it was not read in from the UI initialization

        LoadSyntaxBox(TaskUIMetaDatasss.CustomPropertyCollection("QueryStatement").Value.ToString.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf), SyntaxBoxControl1, "", False, False)

        'Select the object that was used in the object combobox
        If TaskUIMetaDatasss.CustomPropertyCollection("SalesForceObjectName").Value.ToString.Length > 0 Then
            ' Only the saved name is added, so no Salesforce call is made during load; the full
            ' list comes later from ObjectComboBox_Click. Index 0 is the saved name only when the
            ' list was empty before the Add.
            ObjectComboBox.Properties.Items.Add(TaskUIMetaDatasss.CustomPropertyCollection("SalesForceObjectName").Value) 'Need to add the object to the list and then set the selectedItem to what was added
            ObjectComboBox.SelectedIndex = 0
        End If


        'Set the include deleted checkbox
        IncludeDeletedCheckbox.Checked = Convert.ToBoolean(TaskUIMetaDatasss.CustomPropertyCollection("IncludeDeleted").Value)

        'Set the use query checkbox
        UseQueryCheckbox.Checked = Convert.ToBoolean(TaskUIMetaDatasss.CustomPropertyCollection("UseQuery").Value)
        ' The integer round trip means the textbox always shows the batch size in plain decimal
        ' form.
        BatchSizeTextbox.Text = Convert.ToInt32(TaskUIMetaDatasss.CustomPropertyCollection("BatchSize").Value).ToString
        ConvertDateToUTCCheckbox.Checked = Convert.ToBoolean(TaskUIMetaDatasss.CustomPropertyCollection("ConvertDatesToUTC").Value)
    End Sub
    ''' <summary>
    ''' A user's object selection always regenerates the query, replacing any custom text in the
    ''' editor. Programmatic selections during loading, and cleared selections, are ignored.
    ''' </summary>
    Private Sub ObjectComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObjectComboBox.SelectedIndexChanged
        Try

            If (_isFormLoading) Then Exit Sub

            If ObjectComboBox.SelectedItem Is Nothing Then Exit Sub

            BuildQuery(ObjectComboBox.SelectedItem.ToString)

        Catch ex As Exception
            ShowErrorMessage(ex.Message, "Error", Nothing, False)

        End Try
    End Sub

    ''' <summary>
    ''' Runs the editor's query against Salesforce and shows the result in the grid. The row count
    ''' from the preview box is used both as the server batch size and as the row cap in
    ''' GetDataTableFromStatement.
    ''' </summary>
    Private Sub PreviewButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewButton.Click
        If SyntaxBoxControl1.Document.Text.Trim.Length = 0 Then
            Exit Sub
        End If

        ' The offline check comes before any connection is opened, so an offline package makes no
        ' network call.
        If IsPackageInOfflineMode(GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString, _connections)) Then
            ShowMessage("This package is in offline mode. Queries cannot be run.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End If


        Dim salesForceConnection As SalesForceConnection = Nothing
        Try
            salesForceConnection = SalesForceConnectionManager.SharedMethods.GetConnectionFromConnectionManager(GetConnectionManagerByName(ConnectionComboBox.EditValue.ToString, _connections))

            Dim binding As SforceService = GetConnection(salesForceConnection)
            ' Non-numeric text throws here, and the catch below reports it as a failed query.
            Dim previewRows As Int32 = Convert.ToInt32(PreviewRowsTextbox.Text)

            binding.QueryOptionsValue = New QueryOptions
            binding.QueryOptionsValue.batchSize = previewRows
            binding.QueryOptionsValue.batchSizeSpecified = True

            ' The previous table is emptied and unbound before the new query runs, so a failure
            ' leaves an empty grid rather than stale rows.
            If (DataGridView1.DataSource IsNot Nothing) Then
                CType(DataGridView1.DataSource, DataTable).Clear()
            End If
            DataGridView1.DataSource = Nothing

            Dim qr As QueryResult = Nothing

            ' Variable tokens are replaced before sending, using the same UTC setting as the SOQL
            ' preview button.
            Dim soqlStatement As String = ReplaceVariablesInSql(SyntaxBoxControl1.Document.Text, VariableDispenser, ConvertDateToUTCCheckbox.Checked)

            ' queryAll also returns deleted records, which is what the include-deleted option
            ' selects.
            If (IncludeDeletedCheckbox.Checked) Then
                qr = binding.queryAll(soqlStatement)
            Else
                qr = binding.query(soqlStatement)
            End If

            ' At least one record is required, because GetDataTableFromStatement reads records(0)
            ' to seed its columns.
            If (qr.size > 0) Then
                DataGridView1.DataSource = GetDataTableFromStatement(binding, previewRows, soqlStatement, qr)
            Else
                ShowMessage("No rows were returned", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End If
        Catch ex As Exception
            ShowMessage(String.Format("Failed to execute query succesfully, error message was: {0}", ex.Message), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Finally
            If (salesForceConnection IsNot Nothing) Then
                salesForceConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Turns a paged query result into a DataTable of at most rowsToReturn rows. The columns are
    ''' seeded from the first record and extended whenever a later record yields a new key. With a
    ''' cap of 3 and a first batch of 2 records that is not done, queryMore fetches the next batch
    ''' and the loop stops after its first record.
    ''' </summary>
    Private Function GetDataTableFromStatement(ByVal c As SforceService, ByVal rowsToReturn As Integer, ByVal sql As String, ByVal qr As QueryResult) As DataTable
        ' The local table shadows the form field of the same name; the table it returns becomes
        ' the grid's data source.
        Dim _tbl As New DataTable

        'Get the Headers
        Dim headerColumns As Dictionary(Of String, Int32) = getHeaderRow(qr.records(0).Any, sql)
        For Each col As String In headerColumns.Keys
            _tbl.Columns.Add(col)
        Next

        Dim currentRowCount As Integer = 0
        Dim _quit As Boolean = False

        While Not _quit
            For record As Integer = 0 To qr.records.Length - 1
                Dim recordColumns As Dictionary(Of String, Int32) = getHeaderRow(qr.records(record).Any, sql)
                If (recordColumns IsNot Nothing) Then
                    For Each col As String In recordColumns.Keys
                        If (Not headerColumns.ContainsKey(col)) Then
                            ' A new column's index is the current dictionary count, which equals
                            ' the position of the column added next to the table. getRowData
                            ' writes by these indices, so the two must stay in step.
                            headerColumns.Add(col, headerColumns.Count)
                            _tbl.Columns.Add(col)
                        End If
                    Next
                End If
                Dim _r As DataRow = _tbl.NewRow
                getRowData(qr.records(record).Any, sql, headerColumns, _r)
                _tbl.Rows.Add(_r)

                currentRowCount += 1
                ' Exit While leaves both loops at once, so no further queryMore call is made once
                ' the cap is reached.
                If (currentRowCount >= rowsToReturn) Then
                    Exit While
                End If
            Next
            If qr.done = True Then
                _quit = True
            Else
                ' The locator from the finished batch fetches the next one, and the For loop then
                ' starts again at record 0 of the new batch.
                qr = c.queryMore(qr.queryLocator)
            End If
        End While

        Return _tbl
    End Function
    ''' <summary>
    ''' Writes one record into myRow through the column indices in colNames. The branches mirror
    ''' getHeaderRow, so every key written here was already merged into colNames by
    ''' GetDataTableFromStatement. Any Nothing or blank argument leaves the row untouched.
    ''' </summary>
    Private Sub getRowData(ByVal xmlDataElements As XmlElement(), ByVal columnName As String, ByVal colNames As Dictionary(Of String, Int32), ByRef myRow As DataRow)
        If xmlDataElements Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(columnName.Trim) Then Exit Sub
        If colNames Is Nothing Then Exit Sub
        If myRow Is Nothing Then Exit Sub

        For Each element As XmlElement In xmlDataElements
            'Make sure the element is a DataElement
            If (element.ChildNodes IsNot Nothing) Then
                ' An element with one child, such as a text-only field like Name holding "Acme",
                ' skips to the plain path below and is stored under its local name.
                If (element.ChildNodes.Count > 1) Then
                    'Select all Sf:Record Elements from inside the dataElement
                    If (element.Item("records") Is Nothing) Then 'This should no longer be needed since we are only viewing one record at this time
                        ' Uses the same key builder as getHeaderRow. That function lowercases the
                        ' column text itself, so passing it in its original case gives the same
                        ' keys.
                        Dim d As IDictionary(Of String, String) = getKeyValuesFromElement(element, columnName)
                        If (d IsNot Nothing AndAlso d.Count > 0) Then
                            For Each key As KeyValuePair(Of String, String) In d
                                Dim index As Integer = colNames(key.Key)
                                myRow(index) = key.Value
                            Next
                            Continue For
                        End If
                        ' Nothing means the element had no xsi:type or no sf:type, and an empty
                        ' dictionary means none of its fields is in the query; as in getHeaderRow,
                        ' the whole element is then stored under its own name.
                        Dim colVal As String = getValueFromElement(element, New String() {element.LocalName})
                        Dim objIndex As Integer = colNames(element.LocalName)
                        myRow(objIndex) = colVal
                        Continue For
                    End If
                End If
                ' getValueFromElement receives only the element's own name, so it reads the
                ' element itself with no descent.
                Dim elementValue As String = getValueFromElement(element, New String() {element.LocalName})
                Dim elementIndex As Integer = colNames(element.LocalName)
                myRow(elementIndex) = elementValue
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps each column key in a record to an ordinal counted from 0. A simple element adds its
    ''' local name. A nested sObject adds "Type.Field" or "Relationship.Field" keys for the fields
    ''' the query text mentions, or its own local name when none match. Keys already present are
    ''' skipped, so the ordinals stay contiguous.
    ''' </summary>
    Private Function getHeaderRow(ByVal xmlDataElements As XmlElement(), ByVal columnName As String) As Dictionary(Of String, Int32)
        If xmlDataElements Is Nothing Then Return Nothing
        ' A blank query returns Nothing, and GetDataTableFromStatement then adds no new columns
        ' for that record.
        If String.IsNullOrEmpty(columnName.Trim) Then Return Nothing

        Dim result As New Dictionary(Of String, Int32)
        Dim lowerColumnName As String = columnName.ToLower
        Dim count As Integer = 0
        For Each element As XmlElement In xmlDataElements
            'Make sure the element is a DataElement
            If (element.ChildNodes IsNot Nothing) Then
                'Select all Sf:Record Elements from inside the dataElement
                If (element.ChildNodes.Count > 1 AndAlso element.Item("records") Is Nothing) Then 'This should no longer be needed since we are only viewing one record at any given time
                    ' For query "SELECT Id, Owner.Name FROM Account" and a record holding Id plus
                    ' an Owner element typed sf:sObject with sf:type User, this yields the key
                    ' Owner.Name, so the result is {Id: 0, Owner.Name: 1}.
                    Dim d As IDictionary(Of String, String) = getKeyValuesFromElement(element, lowerColumnName)
                    If (d IsNot Nothing) Then
                        If (d.Count > 0) Then
                            For Each key As String In d.Keys
                                If (Not result.ContainsKey(key)) Then
                                    result.Add(key, count)
                                    count += 1
                                End If
                            Next
                            Continue For
                        End If
                    End If
                    'This isn't really needed I just put it here for completeness
                    If (Not result.ContainsKey(element.LocalName)) Then
                        result.Add(element.LocalName, count)
                        count += 1
                    End If
                Else
                    If (Not result.ContainsKey(element.LocalName)) Then
                        result.Add(element.LocalName, count)
                        count += 1
                    End If
                End If
            End If
        Next

        Return result
    End Function
    'Namespace
    Private Function getNameSpaceFromNode(ByVal node As XmlNode) As String
        Dim attr As XmlAttribute = Nothing
        Try
            ' ItemOf with a prefixed name matches on the attribute's qualified name, so the prefix
            ' in the document must be xsi.
            attr = node.Attributes.ItemOf("xsi:type")
        Catch

        End Try
        If (attr IsNot Nothing) Then
            If (attr.Value.Equals("sf:sObject")) Then
                Return node.LocalName
            End If
        End If

        Return String.Empty
    End Function
    ''' <summary>
    ''' Returns the requested fields of a nested object as key and InnerText pairs. It returns
    ''' Nothing when the element has no xsi:type attribute or no non-blank sf:type child, and an
    ''' empty dictionary when the query text names none of its fields. When two children give the
    ''' same key, the first one seen is kept.
    ''' </summary>
    Private Function getKeyValuesFromElement(ByVal de As XmlElement, ByVal columnName As String) As IDictionary(Of String, String)
        'Don't touch anything if the de (Data Element) doesn't have the tag "xsi:type"
        'This is how we will identify "sf:sObject" Nodes
        If (de.Attributes.ItemOf("xsi:type") IsNot Nothing) Then
            Dim objName As String = getNameSpaceFromNode(de)
            Dim realName As String = String.Empty
            'Get the Object Type
            For Each n As XmlElement In de.ChildNodes
                If (n.Name = "sf:type") Then
                    realName = n.InnerText
                    Exit For
                End If
            Next

            'Build out the columnName
            If (String.IsNullOrEmpty(realName.Trim)) Then
                Return Nothing
            End If

            Dim result As New Dictionary(Of String, String)

            'Build ColumnName
            Dim colName As String = IIf(Not String.IsNullOrEmpty(columnName.Trim), columnName.ToLower, String.Empty).ToString

            'Loop thorugh all elements in the record and determine which ones are requested
            For Each col As XmlElement In de.ChildNodes
                ' The first form of the key uses the sf:type value, such as User.Name. The key
                ' keeps its original case, and only the comparison copy is lowercased.
                Dim keyName As String = realName & "." & col.LocalName
                Dim keyNameForComparison As String = IIf(Not String.IsNullOrEmpty(keyName.Trim), keyName.ToLower, String.Empty).ToString
                If col.Name <> "sf:type" Then
                    If (Not result.ContainsKey(keyName)) Then
                        If (colName.Contains(keyNameForComparison)) Then
                            result.Add(keyName, col.InnerText)
                        End If
                    End If
                End If
                'Only do this when the NameSpace is different than the real Object Type
                If (Not String.IsNullOrEmpty(objName)) Then
                    keyName = objName & "." & col.LocalName
                    keyNameForComparison = IIf(Not String.IsNullOrEmpty(keyName.Trim), keyName.ToLower, String.Empty).ToString
                    If col.Name <> "sf:type" Then
                        If (Not result.ContainsKey(keyName)) Then
                            If (colName.Contains(keyNameForComparison)) Then
                                result.Add(keyName, col.InnerText)
                            End If
                        End If
                    End If
                End If
            Next
            Return result
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns an element's value as text. When given more than one name, it first steps down
    ''' through child elements named by the second and later entries in the same namespace; the
    ''' callers here pass one name, so no step is taken.
    ''' </summary>
    Private Function getValueFromElement(ByVal col As XmlElement, ByVal namespaces As String()) As String
        If (namespaces.Length > 1) Then
            Dim ns As String = col.NamespaceURI
            For i As Integer = 1 To namespaces.Length - 1
                col = col.Item(namespaces(i), ns)
            Next
        End If

        If (col.Attributes.ItemOf("xsi:type") IsNot Nothing) Then
            ' A nested query result is returned as the concatenated outer XML of its tns:records
            ' children, resolved with the partner API namespaces registered just below.
            If (col.Attributes.ItemOf("xsi:type").InnerText = "QueryResult") Then
                Dim nsm As New XmlNamespaceManager(col.OwnerDocument.NameTable)
                nsm.AddNamespace("sf", "urn:sobject.partner.soap.sforce.com")
                nsm.AddNamespace("tns", "urn:partner.soap.sforce.com")

                Dim records As XmlNodeList = col.SelectNodes("tns:records", nsm)
                Dim strResult As New StringBuilder
                For Each n As XmlNode In records
                    strResult.Append(n.OuterXml)
                Next
                Return strResult.ToString
            End If
        End If


        ' An element with several children keeps its markup through InnerXml. A single text child
        ' returns plain text, so an element holding only "Acme" gives "Acme".
        If (col.ChildNodes.Count > 1) Then
            Return col.InnerXml
        Else
            Return col.InnerText
        End If

    End Function


    ''' <summary>
    ''' Tab index 1 is the metadata page. It is rebuilt each time that page is selected; the
    ''' describe cache keeps repeat visits from going back to the service.
    ''' </summary>
    Private Sub XtraTabControl1_SelectedPageChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControl1.SelectedPageChanged
        Try

            If ObjectComboBox.SelectedItem Is Nothing Then
                If XtraTabControl1.SelectedTabPageIndex = 1 Then
                    ShowMessage("Object Metadata is only available when a SalesForce Object is selected.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                End If
                Exit Sub
            End If

            If XtraTabControl1.SelectedTabPageIndex = 1 Then
                LoadMetaData(ObjectComboBox.SelectedItem.ToString)
            End If
        Catch ex As Exception
            ShowErrorMessage(ex.Message, "Error", Nothing, False)

        End Try
    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the box until it holds a whole number of zero or more. For
    ''' example, "abc" and "-5" are rejected and "0" is accepted.
    ''' </summary>
    Private Sub PreviewRowsTextbox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PreviewRowsTextbox.Validating
        Dim i As Integer = 0
        If Not (Int32.TryParse(PreviewRowsTextbox.Text, i)) Then
            e.Cancel = True
        Else
            If i < 0 Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks run in this order: a connection is chosen, the query is not blank, an object is
    ''' selected, and the batch size is valid. A blank batch size becomes 500; otherwise it must
    ''' parse and lie between 1 and 2000, so "0" and "2001" are rejected and "2000" passes. Any
    ''' exception shows a message and leaves DialogResult unset, so the dialog stays open.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Dim SalesForceConnection As SalesForceConnection = Nothing

        Try
            If ConnectionComboBox.SelectedItem.ToString = SelectConnectionManager Then
                ShowMessage("Please select a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If SyntaxBoxControl1.Document.Text.Trim.Length = 0 Then
                ShowMessage("Please select an object to create a query or create a custom query.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If
            If ObjectComboBox.SelectedItem Is Nothing Then
                ShowMessage("Please select an object. This is required to retrieve the metadata. If you're using a join statement, please select the first object referenced in the query.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If BatchSizeTextbox.Text.Trim.Length = 0 Then
                BatchSizeTextbox.Text = "500"
            Else
                Dim batchSize As Integer = 0
                If (Not Int32.TryParse(BatchSizeTextbox.Text, batchSize)) Then
                    ShowMessage("Please enter a batch size between 1 and 2000.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                Else
                    'batch size is valid number, check limits
                    If batchSize < 1 OrElse batchSize > 2000 Then
                        ShowMessage("Please enter a batch size between 1 and 2000.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        Exit Sub
                    End If
                End If
            End If
            'if the package is in offline mode we're done now
            Dim packageInOffineMode As Boolean = IsPackageInOfflineMode(GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString, _connections))

            ' In offline mode the four scalar properties below are still saved and the dialog
            ' still closes with OK, but the query, object, connection manager and metadata rebuild
            ' are all skipped.
            If (packageInOffineMode) Then
                ShowMessage("This package is in offline mode. No changes to the column or object metadata will be saved because the metadata cannot be built without a valid connection to salesforce.com.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End If

            'Save Custom Properties
            TaskUIMetaDatasss.CustomPropertyCollection("IncludeDeleted").Value = IncludeDeletedCheckbox.Checked
            TaskUIMetaDatasss.CustomPropertyCollection("UseQuery").Value = UseQueryCheckbox.Checked
            TaskUIMetaDatasss.CustomPropertyCollection("BatchSize").Value = Convert.ToInt32(BatchSizeTextbox.Text)
            TaskUIMetaDatasss.CustomPropertyCollection("ConvertDatesToUTC").Value = ConvertDateToUTCCheckbox.Checked

            If Not packageInOffineMode Then
                ' Properties are assigned before the test query runs, so if that query fails, they
                ' stay updated on the metadata while the dialog stays open.
                TaskUIMetaDatasss.CustomPropertyCollection("QueryStatement").Value = SyntaxBoxControl1.Document.Text

                If ObjectComboBox.SelectedItem IsNot Nothing Then
                    TaskUIMetaDatasss.CustomPropertyCollection("SalesForceObjectName").Value = ObjectComboBox.SelectedItem.ToString
                End If
                Me.SaveConnectionManager(_connections(ConnectionComboBox.SelectedItem.ToString), "SALESFORCE", TaskUIMetaDatasss)

                'Setup up the component
                SalesForceConnection = SalesForceConnectionManager.SharedMethods.GetConnectionFromConnectionManager(GetConnectionManagerByName(ConnectionComboBox.EditValue.ToString, _connections))

                Dim binding As SforceService = GetConnection(SalesForceConnection)
                binding.QueryOptionsValue = New QueryOptions
                ' A batch of one record is enough to prove the statement runs before the metadata
                ' is rebuilt.
                binding.QueryOptionsValue.batchSize = 1
                binding.QueryOptionsValue.batchSizeSpecified = True

                Dim soqlStatement As String
                Dim qr As QueryResult

                ' Unlike the preview, this substitution always passes False for UTC conversion.
                soqlStatement = ReplaceVariablesInSql(SyntaxBoxControl1.Document.Text, VariableDispenser, False)

                If IncludeDeletedCheckbox.Checked Then
                    qr = binding.queryAll(soqlStatement)
                Else
                    qr = binding.query(soqlStatement)
                End If

                qr.done = True 'Don't need to go back and get more records

                If pipelinComponenttWrapper Is Nothing Then
                    pipelinComponenttWrapper = CType(TaskUIMetaDatasss.Instantiate, CManagedComponentWrapper)
                End If

                ' ReinitializeMetaData runs between AcquireConnections and ReleaseConnections, and
                ' the Finally block releases the connections even when reinitialization throws.
                CType(pipelinComponenttWrapper, IDTSDesigntimeComponent100).AcquireConnections(Nothing)
                Try
                    CType(pipelinComponenttWrapper, IDTSDesigntimeComponent100).ReinitializeMetaData()
                Finally
                    CType(pipelinComponenttWrapper, IDTSDesigntimeComponent100).ReleaseConnections()
                End Try
            End If

            DialogResult = DialogResult.OK

        Catch ex As Exception
            ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Finally
            If (SalesForceConnection IsNot Nothing) Then
                SalesForceConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Handles both the create-new sentinel and real connection names. Adding and selecting a new
    ''' manager, or falling back to index 0, changes the selection again and re-enters this handler.
    ''' </summary>
    Private Sub ConnectionComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectionComboBox.SelectedIndexChanged
        Try
            If ConnectionComboBox.SelectedItem Is Nothing Then Exit Sub

            If ConnectionComboBox.SelectedItem.ToString = CreateNewConnectionItem Then
                Dim dts As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(_serviceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)
                If Not dts Is Nothing Then
                    ' The first manager the designer's connection service returns is saved to the
                    ' metadata, appended and selected. If none is created, the selection falls
                    ' back to index 0.
                    Dim ConnectionMgr As System.Collections.ArrayList = dts.CreateConnection("SALESFORCE TF")
                    If Not ConnectionMgr Is Nothing Then
                        If ConnectionMgr.Count > 0 Then
                            Dim ConnMgr As ConnectionManager = TryCast(ConnectionMgr(0), ConnectionManager)
                            SaveConnectionManager(ConnMgr, "SALESFORCE", TaskUIMetaDatasss)
                            ConnectionComboBox.Properties.Items.Add(ConnMgr.Name)
                            ConnectionComboBox.SelectedIndex = ConnectionComboBox.Properties.Items.Count - 1
                            Exit Sub
                        End If
                    End If
                    ConnectionComboBox.SelectedIndex = 0
                    Exit Sub
                End If
            End If


            ' A real connection is saved to the metadata at once, the describe cache is cleared,
            ' and the dependent controls are enabled. Answering No to the prompt keeps the current
            ' query unchanged.
            If ConnectionComboBox.SelectedItem.ToString <> SelectConnectionManager Then
                Dim sseCon As ConnectionManager = GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString, _connections)

                SaveConnectionManager(sseCon, "SALESFORCE", TaskUIMetaDatasss)

                _describeObjectResults.Clear()

                ObjectComboBox.Enabled = True
                GroupControl1.Enabled = True
                XtraTabControl1.Enabled = True

                'Refresh the tables
                If ObjectComboBox.SelectedItem IsNot Nothing Then
                    If (ShowMessage(String.Format("The connection manager has changed. Would you like to refresh the metadata for the {0} object before continuing? Not refreshing could lead to metadata errors.", ObjectComboBox.SelectedItem.ToString), "Refresh", MessageBoxButtons.YesNo, MessageBoxIcon.Information, Nothing) = System.Windows.Forms.DialogResult.Yes) Then
                        BuildQuery(ObjectComboBox.SelectedItem.ToString)
                    End If
                End If

            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the full object list only when it is needed. A selected value with more than one
    ''' listed item means the list is already loaded, and Exit Try then skips both the reload and
    ''' the popup. Right after form load the list holds just the saved name, so the first click
    ''' reloads it.
    ''' </summary>
    Private Sub ObjectComboBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObjectComboBox.Click
        Try
            Dim selectedConnectionManager As ConnectionManager = GetConnectionManagerByName(ConnectionComboBox.EditValue.ToString, _connections)
            If (IsPackageInOfflineMode(selectedConnectionManager)) Then
                ShowMessage("Package is in offline mode. Objects will not be queried.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If ObjectComboBox.EditValue IsNot Nothing Then
                If ObjectComboBox.Properties.Items.Count > 1 Then
                    'if the expression is empty, or if there is one item in the table, try to reload the tables
                    Exit Try
                End If
            End If

            LoadSalesForceObjects(selectedConnectionManager)
            ' After a reload, the saved object name from the metadata is reselected when one
            ' exists.
            If (Not String.IsNullOrEmpty(TaskUIMetaDatasss.CustomPropertyCollection("SalesForceObjectName").Value.ToString)) Then
                ' Reselecting the saved object must not rebuild and overwrite the saved query.
                _isFormLoading = True
                Try
                    ObjectComboBox.SelectedItem = TaskUIMetaDatasss.CustomPropertyCollection("SalesForceObjectName").Value.ToString
                Finally
                    _isFormLoading = False
                End Try
            End If
            ObjectComboBox.ShowPopup()
        Catch ex As Exception
            ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    Private Sub btnCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelButton.Click
    End Sub

    ''' <summary>
    ''' Returns the TreeNode carried by the drag data, or Nothing when the data holds none.
    ''' </summary>
    Private Function GetDraggedNode(ByVal data As System.Windows.Forms.IDataObject) As TreeNode
        Return TryCast(data.GetData(GetType(TreeNode)), TreeNode)
    End Function
#End Region

    Private Sub treeViewVariablesFunctions_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles treeViewVariablesFunctions.ItemDrag
        Try
            Dim selectedNode As TreeNode = TryCast(e.Item, TreeNode)
            If Not selectedNode Is Nothing Then
                Dim v As Variable = VariableDispenser.Item(selectedNode.Text)
                Dim text As String = String.Format("<@{0}>", selectedNode.Text)
                If (v.DataType = TypeCode.String) Then
                    text = String.Format("'{0}'", text)
                End If
                Dim result As DragDropEffects = Me.DoDragDrop(text, DragDropEffects.Copy Or DragDropEffects.Move)
            End If
        Catch ex As Exception
            ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

#Region "Functions"
    ''' <summary>
    ''' Rebuilds the variable tree from scratch under a Variables root, with separate user and
    ''' system folders chosen by each variable's SystemVariable flag. Only the root and the user
    ''' folder are expanded.
    ''' </summary>
    Private Sub LoadVariables()
        Try
            treeViewVariablesFunctions.Nodes.Clear()
            Dim VariablesNode As TreeNode = treeViewVariablesFunctions.Nodes.Add("Variables", "Variables", Constants_FolderOpenIconIndex, Constants_FolderOpenIconIndex)
            VariablesNode.Expand()
            Dim UserVariablesNode As TreeNode = VariablesNode.Nodes.Add("User Variables", "User Variables", Constants_FolderOpenIconIndex, Constants_FolderOpenIconIndex)
            UserVariablesNode.Tag = "Variables"
            Dim SystemVariablesNode As TreeNode = VariablesNode.Nodes.Add("SystemVariables", "System Variables", Constants_FileSystemIconIndex, Constants_FileSystemIconIndex)
            For Each v As Variable In VariableDispenser
                If v.SystemVariable Then
                    AddVariableToNode(SystemVariablesNode, v)
                Else
                    AddVariableToNode(UserVariablesNode, v)
                End If
            Next
            UserVariablesNode.Expand()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Either branch keys and labels the node with the qualified name and tags it with that name in
    ''' @[...] form.
    ''' </summary>
    Private Sub AddVariableToNode(ByVal parentNode As TreeNode, ByVal var As Variable)
        If var.SystemVariable Then
            parentNode.Nodes.Add(var.QualifiedName, var.QualifiedName, Constants_NodeIndex, Constants_NodeIndex).Tag = String.Format("@[{0}]", var.QualifiedName)
        Else
            parentNode.Nodes.Add(var.QualifiedName, var.QualifiedName, Constants_NodeIndex, Constants_NodeIndex).Tag = String.Format("@[{0}]", var.QualifiedName)
        End If
    End Sub
#End Region
    ''' <summary>
    ''' The warning label, editor editability and variable tree all follow the checkbox together.
    ''' </summary>
    Private Sub UseQueryCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseQueryCheckbox.CheckedChanged
        QueryWarningLabel.Visible = UseQueryCheckbox.Checked
        SyntaxBoxControl1.ReadOnly = Not UseQueryCheckbox.Checked
        treeViewVariablesFunctions.Enabled = UseQueryCheckbox.Checked
    End Sub

    ''' <summary>
    ''' Shows the statement after variable substitution without sending it, using the same UTC
    ''' setting as Preview.
    ''' </summary>
    Private Sub PreviewSOQLStatement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewSOQLStatement.Click

        Try
            Dim soqlStatement As String = ReplaceVariablesInSql(SyntaxBoxControl1.Document.Text, VariableDispenser, ConvertDateToUTCCheckbox.Checked)

            Dim previewForm As New CopyMessageForm
            previewForm.Text = "SOQL Query Preview"
            previewForm.StripHTML = False
            previewForm.Message = soqlStatement
            previewForm.ShowDialog()
        Catch ex As Exception
            ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub

    Private Sub SyntaxBoxControl1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SyntaxBoxControl1.DragDrop
        ' Only moves focus to the editor after a drop; the Boolean that Focus returns is
        ' discarded.
        Dim dummy As Boolean = SyntaxBoxControl1.Focus
    End Sub

    ''' <summary>
    ''' Resolves the package connection manager for the named runtime connection on this component
    ''' through the shared connection manager helpers.
    ''' </summary>
    Protected Overrides Function GetConnectionManagerFromRuntimeConnection(ByVal runtimeConnectionName As String, ByVal metaData As IDTSComponentMetaData100) As ConnectionManager
        Return ZENMEFEN.TaskFactory.SalesForceConnectionManager.SharedMethods.GetConnectionManagerFromRuntimeCollection(runtimeConnectionName, metaData)
    End Function

    Private Sub SyntaxBoxControl1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SyntaxBoxControl1.GotFocus

    End Sub

    ''' <summary>
    ''' Typing in the editor switches to custom query mode. ReadOnly is also cleared directly, so
    ''' the editor becomes editable whether or not the checkbox change event runs.
    ''' </summary>
    Private Sub SyntaxBoxControl1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SyntaxBoxControl1.KeyDown
        UseQueryCheckbox.Checked = True
        SyntaxBoxControl1.ReadOnly = False
    End Sub
End Class
End Namespace
