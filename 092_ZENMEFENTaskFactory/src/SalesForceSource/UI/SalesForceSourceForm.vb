' Provides the design-time editor for a pipeline source component that reads records from a
' SalesForce.com object with a SOQL query. On load it fills the connection list, restores the
' saved custom properties from the component metadata and builds a tree of package variables that
' can be dragged into the query. Choosing an object fetches its description, cached per object
' name until the connection changes, to generate a SELECT statement or a metadata listing. Preview
' runs the query and turns the relationship XML of each returned record into DataTable columns.
' Save writes the settings back and reinitializes the component metadata over a live connection,
' and each SalesForce call opens a connection that a Finally block closes.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory.UI
Imports ZENMEFEN.TaskFactory.SalesForceConnectionManager
Imports ZENMEFEN.TaskFactory.SalesForce.Service
Imports System.Xml
Imports System.Text


Namespace SalesForceSource.UI
''' <summary>
''' Edits the custom properties of the component instance passed in as metadata, and sets the dialog
''' result to OK only when a save completes without an exception.
''' </summary>
Public Class SalesForceSourceForm
    Inherits BaseForm

#Region "Variables"

    ''' <summary>
    ''' Set by BuildSQLQueryFromObject to one less than the field count of the described object, so
    ''' an object with 12 fields stores 11.
    ''' </summary>
    Private mCurrentFieldCount As Integer = 0
    ''' <summary>
    ''' Object descriptions keyed by object name, filled by GetSObject and cleared when another
    ''' connection manager is chosen, so descriptions fetched over an earlier connection are not
    ''' reused.
    ''' </summary>
    Private mObjectCache As New Dictionary(Of String, DescribeSObjectResult)
    Private mConnections As Connections = Nothing
    Private mVariables As Variables = Nothing
    Private mMetaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Created on the first online save through Instantiate and reused on later saves of the same
    ''' form.
    ''' </summary>
    Private mDesignTimeComponent As CManagedComponentWrapper = Nothing
    Private mDestinationMetaDataTable As DataTable = Nothing
    Private mServiceProvider As IServiceProvider
    ''' <summary>
    ''' While True, the object combo's selection handler returns at once, so selecting the saved
    ''' object during loading cannot replace the saved query with a generated one.
    ''' </summary>
    Private isLoadingForm As Boolean = False


    'treeview globals
    Private Const EXPANDEDNODEIMAGEINDEXID As Integer = 36

    ''' <summary>
    ''' Indexes into the tree view's image list; folders and variable leaves use different images.
    ''' </summary>
    Private Const NONEXPANDEDNODEIMAGEINDEXID As Integer = 35
    Private Const VARIABLEIMAGEINDEXID As Integer = 34

    ''' <summary>
    ''' Extra item in the connection combo; choosing it opens the new-connection dialog instead of
    ''' selecting a manager.
    ''' </summary>
    Private Const CREATE_SALESFORCE_CONNECTION As String = "<Create New SalesForce.com Connection...>"


#End Region

#Region "Methods"
    ''' <summary>
    ''' DirectCast throws InvalidCastException if Connect returns anything other than the service
    ''' proxy, and each caller's Catch block reports that as a message.
    ''' </summary>
    Private Function GetSForceService(ByVal connection As SalesForceConnection) As SforceService
        Return DirectCast(connection.Connect(), SforceService)
    End Function

    ''' <summary>
    ''' The getter always returns the same topic key and the setter discards whatever is assigned.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-salesforcesource"
        End Get
        Set(ByVal value As String)

        End Set
    End Property


#End Region

#Region "Constructor"
    ''' <summary>
    ''' The constructor stores the designer's connections, variables, metadata and service provider
    ''' that every later handler reads, and shows any setup failure in a message box instead of
    ''' throwing, so the designer still gets a form.
    ''' </summary>
    Public Sub New(ByVal connections As Connections, _
                             ByVal variables As Variables, _
                             ByVal metaData As IDTSComponentMetaData100, _
                             ByVal serviceProvider As IServiceProvider)

        'Skin Form to match Visual Studio
        Try
            ' The skin is applied before InitializeComponent so the controls created next pick it
            ' up; a failure is swallowed and the form opens with the default look.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try


        InitializeComponent()
        ' The arguments are only stored after InitializeComponent, which must run first because
        ' the syntax box is touched in the same block.
        Try
            'store the arguments in the member variables
            mConnections = connections
            mVariables = variables
            mMetaData = metaData
            mServiceProvider = serviceProvider

            'load the controls
            ControlsHelper.LoadSyntaxBox(String.Empty, Me.SyntaxBoxControl1, "ZENMEFEN.TaskFactory.SQLServer7_SQL.syn", True, True)
            ' The query box starts read-only; UseQueryCheckbox_CheckedChanged and
            ' SyntaxBoxControl1_KeyDown are the handlers that make it editable.
            Me.SyntaxBoxControl1.ReadOnly = True

        Catch ex As System.Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Lists the queryable object names returned by describeGlobal in the object combo, leaving out
    ''' objects the component could not read through a query. Errors, including a null object array,
    ''' become information messages instead of exceptions. The Finally block closes the connection
    ''' and hides the loading indicator on every path, the early Exit Sub included.
    ''' </summary>
    Private Sub FillObjectComboBox(ByVal connectionManager As ConnectionManager)

        ShowLoading(String.Empty, "Loading SalesForce Objects...")
        Dim salesForceConnection As SalesForceConnection = Nothing

        Try

            salesForceConnection = ZENMEFEN.TaskFactory.SalesForceConnectionManager.SharedMethods.GetConnectionFromConnectionManager(connectionManager)

            'clear out any existing items
            Me.ObjectComboBox.Properties.Items.Clear()
            ' The items were cleared just before this call, so a failed or empty describe leaves
            ' the combo with no items instead of a stale list.
            Dim describeGlobalResults As DescribeGlobalResult = Me.GetSForceService(salesForceConnection).describeGlobal

            'make sure there's metadata
            If describeGlobalResults.sobjects Is Nothing Then
                MessageHandler.ShowMessage("Unable to retrieve tables. Check the server url to verify it is correct.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                ' Leaving from inside the Try still runs the Finally block, so the connection is
                ' closed and the loading indicator hidden.
                Exit Sub
            End If

            For j As Integer = 0 To describeGlobalResults.sobjects.Length - 1
                'Only add the object if it's queryable
                If describeGlobalResults.sobjects(j).queryable Then
                    Me.ObjectComboBox.Properties.Items.Add(describeGlobalResults.sobjects(j).name)
                End If
            Next


        Catch ex As Exception
            Dim errorString As String = "Could not load objects: " + ex.Message
            MessageHandler.ShowMessage(errorString, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Finally
            If salesForceConnection IsNot Nothing Then
                salesForceConnection.Close()
            End If

            HideLoading()
        End Try


    End Sub

    ''' <summary>
    ''' Writes a plain-text report of an object and its fields into the metadata page. Flags are
    ''' written only when True, so a missing line means False; length, scale, precision and digits
    ''' appear only when greater than zero; picklist values are listed only for picklist fields and
    ''' referenced object names only for reference fields.
    ''' </summary>
    Private Sub describeSObject(ByVal objectType As String)
        ' GetSObject has already shown a message and returned Nothing on failure, so the report is
        ' left as it was.
        Dim x As DescribeSObjectResult = Me.GetSObject(objectType)
        If x Is Nothing Then
            Exit Sub
        End If

        Me.MetaDataTextbox.Text = String.Empty

        ' 500 is only the starting capacity; the builder grows as needed for objects with many
        ' fields.
        Dim s As New System.Text.StringBuilder(500)

        'add object-level properties
        s.Append("Object Name: " & x.name & vbCrLf)
        If x.custom Then
            s.Append("Custom Object" & vbCrLf)
        End If
        If x.label IsNot Nothing Then
            s.Append("Label: " & x.label & vbCrLf)
        End If
        If x.activateable Then
            s.Append("Activateable" & vbCrLf)
        End If
        If x.createable Then
            s.Append("Createable" & vbCrLf)
        End If
        If x.deletable Then
            s.Append("Deleteable" & vbCrLf)
        End If
        If x.queryable Then
            s.Append("Queryable" & vbCrLf)
        End If
        If x.replicateable Then
            s.Append("Replicateable" & vbCrLf)
        End If
        If x.retrieveable Then
            s.Append("Retrieveable" & vbCrLf)
        End If
        If x.searchable Then
            s.Append("Searchable" & vbCrLf)
        End If
        If x.undeletable Then
            s.Append("Undeleteable" & vbCrLf)
        End If
        If x.updateable Then
            s.Append("Updateable" & vbCrLf)
        End If

        'loop through fields
        For j As Integer = 0 To x.fields.Length - 1
            ' Each field gets a block of lines, and the blank line appended after the flags
            ' separates it from the next field.
            Dim field As Field = x.fields(j)
            s.Append("Field name: " & field.name & vbCrLf)
            s.Append(vbTab & "Field Label: " & field.label & vbCrLf)
            If field.nameField Then
                s.Append(vbTab & "This is a name field." & vbCrLf)
            End If
            If field.restrictedPicklist Then
                s.Append("This is a RESTRICTED picklist field." & vbCrLf)
            End If
            s.Append(vbTab & "Type is: " & field.type.ToString & vbCrLf)
            If field.length > 0 Then
                s.Append(vbTab & "Length: " & field.length & vbCrLf)
            End If
            If field.scale > 0 Then
                s.Append(vbTab & "Scale: " & field.scale & vbCrLf)
            End If
            If field.precision > 0 Then
                s.Append(vbTab & "Precision: " & field.precision & vbCrLf)
            End If
            If field.digits > 0 Then
                s.Append(vbTab & "Digits: " & field.digits & vbCrLf)
            End If
            If field.custom Then
                s.Append(vbTab & "This is a custom field." & vbCrLf)
            End If
            If field.nillable Then
                s.Append(vbTab & "Can be nulled." & vbCrLf)
            End If
            If field.createable Then
                s.Append(vbTab & "Createable" & vbCrLf)
            End If
            If field.filterable Then
                s.Append(vbTab & "Filterable" & vbCrLf)
            End If
            If field.updateable Then
                s.Append(vbTab & "Updateable" & vbCrLf)
            End If

            ' Only picklist and reference fields carry value lists worth printing here; the other
            ' types skip both loops.
            If field.type.Equals(fieldType.picklist) Then
                s.Append(vbTab & "Picklist Values" & vbCrLf)
                For k As Integer = 0 To field.picklistValues.Length - 1
                    s.Append(vbTab & vbTab & field.picklistValues(k).value & vbCrLf)
                Next
            End If

            If field.type.Equals(fieldType.reference) Then
                s.Append(vbTab & "Can reference these objects:" & vbCrLf)
                For k As Integer = 0 To field.referenceTo.Length - 1
                    s.Append(vbTab & vbTab & field.referenceTo(k) & vbCrLf)
                Next
            End If


            s.Append(vbCrLf)
        Next

        ' The text box is filled once with the whole report, after being emptied at the start.
        Me.MetaDataTextbox.Text = s.ToString
    End Sub

    ''' <summary>
    ''' Returns the cached description when present. Otherwise it connects through the manager named
    ''' in the connection combo, calls describeSObject and caches the result. A failure shows a
    ''' message and returns Nothing without caching, so the next call tries again. On a cache hit no
    ''' connection is opened, the variable stays Nothing and the Finally block does nothing.
    ''' </summary>
    Private Function GetSObject(ByVal objectName As String) As DescribeSObjectResult
        Dim salesForceConnection As SalesForceConnection = Nothing

        Try
            If mObjectCache.ContainsKey(objectName) Then
                Return mObjectCache(objectName)
            Else
                salesForceConnection = ZENMEFEN.TaskFactory.SalesForceConnectionManager.SharedMethods.GetConnectionFromConnectionManager(GetConnectionManagerByName(Me.ConnectionComboBox.EditValue.ToString, mConnections))
                Dim describeSObjectResults As DescribeSObjectResult = Me.GetSForceService(salesForceConnection).describeSObject(objectName)
                ' Add cannot meet a duplicate key here because the name was just checked as
                ' absent, and the cache is only filled on this form's UI thread.
                mObjectCache.Add(objectName, describeSObjectResults)
                Return describeSObjectResults
            End If

        Catch ex As Exception
            MessageHandler.ShowMessage("Could not retrieve metadata for " & objectName & ". Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Return Nothing
        Finally
            If salesForceConnection IsNot Nothing Then
                salesForceConnection.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Replaces the query text with a SOQL SELECT of every field except base64 ones. For object
    ''' Account with fields Id, Name and a base64 field Logo, fieldList becomes tab Id, comma, line
    ''' break, tab Name, and the text reads SELECT, Id, Name, FROM Account across separate lines.
    ''' The box stays read-only unless the custom query option is checked. If the description cannot
    ''' be fetched the existing query is left untouched.
    ''' </summary>
    Private Sub BuildSQLQueryFromObject(ByVal objectType As String)

        Dim x As DescribeSObjectResult = Me.GetSObject(objectType)
        If x Is Nothing Then
            Exit Sub
        End If

        'reset the syntaxbox
        ControlsHelper.LoadSyntaxBox(String.Empty, Me.SyntaxBoxControl1, String.Empty, False, False)

        'build a new query using the column names from the selected object    
        Dim sqlFormat As String = "SELECT " & vbCrLf & " {0} " & vbCrLf & " FROM " & vbCrLf & vbTab & "{1}"

        ' Built by concatenation; with one field the result is just a tab and that field's name,
        ' with no separator.
        Dim fieldList As String = String.Empty
        Me.mCurrentFieldCount = x.fields.Length - 1
        For j As Integer = 0 To x.fields.Length - 1
            Dim field As Field = x.fields(j)
            'the API gives us ALL of the fields, including results, base64, etc
            ' We need to handle these properly or modify the query here
            If field.type <> fieldType.base64 Then
                ' The separator goes before every field except the first one kept, so no trailing
                ' comma appears even when the last field is a skipped base64 field.
                If fieldList.Length > 0 Then
                    fieldList += ", " & vbCrLf
                End If
                fieldList += vbTab & field.name
            End If
        Next

        ControlsHelper.LoadSyntaxBox(String.Format(sqlFormat, fieldList, x.name), Me.SyntaxBoxControl1, String.Empty, False, False)
        ' The read-only state is set again after the syntax box is loaded so it follows the
        ' checkbox whatever LoadSyntaxBox did to the control.
        Me.SyntaxBoxControl1.ReadOnly = Not (Me.UseQueryCheckbox.Checked)


    End Sub
#End Region

#Region "Events"

    ''' <summary>
    ''' Scales the font for the screen DPI, then loads connections, saved properties, header text,
    ''' icon and the variable tree while isLoadingForm suppresses the object combo handler. With
    ''' DpiX 96 an 8.25 point font becomes 8.25 * 125 / 96, about 10.74 points; at 120 DPI the font
    ''' is left as it is.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'set form dpi
            Dim g As Graphics = Me.CreateGraphics
            If g.DpiX <> 120 Then
                Me.Font = New Font(Me.Font.FontFamily, Me.Font.Size * 125 / g.DpiX)
            End If
            ' The Graphics object was created only to read DpiX and is disposed at once.
            g.Dispose()
            isLoadingForm = True
            ' Passes the manager ID saved in the component metadata and the creation item text,
            ' which ConnectionComboBox_SelectedIndexChanged recognizes later.
            LoadConnectionManagers("SALESFORCE", Me.ConnectionComboBox, mConnections, GetConnectionManagerID("SALESFORCE", mMetaData), CREATE_SALESFORCE_CONNECTION, False)
            LoadCustomProperties()
            TaskNameLabel.Text = "SalesForce.com Source"
            TaskDescriptionLabel.Text = "Configure the properties below to retrieve data from a SalesForce.com object"
            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("SalesforceSource_small"), System.Drawing.Image)
            ' The tree is built last from mVariables, which the constructor stored.
            PopulateVariablesTreeView()
            isLoadingForm = False
        Catch ex As System.Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub
    ''' <summary>
    ''' Copies six custom properties into the controls. The saved object name becomes the combo's
    ''' only item, so the form shows it without contacting SalesForce, and ObjectComboBox_Click
    ''' loads the full list later.
    ''' </summary>
    Private Sub LoadCustomProperties()

        ' Normalizes line breaks to CRLF: the text a CRLF b LF c first becomes a LF b LF c and
        ' then a CRLF b CRLF c; replacing LF alone would have turned an existing CRLF into CR CR
        ' LF.
        ControlsHelper.LoadSyntaxBox(mMetaData.CustomPropertyCollection("QueryStatement").Value.ToString.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf), Me.SyntaxBoxControl1, String.Empty, False, False)
        If mMetaData.CustomPropertyCollection("SalesForceObjectName").Value.ToString.Length > 0 Then
            Me.ObjectComboBox.Properties.Items.Add(mMetaData.CustomPropertyCollection("SalesForceObjectName").Value)
            ' Selecting index 0 raises SelectedIndexChanged, which is ignored because Form1_Load
            ' has set isLoadingForm, so the saved query just loaded stays in place.
            Me.ObjectComboBox.SelectedIndex = 0
        End If
        Me.IncludeDeletedCheckbox.Checked = Convert.ToBoolean(mMetaData.CustomPropertyCollection("IncludeDeleted").Value)
        Me.UseQueryCheckbox.Checked = Convert.ToBoolean(mMetaData.CustomPropertyCollection("UseQuery").Value)
        ' The round trip through Int32 makes the box show the stored number in plain integer form.
        Me.BatchSizeTextbox.Text = (Convert.ToInt32(mMetaData.CustomPropertyCollection("BatchSize").Value)).ToString
        Me.ConvertDateToUTCCheckbox.Checked = Convert.ToBoolean(mMetaData.CustomPropertyCollection("ConvertDatesToUTC").Value)
    End Sub

    ''' <summary>
    ''' Choosing another object regenerates the query from that object's fields and discards any
    ''' custom text in the box, except while loading, and does nothing when no item is selected.
    ''' </summary>
    Private Sub ComboBoxEdit1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObjectComboBox.SelectedIndexChanged
        Try
            'make sure we're not in the process of loading the form
            If isLoadingForm = True Then
                Exit Sub
            End If

            'Check selected column
            If Me.ObjectComboBox.SelectedItem Is Nothing Then
                Exit Sub
            End If

            Me.BuildSQLQueryFromObject(Me.ObjectComboBox.SelectedItem.ToString)
        Catch ex As System.Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the current query with variables substituted and shows up to PreviewRowsTextbox rows in
    ''' the grid. The server batch size is set to the preview count so the first page is about that
    ''' size. Offline packages and an empty query stop before any connection is made, and every
    ''' failure, including non-numeric preview text, becomes one information message.
    ''' </summary>
    Private Sub PreviewButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewButton.Click
        If Me.SyntaxBoxControl1.Document.Text.Trim.Length = 0 Then
            Exit Sub
        End If

        'Get connectionManager to use for objects
        If (IsPackageInOfflineMode(GetConnectionManagerByName(Me.ConnectionComboBox.SelectedItem.ToString, mConnections))) Then
            MessageHandler.ShowMessage("This package is in offline mode. Queries cannot be run.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End If

        Dim salesForceConnection As SalesForceConnection = Nothing

        Try

            salesForceConnection = ZENMEFEN.TaskFactory.SalesForceConnectionManager.SharedMethods.GetConnectionFromConnectionManager(GetConnectionManagerByName(Me.ConnectionComboBox.EditValue.ToString, mConnections))

            Dim service As SforceService = Me.GetSForceService(salesForceConnection)
            Dim previewRows As Integer = System.Convert.ToInt32(Me.PreviewRowsTextbox.Text)
            ' A fresh QueryOptions is set on the service for each preview, so the batch size
            ' always matches the current preview count.
            service.QueryOptionsValue = New QueryOptions
            service.QueryOptionsValue.batchSize = previewRows
            service.QueryOptionsValue.batchSizeSpecified = True

            'empty the previous rows
            If Me.DataGridView1.DataSource IsNot Nothing Then
                DirectCast(Me.DataGridView1.DataSource, DataTable).Clear()
            End If
            Me.DataGridView1.DataSource = Nothing

            Dim queryResults As QueryResult
            ' Variables are substituted with the form's UTC setting, the same way
            ' PreviewSOQLStatement_Click does it.
            Dim sqlWithVariablesReplaced = (SharedMethods.ReplaceVariablesInSql(Me.SyntaxBoxControl1.Document.Text, mVariables, Me.ConvertDateToUTCCheckbox.Checked))
            ' queryAll also returns deleted and archived records, while query returns only current
            ' ones.
            If Me.IncludeDeletedCheckbox.Checked Then
                queryResults = service.queryAll(sqlWithVariablesReplaced)
            Else
                queryResults = service.query(sqlWithVariablesReplaced)
            End If

            ' size is the total count reported by the server; zero shows a message and leaves the
            ' grid with no data source.
            If queryResults.size > 0 Then
                Me.DataGridView1.DataSource = BuildTableFromQueryResults(service, previewRows, sqlWithVariablesReplaced, queryResults)
            Else
                MessageHandler.ShowMessage("No rows were returned", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End If

        Catch ex As System.Exception
            MessageHandler.ShowMessage(String.Format("Failed to execute query succesfully, error message was: {0}", ex.Message), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Finally
            If salesForceConnection IsNot Nothing Then
                salesForceConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Builds an all-string DataTable from the returned records, following queryMore until the
    ''' server reports done or previewRows rows have been added. The Exit Do leaves both the record
    ''' loop and the page loop at once. Each dictionary value has to equal the ordinal of its
    ''' DataTable column, because BuildPreviewTableRow writes values by that number.
    ''' </summary>
    Private Function BuildTableFromQueryResults(ByVal service As SforceService, ByVal previewRows As Integer, ByVal sqlWithVariablesReplaced As String, ByVal queryResults As QueryResult) As DataTable
        Dim dt As New DataTable
        ' Columns are taken from the first record, and a later record whose relationship fields
        ' give other names adds its new columns before its row is filled, because
        ' BuildPreviewTableRow indexes the dictionary directly and an unknown name throws.
        Dim columnNameDictionary As Dictionary(Of String, Integer) = BuildColumnNameDictionary(queryResults.records(0).Any, sqlWithVariablesReplaced)

        'setup all the columns for the dataset
        For Each col As String In columnNameDictionary.Keys
            dt.Columns.Add(col)
        Next

        ' The counter spans pages, so the limit counts records over all pages fetched, not per
        ' page.
        Dim rowsAddedToPreview As Integer = 0
        Dim queryMoreRows As Boolean = False
        ' The flag is set only after the last page, and the loop ends when it is True.
        Do Until queryMoreRows
            For Each record As sObject In queryResults.records
                ' The names are computed again for each record; Nothing comes back when the record
                ' has no elements, and its row is then left empty.
                Dim recordColumns As Dictionary(Of String, Integer) = BuildColumnNameDictionary(record.Any, sqlWithVariablesReplaced)
                If recordColumns IsNot Nothing Then
                    For Each col As String In recordColumns.Keys
                        If Not columnNameDictionary.ContainsKey(col) Then
                            ' The new entry's value is the dictionary count before adding, which
                            ' matches the ordinal of the column added next, since both grow
                            ' together.
                            columnNameDictionary.Add(col, columnNameDictionary.Count)
                            dt.Columns.Add(col)
                        End If
                    Next
                End If
                Dim dataRow As DataRow = dt.NewRow
                BuildPreviewTableRow(record.Any, sqlWithVariablesReplaced, columnNameDictionary, dataRow)
                dt.Rows.Add(dataRow)
                rowsAddedToPreview += 1

                ' With previewRows 50 and a first page of 200 records, the method returns after
                ' the 50th record without calling queryMore.
                If rowsAddedToPreview >= previewRows Then
                    Exit Do
                End If
            Next

            If queryResults.done Then
                queryMoreRows = True
            Else
                ' The query locator continues the same server-side result set with the next page.
                queryResults = service.queryMore(queryResults.queryLocator)
            End If
        Loop

        Return dt
    End Function

    ''' <summary>
    ''' Maps each column name found in one record's field elements to a running ordinal. Plain
    ''' elements use their local name. An element with several children and no records child is
    ''' first tried as a relationship, giving compound names such as Contact.LastName; if that gives
    ''' nothing it falls back to its local name. A repeated name keeps its first ordinal. A null
    ''' element array or a blank query returns Nothing.
    ''' </summary>
    Private Function BuildColumnNameDictionary(ByVal xmlElements As Xml.XmlElement(), ByVal query As String) As Dictionary(Of String, Integer)
        If xmlElements Is Nothing Then Return Nothing
        If String.IsNullOrEmpty(query.Trim()) Then Return Nothing

        Dim columnNameDictionary As New Dictionary(Of String, Integer)
        ' Lower-casing lets relationship names match the query text whatever case either was
        ' written in.
        Dim queryText As String = query.ToLower
        Dim columnIndex As Integer = 0

        For Each element As System.Xml.XmlElement In xmlElements
            If element.ChildNodes Is Nothing Then
                Continue For
            ElseIf element.ChildNodes.Count > 1 AndAlso element("records") Is Nothing Then
                'could either be Parent to Child reln, records from parent to child reln, or a parent-to-child-to-parent reln
                'parent-to-child parent reln, since it looks like:
                '<sf:foo><sf:bar/><sf:baz/> </sf:foo>

                'records from parent-to-child or parent-to-child-to-parent reln, since it looks like:
                '<sf:foo><records><sf:bar/><sf:baz/></records></sf:foo>

                'first, try treating it as parent-to-child-to-parent reln
                Dim fieldInfo As IDictionary(Of String, String) = GetChildParentRelationshipFieldInfo(element, queryText)

                ' For an element with an sf:type child of Contact and children Id and LastName,
                ' and a query containing contact.lastname, only Contact.LastName is added; Id
                ' appears only if contact.id is also in the query.
                If fieldInfo IsNot Nothing AndAlso fieldInfo.Count > 0 Then
                    'it was a parent-to-child-to-parent relationship
                    'this is a field fetched from the parent of the child and is in the form of "childobjname.parentobjfieldname"
                    For Each compoundColumnName As String In fieldInfo.Keys
                        If Not columnNameDictionary.ContainsKey(compoundColumnName) Then
                            columnNameDictionary.Add(compoundColumnName, columnIndex)
                            columnIndex += 1
                        End If
                    Next
                ElseIf Not columnNameDictionary.ContainsKey(element.LocalName) Then
                    'Not a parent-to-child-to-parent reln
                    columnNameDictionary.Add(element.LocalName, columnIndex)
                    columnIndex += 1
                End If
            ElseIf Not columnNameDictionary.ContainsKey(element.LocalName) Then
                columnNameDictionary.Add(element.LocalName, columnIndex)
                columnIndex += 1
            End If


        Next

        ' Ordinals start at 0 and follow the order in which names were first met, which is the
        ' order BuildTableFromQueryResults adds the columns in.
        Return columnNameDictionary
    End Function

    ''' <summary>
    ''' Fills one row by going through the same three cases as BuildColumnNameDictionary, so every
    ''' name it looks up matches a key that method produced for the same record. A name missing from
    ''' the dictionary makes the indexer throw KeyNotFoundException, which is why the caller adds
    ''' each record's new columns first. Any null or blank argument leaves the row untouched.
    ''' </summary>
    Private Sub BuildPreviewTableRow(ByVal xmlElements As Xml.XmlElement(), ByVal query As String, ByVal columnNameDictionary As Dictionary(Of String, Integer), ByRef row As DataRow)
        If xmlElements Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(query.Trim()) Then Exit Sub
        If columnNameDictionary Is Nothing Then Exit Sub
        If row Is Nothing Then Exit Sub


        For Each element As System.Xml.XmlElement In xmlElements
            If element.ChildNodes Is Nothing Then
                Continue For
            ElseIf element.ChildNodes.Count > 1 AndAlso element("records") Is Nothing Then
                'could either be Parent to Child reln, records from parent to child reln, or a parent-to-child-to-parent reln
                'parent-to-child parent reln, since it looks like:
                '<sf:foo><sf:bar/><sf:baz/> </sf:foo>

                'records from parent-to-child or parent-to-child-to-parent reln, since it looks like:
                '<sf:foo><records><sf:bar/><sf:baz/></records></sf:foo>
                Dim fieldInfo As IDictionary(Of String, String) = GetChildParentRelationshipFieldInfo(element, query)

                ' An empty result falls back to the element's own local name as a single column.
                If fieldInfo IsNot Nothing AndAlso fieldInfo.Count > 0 Then
                    For Each kvp As KeyValuePair(Of String, String) In fieldInfo
                        Dim columnName As String = kvp.Key
                        Dim columnValue As String = kvp.Value

                        ' Relationship values are written under their compound name, one column
                        ' per referenced field.
                        Dim columnIndex As Integer = columnNameDictionary(columnName)
                        row(columnIndex) = columnValue
                    Next
                Else
                    ' A single-name array makes GetFieldValue read this element itself instead of
                    ' going into its children.
                    Dim columnValue As String = GetFieldValue(element, {element.LocalName})
                    Dim columnIndex As Integer = columnNameDictionary(element.LocalName)
                    row(columnIndex) = columnValue
                End If
            Else
                Dim columnValue As String = GetFieldValue(element, {element.LocalName})
                Dim columnIndex As Integer = columnNameDictionary(element.LocalName)
                row(columnIndex) = columnValue
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns compound column names and values for a relationship element, or Nothing when it
    ''' lacks an xsi:type attribute or an sf:type child. The attribute is looked up by its qualified
    ''' name, so only the xsi prefix is found. Each other child whose type-dot-name appears in the
    ''' query, compared lower-case as a plain substring test, is added with its InnerText; a
    ''' repeated child name keeps the first value.
    ''' </summary>
    Private Function GetChildParentRelationshipFieldInfo(ByVal element As Xml.XmlElement, ByVal query As String) As IDictionary(Of String, String)
        If element.Attributes("xsi:type") Is Nothing Then Return Nothing 'not a parent-to-child reln

        Dim parentOrChildObjType As String = String.Empty

        For Each childElement As System.Xml.XmlElement In element.ChildNodes
            If childElement.Name = "sf:type" Then
                ' Only the first sf:type child counts; its text becomes the prefix of every
                ' compound name.
                parentOrChildObjType = childElement.InnerText
                Exit For
            End If
        Next

        If String.IsNullOrEmpty(parentOrChildObjType.Trim()) Then
            'no sf:type info, so this is not a recognized parent-child relationship
            Return Nothing
        End If

        'Parent-child-parent relationship data is in the form of "childobjname.parentobjfieldname:<fieldvalue>".
        'We return both childobjname.parentobjfieldname in the key and fieldvalue in the value part of dictionary.
        Dim fieldInfo As New Dictionary(Of String, String)
        ' With a blank query the text is empty and no compound name can match, since each contains
        ' at least a dot, so an empty dictionary comes back and callers fall back to the element's
        ' own name.
        Dim lowerCaseQueryText As String = CStr(IIf(Not String.IsNullOrEmpty(query.Trim()), query.ToLower(), String.Empty))

        'for each child element, add its info to dictionary
        For Each childElement As System.Xml.XmlElement In element.ChildNodes
            Dim compoundFieldName As String = parentOrChildObjType & "." & childElement.LocalName
            Dim lowerCaseCompoundFieldName As String = CStr(IIf(Not String.IsNullOrEmpty(compoundFieldName.Trim()), compoundFieldName.ToLower(), String.Empty))

            ' sf:type is left out because it names the related object, not a field read from it.
            If childElement.Name <> "sf:type" AndAlso Not fieldInfo.ContainsKey(compoundFieldName) AndAlso lowerCaseQueryText.Contains(lowerCaseCompoundFieldName) Then
                fieldInfo.Add(compoundFieldName, childElement.InnerText)
            End If
        Next

        Return fieldInfo
    End Function

    ''' <summary>
    ''' Returns the text of a field element. Entries after the first in columnName name child
    ''' elements to step into, looked up in the element's own namespace, and the first entry is not
    ''' used for lookup. Callers in this form always pass one name, so no stepping happens. A
    ''' missing child makes the indexer return Nothing, and the attribute read that follows then
    ''' throws.
    ''' </summary>
    Private Function GetFieldValue(ByVal fieldElement As Xml.XmlElement, ByVal columnName As String()) As String

        'if the columnName variable is of type string() - then its a parent-child-parent relationship
        'the code hit this time and time again counting on the fact that there would be just one field
        'Since it goes one level deep. (i.e. fieldname = {"Parent.Name"}
        'I changed this to handle any level deep.  It resets the fieldElement to point to the 
        'the actual xmlElement of the parent.  So if Parent.Name is the columnName value then 
        'it will now point to not fieldElement(name) but fieldElement(Parent)"
        If columnName.Length > 1 Then
            Dim ns As String = fieldElement.NamespaceURI
            For iCount As Integer = 1 To columnName.Length - 1
                fieldElement = fieldElement(columnName(iCount), ns)
            Next
        End If

        ' A nested QueryResult element, as returned for a child subquery, is turned into the
        ' concatenated markup of its records children instead of its text.
        If fieldElement.Attributes("xsi:type") IsNot Nothing AndAlso fieldElement.Attributes("xsi:type").InnerText = "QueryResult" Then
            ' The XPath needs prefixes bound to the namespace URIs used in the response; the
            ' manager is built on the owner document's name table.
            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(fieldElement.OwnerDocument.NameTable)
            nsmgr.AddNamespace("sf", "urn:sobject.partner.soap.sforce.com")
            nsmgr.AddNamespace("tns", "urn:partner.soap.sforce.com")
            Dim resultRecords As XmlNodeList = fieldElement.SelectNodes("tns:records", nsmgr)
            Dim sb As New StringBuilder()

            For Each resultRecord As XmlNode In resultRecords
                sb.Append(resultRecord.OuterXml)
            Next

            Return sb.ToString()
        ElseIf fieldElement.ChildNodes.Count > 1 Then
            Return fieldElement.InnerXml
        Else
            Return fieldElement.InnerText
        End If
    End Function

    ''' <summary>
    ''' Page index 1 is the metadata page. With no object selected, only a switch to that page shows
    ''' a message; with one selected the report is rebuilt each time that page opens, served from
    ''' mObjectCache after the first fetch.
    ''' </summary>
    Private Sub XtraTabControl1_SelectedPageChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControl1.SelectedPageChanged

        Try
            If Me.ObjectComboBox.SelectedItem Is Nothing Then
                If Me.XtraTabControl1.SelectedTabPageIndex = 1 Then
                    MessageHandler.ShowMessage("Object Metadata is only available when a SalesForce Object is selected.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                End If
                Exit Sub
            End If

            If Me.XtraTabControl1.SelectedTabPageIndex = 1 Then
                Me.describeSObject(Me.ObjectComboBox.SelectedItem.ToString)
            End If
        Catch ex As System.Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the box until it holds a whole number of zero or more; non-numeric
    ''' text and negative values are both rejected.
    ''' </summary>
    Private Sub PreviewRowsTextbox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PreviewRowsTextbox.Validating
        Dim parsedValue As Integer = 0
        If Not Integer.TryParse(Me.PreviewRowsTextbox.Text, parsedValue) Then
            e.Cancel = True
        Else
            If parsedValue < 0 Then
                e.Cancel = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Checks in turn for a connection, query text, an object and a batch size from 1 to 2000, with
    ''' a blank size becoming 500. Offline, only the four option properties are saved and the dialog
    ''' still closes with OK. Online it also saves the query, object name and connection manager,
    ''' runs the query once as a check and reinitializes the component metadata. Any exception
    ''' leaves the dialog open with a message.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Dim salesForceConnection As SalesForceConnection = Nothing

        'check for connection selected
        Try
            ' The placeholder item means no manager was chosen.
            If Me.ConnectionComboBox.SelectedItem.ToString() = SelectConnectionManager Then
                MessageHandler.ShowMessage("Please select a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If Me.SyntaxBoxControl1.Document.Text.Trim.Length = 0 Then
                MessageHandler.ShowMessage("Please select an object to create a query or create a custom query.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            ' An object is required even for a custom query; the message asks for the first object
            ' it references.
            If Me.ObjectComboBox.SelectedItem Is Nothing Then
                MessageHandler.ShowMessage("Please select an object. This is required to retrieve the metadata. If you're using a join statement, please select the first object referenced in the query.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If Me.BatchSizeTextbox.Text.Trim.Length() = 0 Then
                Me.BatchSizeTextbox.Text = "500"
            Else
                Dim batchSizeVal As Integer = 0
                If Not Integer.TryParse(Me.BatchSizeTextbox.Text, batchSizeVal) Then
                    MessageHandler.ShowMessage("Please enter a batch size between 1 and 2000.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                ElseIf (batchSizeVal < 1) OrElse (batchSizeVal > 2000) Then
                    MessageHandler.ShowMessage("Please enter a batch size between 1 and 2000.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                End If
            End If

            Dim isOffline As Boolean = IsPackageInOfflineMode(GetConnectionManagerByName(Me.ConnectionComboBox.SelectedItem.ToString, mConnections))
            If isOffline Then
                MessageHandler.ShowMessage("This package is in offline mode. No changes to the column or object metadata will be saved because the metadata cannot be built without a valid connection to salesforce.com.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End If

            'save query and variable mappings to task
            mMetaData.CustomPropertyCollection("IncludeDeleted").Value = Me.IncludeDeletedCheckbox.Checked
            mMetaData.CustomPropertyCollection("UseQuery").Value = Me.UseQueryCheckbox.Checked
            ' The conversion cannot fail here because blank text was replaced and any other text
            ' was parsed and range-checked above.
            mMetaData.CustomPropertyCollection("BatchSize").Value = Convert.ToInt32(Me.BatchSizeTextbox.Text)
            mMetaData.CustomPropertyCollection("ConvertDatesToUTC").Value = Me.ConvertDateToUTCCheckbox.Checked

            ' Offline, the query, object name and connection manager are kept as they were,
            ' because metadata cannot be rebuilt without a connection.
            If Not isOffline Then

                mMetaData.CustomPropertyCollection("QueryStatement").Value = Me.SyntaxBoxControl1.Document.Text
                If Not Me.ObjectComboBox.SelectedItem Is Nothing Then
                    mMetaData.CustomPropertyCollection("SalesForceObjectName").Value = Me.ObjectComboBox.SelectedItem.ToString
                End If

                'Save the Connection Manager ID
                SaveConnectionManager(mConnections.Item(Me.ConnectionComboBox.SelectedItem.ToString), "SALESFORCE", mMetaData)

                'Get the correct meta data
                salesForceConnection = ZENMEFEN.TaskFactory.SalesForceConnectionManager.SharedMethods.GetConnectionFromConnectionManager(GetConnectionManagerByName(Me.ConnectionComboBox.EditValue.ToString, mConnections))
                Dim service As SforceService = Me.GetSForceService(salesForceConnection)

                service.QueryOptionsValue = New QueryOptions
                ' A batch size of 1 keeps the check run small; the result itself is not read
                ' afterwards.
                service.QueryOptionsValue.batchSize = 1
                service.QueryOptionsValue.batchSizeSpecified = True

                Dim result As QueryResult
                ' Variables are substituted with the UTC option off; a query that fails to run
                ' throws here, and the Catch leaves the dialog open before any metadata is
                ' rebuilt.
                Dim sqlWithVariablesReplaced As String = SharedMethods.ReplaceVariablesInSql(Me.SyntaxBoxControl1.Document.Text, mVariables, False)
                If Me.IncludeDeletedCheckbox.Checked Then
                    result = service.queryAll(sqlWithVariablesReplaced)
                Else
                    result = service.query(sqlWithVariablesReplaced)
                End If

                result.done = True

                If (mDesignTimeComponent Is Nothing) Then
                    ' Instantiate gives the design-time interface of this component, which is
                    ' needed to call ReinitializeMetaData.
                    mDesignTimeComponent = mMetaData.Instantiate()
                End If

                ' Connections are acquired so the component can reach SalesForce while rebuilding
                ' its metadata, and the inner Finally releases them even when the rebuild throws.
                mDesignTimeComponent.AcquireConnections(Nothing)
                Try
                    mDesignTimeComponent.ReinitializeMetaData()
                Finally
                    mDesignTimeComponent.ReleaseConnections()
                End Try

            End If
            ' Setting DialogResult closes the modal form with OK, and only after the properties
            ' and metadata are written.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As System.Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Finally
            If salesForceConnection IsNot Nothing Then
                salesForceConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Choosing the creation item opens the designer's new-connection dialog through
    ''' IDtsConnectionService; the first manager created is saved, added and selected, and a
    ''' cancelled dialog reselects index 0. Choosing a real manager saves its ID, clears the
    ''' description cache, enables the object, query and tab controls and offers to rebuild the
    ''' query for the current object.
    ''' </summary>
    Private Sub ConnectionComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectionComboBox.SelectedIndexChanged
        Try

            If Not Me.ConnectionComboBox.SelectedItem Is Nothing Then
                'Check for connection creation
                If Me.ConnectionComboBox.SelectedItem.ToString() = CREATE_SALESFORCE_CONNECTION Then
                    Dim connectionService As Design.IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(Design.IDtsConnectionService)), Design.IDtsConnectionService)
                    If (Not (connectionService Is Nothing)) Then
                        ' The creation call uses the connection type name the designer knows these
                        ' managers by, and returns the list of managers the dialog created.
                        Dim newConnections As ArrayList = connectionService.CreateConnection("SALESFORCE TF")

                        If Not newConnections Is Nothing AndAlso newConnections.Count > 0 Then
                            Dim newConectionManager As ConnectionManager = TryCast(newConnections(0), ConnectionManager)
                            SaveConnectionManager(newConectionManager, "SALESFORCE", mMetaData)
                            Me.ConnectionComboBox.Properties.Items.Add(newConectionManager.Name)
                            ' Setting SelectedIndex raises this handler again with the new
                            ' manager's name, which then takes the normal path below: saving the
                            ' ID, clearing the cache and enabling the controls.
                            Me.ConnectionComboBox.SelectedIndex = Me.ConnectionComboBox.Properties.Items.Count - 1
                        Else
                            Me.ConnectionComboBox.SelectedIndex = 0
                        End If

                        ' Leaving here avoids running the normal path with the creation item's
                        ' text as a manager name.
                        Exit Sub
                    End If
                End If


                If Me.ConnectionComboBox.SelectedItem.ToString() <> SelectConnectionManager Then
                    Dim connectionManager As ConnectionManager = GetConnectionManagerByName(Me.ConnectionComboBox.SelectedItem.ToString, mConnections)

                    SaveConnectionManager(connectionManager, "SALESFORCE", mMetaData)

                    'reset cached meta data
                    mObjectCache.Clear()

                    Me.ObjectComboBox.Enabled = True
                    Me.GroupControl1.Enabled = True
                    Me.XtraTabControl1.Enabled = True

                    ' Regenerating is left to the user because it replaces any custom query text.
                    If Not Me.ObjectComboBox.SelectedItem Is Nothing Then
                        'if object exists, ask the user if they want to update meta data
                        If MessageHandler.ShowMessage(String.Format("The connection manager has changed. Would you like to refresh the metadata for the {0} object before continuing? Not refreshing could lead to metadata errors.", Me.ObjectComboBox.SelectedItem.ToString), "Refresh", MessageBoxButtons.YesNo, MessageBoxIcon.Information, Nothing) = Windows.Forms.DialogResult.Yes Then
                            Me.BuildSQLQueryFromObject(Me.ObjectComboBox.SelectedItem.ToString)
                        End If
                    End If
                End If

            End If
        Catch ex As System.Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the full object list on a click when the combo has no value or holds at most the one
    ''' saved item put there by LoadCustomProperties; once the full list is in place, clicks do not
    ''' query SalesForce again. Offline packages skip the query entirely. The saved object is then
    ''' reselected and the drop-down opened.
    ''' </summary>
    Private Sub ObjectComboBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ObjectComboBox.Click
        Try
            Dim connectionManager As ConnectionManager = GetConnectionManagerByName(Me.ConnectionComboBox.EditValue.ToString, mConnections)

            If IsPackageInOfflineMode(connectionManager) Then
                MessageHandler.ShowMessage("Package is in offline mode. Objects will not be queried.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If (Me.ObjectComboBox.EditValue IsNot Nothing AndAlso Me.ObjectComboBox.Properties.Items.Count <= 1) OrElse Me.ObjectComboBox.EditValue Is Nothing Then
                Me.FillObjectComboBox(connectionManager)

                'check for an existing object name in script, otherwise just set the combox to the first item
                If Not String.IsNullOrEmpty(mMetaData.CustomPropertyCollection("SalesForceObjectName").Value.ToString()) Then
                    ' The flag suppresses the selection handler so reselecting the saved object
                    ' keeps the saved query, and the Finally block clears it even if selection
                    ' throws.
                    isLoadingForm = True
                    Try
                        Me.ObjectComboBox.SelectedItem = mMetaData.CustomPropertyCollection("SalesForceObjectName").Value.ToString()
                    Finally
                        isLoadingForm = False
                    End Try
                End If

                Me.ObjectComboBox.ShowPopup()
            End If
        Catch ex As System.Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    Private Sub btnCancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelButton.Click
    End Sub

#End Region


#Region " TreeView "


    ''' <summary>
    ''' Returns the dragged TreeNode, or Nothing when the drag data holds no TreeNode.
    ''' </summary>
    Private Function GetDragNode(ByVal data As IDataObject) As TreeNode
        Return TryCast(data.GetData(GetType(TreeNode)), TreeNode)
    End Function

    Private Sub treeViewVariablesFunctions_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles treeViewVariablesFunctions.ItemDrag
        Const KEYWORDLEFTDELIMITER As String = "<@"
        Const KEYWORDRIGHTDELIMITER As String = ">"
        Try
            Dim treeNode As TreeNode = TryCast(e.Item, TreeNode)
            If treeNode IsNot Nothing Then
                Dim systemVariable As Variable = mVariables.Item(treeNode.Text)

                Dim variableString As String = String.Format("{0}{1}{2}", KEYWORDLEFTDELIMITER, treeNode.Text, _
                                                           KEYWORDRIGHTDELIMITER)
                If systemVariable.DataType = TypeCode.String Then
                    variableString = String.Format("'{0}'", variableString)
                End If
                DoDragDrop(variableString, DragDropEffects.Copy Or DragDropEffects.Move)

            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub


    ''' <summary>
    ''' Rebuilds the tree from scratch under a Variables root with a user folder and a system
    ''' folder, sorting each variable by its SystemVariable flag. Clearing first means repeated
    ''' calls do not duplicate nodes, and only the user folder ends up expanded.
    ''' </summary>
    Private Sub PopulateVariablesTreeView()
        Try
            Me.treeViewVariablesFunctions.Nodes.Clear()
            Dim rootTreeNode As TreeNode = Me.treeViewVariablesFunctions.Nodes.Add("Variables", "Variables", EXPANDEDNODEIMAGEINDEXID, EXPANDEDNODEIMAGEINDEXID)
            rootTreeNode.Expand()

            Dim userVarTreeNode As TreeNode = rootTreeNode.Nodes.Add("User Variables", _
                                                                     "User Variables", _
                                                                     EXPANDEDNODEIMAGEINDEXID, _
                                                                     EXPANDEDNODEIMAGEINDEXID)
            userVarTreeNode.Tag = "Variables"

            Dim systemVarTreeNode As TreeNode = rootTreeNode.Nodes.Add("SystemVariables", _
                                                                       "System Variables", _
                                                                       NONEXPANDEDNODEIMAGEINDEXID, _
                                                                       NONEXPANDEDNODEIMAGEINDEXID)

            Dim var As Variable
            Dim varEnumerator As VariableEnumerator = mVariables.GetEnumerator()
            While varEnumerator.MoveNext()
                var = varEnumerator.Current

                If var.SystemVariable Then
                    TreeViewAddVariable(systemVarTreeNode, var)
                Else
                    TreeViewAddVariable(userVarTreeNode, var)
                End If
            End While

            userVarTreeNode.Expand()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a leaf keyed and labelled by the variable's qualified name, with an @[QualifiedName]
    ''' string in its Tag.
    ''' </summary>
    Private Sub TreeViewAddVariable(ByVal parent As TreeNode, ByVal [var] As Variable)
        Const KEYWORDLEFTDELIMITER As String = "@["
        Const KEYWORDRIGHTDELIMITER As String = "]"
        If [var].SystemVariable Then
            Dim node As TreeNode = parent.Nodes.Add([var].QualifiedName, [var].QualifiedName, VARIABLEIMAGEINDEXID, VARIABLEIMAGEINDEXID)
            node.Tag = String.Format("{0}{1}{2}", KEYWORDLEFTDELIMITER, [var].QualifiedName, KEYWORDRIGHTDELIMITER)
        Else
            Dim node As TreeNode = parent.Nodes.Add([var].QualifiedName, [var].QualifiedName, VARIABLEIMAGEINDEXID, VARIABLEIMAGEINDEXID)
            node.Tag = String.Format("{0}{1}{2}", KEYWORDLEFTDELIMITER, [var].QualifiedName, KEYWORDRIGHTDELIMITER)
        End If
    End Sub


#End Region


    ''' <summary>
    ''' The warning label, the query box's editability and the variable tree all follow the one
    ''' checkbox, so variables can only be dragged in while a custom query is being edited.
    ''' </summary>
    Private Sub UseQueryCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseQueryCheckbox.CheckedChanged
        Me.QueryWarningLabel.Visible = Me.UseQueryCheckbox.Checked
        Me.SyntaxBoxControl1.ReadOnly = Not Me.UseQueryCheckbox.Checked
        Me.treeViewVariablesFunctions.Enabled = Me.UseQueryCheckbox.Checked

    End Sub

    ''' <summary>
    ''' Shows the query after variable substitution with the current UTC setting in a copyable
    ''' dialog, without contacting SalesForce; a substitution error becomes a message.
    ''' </summary>
    Private Sub PreviewSOQLStatement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewSOQLStatement.Click
        Try
            Dim sqlWithVariablesReplaced As String = SharedMethods.ReplaceVariablesInSql(Me.SyntaxBoxControl1.Document.Text, mVariables, Me.ConvertDateToUTCCheckbox.Checked)
            Dim s As New CopyMessageForm
            s.Text = "SOQL Query Preview"
            s.StripHTML = False
            s.Message = sqlWithVariablesReplaced
            s.ShowDialog()
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Focus moves to the syntax box once text is dropped on it, so keyboard input goes there next.
    ''' </summary>
    Private Sub SyntaxBoxControl1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SyntaxBoxControl1.DragDrop
        Me.SyntaxBoxControl1.Focus()
    End Sub

    ''' <summary>
    ''' Resolves the runtime connection name through the shared SalesForce connection methods, using
    ''' the component metadata passed in.
    ''' </summary>
    Protected Overrides Function GetConnectionManagerFromRuntimeConnection(ByVal runtimeConnectionName As String, ByVal metaData As IDTSComponentMetaData100) As Microsoft.SqlServer.Dts.Runtime.ConnectionManager

        Return ZENMEFEN.TaskFactory.SalesForceConnectionManager.SharedMethods.GetConnectionManagerFromRuntimeCollection(runtimeConnectionName, metaData)

    End Function

    Private Sub SyntaxBoxControl1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SyntaxBoxControl1.GotFocus
    End Sub

    ''' <summary>
    ''' Any key press in the query box switches to custom query mode; checking the box raises
    ''' UseQueryCheckbox_CheckedChanged, which shows the warning and enables the tree, and the box
    ''' is made editable here as well.
    ''' </summary>
    Private Sub SyntaxBoxControl1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SyntaxBoxControl1.KeyDown
        Me.UseQueryCheckbox.Checked = True
        Me.SyntaxBoxControl1.ReadOnly = False
    End Sub

End Class
End Namespace
