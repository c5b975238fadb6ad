' A design-time editor for a data flow destination component that writes rows to a Salesforce
' object. The constructor wraps the component metadata, fills the lookup editors and builds a grid
' of external-to-input column mappings, and the Load event then copies the saved custom properties
' into the controls. Changing the object, the action or refreshing metadata calls
' AcquireConnections, ReinitializeMetaData and ReleaseConnections on the design-time wrapper, then
' rebuilds the input column lookup and the grid from the new metadata. Save validates the
' controls, writes the custom properties, and clears and relinks every input column to its
' external column. The flags _hasLoaded and _isRefreshingComboboxes keep change handlers from
' re-running that metadata step while controls are filled in code.
Imports ZENMEFEN.TaskFactory.SalesForce.Service
Imports ZENMEFEN.TaskFactory.SalesForceDestination
Imports ZENMEFEN.TaskFactory.Enums
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Pipeline
Imports ZENMEFEN.TaskFactory.SalesForceConnectionManager

Namespace SalesForceDestination.UI
Public Class SalesForceDestinationForm

    ''' <summary>
    ''' Upper bound for the batch size box when the process mode is neither Bulk nor Normal; it
    ''' matches the "200 or less" label text.
    ''' </summary>
    Private Const BATCH_RECORD_LIMIT As Integer = 200
    ''' <summary>
    ''' Upper bound for the batch size box when the process mode is Bulk or Normal; it matches the
    ''' "10,000 or less" label text.
    ''' </summary>
    Private Const RECORD_LIMIT_BULK_MODE As Integer = 10000
    ''' <summary>
    ''' Sentinel text in the connection list; selecting it makes
    ''' ConnectionComboBox_SelectedIndexChanged open the new-connection dialog instead of binding an
    ''' existing manager.
    ''' </summary>
    Private Const MY_CONNECTION As String = "<Create New SalesForce.com Connection...>"
    ''' <summary>
    ''' Result rows are turned into AssignmentRule objects by AssignmentRule.TryParse in
    ''' LoadAssignmentRules; rows that fail to parse are dropped.
    ''' </summary>
    Private Const ASSIGNMENT_RULES_QUERY As String = "SELECT Name, Active, SobjectType, Id FROM AssignmentRule"
    Private Const TERRITORY_ASSIGNMENT_RULES_QUERY As String = "SELECT MasterLabel, IsActive, ObjectType, Id From ObjectTerritory2AssignmentRule"
    ''' <summary>
    ''' Object names compared against the lower-cased selection, so "Case", "Lead" and "Account" all
    ''' match; only these objects can enable the assignment rule editor.
    ''' </summary>
    Private Const CASE_OBJECT As String = "case"
    Private Const LEAD_OBJECT As String = "lead"
    Private Const ACCOUNT_OBJECT As String = "account"

    Public Sub New(connections As Connections, variables As Variables, metaData As IDTSComponentMetaData100, serviceProvider As IServiceProvider)
        _serviceProvider = serviceProvider

        ' Skin setup sits in its own Try with an empty Catch, so a failure to apply the
        ' look-and-feel does not stop the form from opening.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

        ' The loading indicator goes up before InitializeComponent and is taken down in the
        ' Finally below, so it is hidden even when setup throws.
        BaseForm.ShowLoading("DevExpress.XtraGrid", "")
        InitializeComponent()

        Try
            _packageConnections = connections
            _dtsObject = metaData
            _serviceProvider = serviceProvider
            ' The design-time wrapper created here is what the change handlers use to reinitialize
            ' metadata after the object or action changes.
            _designTimeComponent = _dtsObject.Instantiate()

            ' Builds the input column lookup and caches the real input columns in _inputColumns
            ' for InputColumnsLookupEdit_Enter.
            LoadInputColumnsComboBox()

            LoadComboBoxes()

            ' Both process mode and concurrency lists come from enum values, so their EditValue
            ' can later be cast straight back to the enum types.
            BaseForm.LoadComboBoxWithEnum(Me.ProcessModeLookupEdit, GetType(Enums.SalesForceDestinationMode), "Select Mode")
            BaseForm.LoadComboBoxWithEnum(Me.BulkConcurrencyModeLookupEdit, GetType(SalesForceBulkJob.ConcurrencyModeEnum), "Select Concurrency")

            ' Needs _dtsObject already assigned, since it reads input 0's external metadata and
            ' input columns to build the grid rows.
            Call InitializeGridView()
        Catch ex As Exception
            ' Setup errors are reported but not rethrown, so the form still opens with whatever
            ' controls were filled before the failure.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        Finally
            BaseForm.HideLoading()
        End Try

    End Sub

#Region " Private and Protected Properties "

    ''' <summary>
    ''' Describe results keyed by exact object name; nothing removes entries while the form is open,
    ''' so a second request for the same name is answered from this dictionary.
    ''' </summary>
    Private ReadOnly _objectDescriptions As New Dictionary(Of String, DescribeSObjectResult)
    Private ReadOnly _packageConnections As Connections = Nothing
    Private ReadOnly _dtsObject As IDTSComponentMetaData100 = Nothing
    Private ReadOnly _designTimeComponent As CManagedComponentWrapper = Nothing
    Private ReadOnly _serviceProvider As IServiceProvider
    ''' <summary>
    ''' Assignment rules keyed by connection manager name, filled once per name by
    ''' LoadAssignmentRules and read by SetAssignmentRules and SetSelectedExistingAssignmentRule.
    ''' </summary>
    Private ReadOnly _runTimeAssignmentRules As New Dictionary(Of String, System.Collections.Generic.List(Of AssignmentRule))
    ''' <summary>
    ''' True only while TaskForm_Load runs; the EditValueChanged handlers check it so restoring
    ''' saved values does not trigger a metadata rebuild.
    ''' </summary>
    Private _hasLoaded As Boolean = False
    ''' <summary>
    ''' The same list instance is bound to GridControl1, so edits in the grid land here and
    ''' SaveButton_Click reads them back through the grid's DataSource.
    ''' </summary>
    Private _columnMappings As List(Of ExternalColumnMapping)
    ''' <summary>
    ''' Set while ObjectComboBox_Click fills and selects objects, so ObjectComboBox_EditValueChanged
    ''' and ActionLookupEdit_EditValueChanged skip their metadata work during that time.
    ''' </summary>
    Private _isRefreshingComboboxes As Boolean = False
    ''' <summary>
    ''' Maps each reference object name to its available field names; built by
    ''' LoadReferenceAvailableFields and read by GridView1_CustomRowCellEdit to fill the per-row
    ''' field dropdown.
    ''' </summary>
    Private _filteredAssignmentRules As New Dictionary(Of String, IList(Of String))
    ''' <summary>
    ''' Holds only real input columns, without the "&lt;ignore&gt;" entry that the lookup editor
    ''' itself shows.
    ''' </summary>
    Private _inputColumns As New List(Of ListItem)

    ''' <summary>
    ''' Connect returns an untyped client; the DirectCast raises InvalidCastException if it is not
    ''' an SforceService.
    ''' </summary>
    Private Function CreateRuntimeSoapClient(SalesForceConnection As SalesForceConnection) As SforceService
        Return DirectCast(SalesForceConnection.Connect(), SforceService)
    End Function

    ''' <summary>
    ''' Resolves the connection manager bound under the runtime connection "SALESFORCE" and acquires
    ''' a live connection from it; the caller owns the result and must Close it, as each caller here
    ''' does in a Finally block.
    ''' </summary>
    Private Function GetRuntimeConnection() As SalesForceConnection
        Dim connection As ConnectionManager = GetConnectionManagerFromRuntimeConnection("SALESFORCE", _dtsObject)
        ' Offline mode is checked before any acquire, so callers get one clear exception instead
        ' of a network failure.
        If IsPackageInOfflineMode(connection) Then Throw New Exception("Package is in offline mode. Cannot acquire a connection.")

        Dim sfConnection As SalesForceConnection
        ' Two inner manager types are handled; any other inner object fails at the DirectCast in
        ' the Else branch with InvalidCastException.
        If TypeOf connection.InnerObject Is SalesForceConnectionManager.SalesForceConnectionManager Then
            sfConnection = DirectCast(connection.InnerObject, SalesForceConnectionManager.SalesForceConnectionManager).AcquireConnection(Nothing)
        Else ''TF version
            sfConnection = DirectCast(connection.InnerObject, TaskFactorySalesForceConnectionManager).AcquireConnection(Nothing)
        End If

        Return sfConnection
    End Function

    ''' <summary>
    ''' Returns a fixed help topic key; assignments are accepted and discarded.
    ''' </summary>
    Protected Overrides Property HelpLinkURL As String
        Get
            Return "taskfactory-help-salesforcedestination"
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Maps the error handling combo to a row disposition by position: index 0 fail, 1 redirect, 2
    ''' ignore. Any other index, including -1 when nothing is selected, reads as fail; the setter
    ''' likewise sends unknown dispositions to index 0, so RD_RedirectRow shows as index 1 and
    ''' anything unexpected as index 0.
    ''' </summary>
    Private Property ErrorHandlingMode As DTSRowDisposition
        Get
            Select Case cmbErrorHandling.SelectedIndex
                Case 0
                    Return DTSRowDisposition.RD_FailComponent
                Case 1
                    Return DTSRowDisposition.RD_RedirectRow
                Case 2
                    Return DTSRowDisposition.RD_IgnoreFailure
                Case Else
                    Return DTSRowDisposition.RD_FailComponent
            End Select
        End Get
        Set(value As DTSRowDisposition)
            Select Case value
                Case DTSRowDisposition.RD_FailComponent
                    cmbErrorHandling.SelectedIndex = 0
                Case DTSRowDisposition.RD_RedirectRow
                    cmbErrorHandling.SelectedIndex = 1
                Case DTSRowDisposition.RD_IgnoreFailure
                    cmbErrorHandling.SelectedIndex = 2
                Case Else
                    cmbErrorHandling.SelectedIndex = 0
            End Select
        End Set
    End Property


#End Region

#Region " Private Methods "


    ''' <summary>
    ''' Builds the action list once; the DataSource guard keeps repeated calls from adding a second
    ''' pair of lookup columns.
    ''' </summary>
    Private Sub LoadComboBoxes()

        If ActionLookupEdit.Properties.DataSource Is Nothing Then
            Dim lstCombobox As New List(Of ListItem)

            For Each value In [Enum].GetValues(GetType(SalesForceActionTypesEnum))
                ' Display text is the enum member name with underscores turned into spaces, while
                ' Value keeps the enum value itself.
                lstCombobox.Add(New ListItem With {.Value = value, .Text = [Enum].GetName(GetType(SalesForceActionTypesEnum), value).Replace("_", " ")})
            Next

            ' The Value column is hidden and set as ValueMember, so EditValue is the enum value
            ' that other handlers DirectCast to SalesForceActionTypesEnum.
            ActionLookupEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            ActionLookupEdit.Properties.Columns(0).Visible = False

            ActionLookupEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            ActionLookupEdit.Properties.Columns(1).Caption = "Select Action"

            ActionLookupEdit.Properties.DisplayMember = "Text"
            ActionLookupEdit.Properties.ValueMember = "Value"
            ActionLookupEdit.Properties.DataSource = lstCombobox
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the mapping rows from scratch: one row per external metadata column of input 0,
    ''' whether or not an input column is linked to it. Unlinked rows keep the row type's default
    ''' input column ID, and the rest of the form treats an InputColumnID of 0 as unmapped.
    ''' </summary>
    Private Sub InitializeGridView()

        _columnMappings = New List(Of ExternalColumnMapping)

        ' The input columns are read into a list once, so each external column's match is a lookup
        ' in memory rather than another walk of the collection.
        Dim inputColumns As List(Of IDTSInputColumn100) = _dtsObject.InputCollection(0).InputColumnCollection.OfType(Of IDTSInputColumn100).ToList

        For Each metaDataColumn As IDTSExternalMetadataColumn100 In _dtsObject.InputCollection(0).ExternalMetadataColumnCollection
            Dim dbg As New ExternalColumnMapping
            With dbg
                .ExternalColumnID = metaDataColumn.ID
                .ExternalColumnName = metaDataColumn.Name
                ' Each custom property is read with an empty-string default, so a missing property
                ' leaves the matching grid field empty rather than Nothing.
                .RelationshipName = SharedMethods.GetCustomPropertyValueInCollection(metaDataColumn.CustomPropertyCollection, "RelationshipName", String.Empty).ToString
                .ReferenceObject = SharedMethods.GetCustomPropertyValueInCollection(metaDataColumn.CustomPropertyCollection, "ReferenceType", String.Empty).ToString
                .RelationshipExternalID = SharedMethods.GetCustomPropertyValueInCollection(metaDataColumn.CustomPropertyCollection, "ExternalID", String.Empty).ToString
                .ReferenceAvailableFields = SharedMethods.GetCustomPropertyValueInCollection(metaDataColumn.CustomPropertyCollection, "AvailableRefFields", String.Empty).ToString

                ' The link is the input column's ExternalMetadataColumnID; if several input
                ' columns point at the same external column, the first one wins.
                Dim matchingInputColumn = inputColumns.FirstOrDefault(Function(col As IDTSInputColumn100) col.ExternalMetadataColumnID = metaDataColumn.ID)

                If matchingInputColumn IsNot Nothing Then
                    .InputColumnID = matchingInputColumn.ID
                    .InputColumnName = matchingInputColumn.Name
                End If

                _columnMappings.Add(dbg)
            End With
        Next

        ' Assigning a new list replaces the grid's rows, so any unsaved grid edits made before a
        ' rebuild are dropped.
        GridControl1.DataSource = _columnMappings
    End Sub

    ''' <summary>
    ''' Builds the lookup only when it has no DataSource; callers that need fresh columns set
    ''' DataSource to Nothing first, as the metadata handlers do.
    ''' </summary>
    Protected Sub LoadInputColumnsComboBox()
        If InputColumnsLookupEdit.DataSource Is Nothing Then
            InputColumnsLookupEdit.Columns.Clear()
            Dim myList As New List(Of ListItem)

            For Each col As IDTSInputColumn100 In _dtsObject.InputCollection(0).InputColumnCollection
                myList.Add(New ListItem With {.Value = col.ID, .Text = col.Name})
            Next

            ' The copy is taken before "<ignore>" is inserted, so _inputColumns holds only real
            ' columns.
            _inputColumns = myList.ToList()

            ' Value 0 stands for "<ignore>"; SaveButton_Click treats any mapping whose
            ' InputColumnID is not above 0 as unmapped.
            myList.Insert(0, New ListItem With {.Value = 0, .Text = "<ignore>"})

            With InputColumnsLookupEdit
                .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
                .Columns(0).Visible = False
                .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
                .Columns(1).Caption = "Input Columns"

                .DisplayMember = "Text"
                .ValueMember = "Value"
                .DataSource = myList
            End With
        End If
    End Sub

    Private Function GetOutputByInputID(ByVal inputIDColID As Integer) As IDTSInputColumn100
        For Each col As IDTSInputColumn100 In _dtsObject.InputCollection(0).InputColumnCollection
            If col.ExternalMetadataColumnID = inputIDColID Then
                Return col
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Fills the object list with every queryable sobject from describeGlobal; errors are shown
    ''' rather than thrown, and the connection is closed in Finally whether or not the call
    ''' succeeded.
    ''' </summary>
    Private Sub LoadObjects()


        BaseForm.ShowLoading(String.Empty, "Loading SalesForce Objects...")
        Dim connection As SalesForceConnection = Nothing
        Try
            connection = GetRuntimeConnection()

            ' Clearing happens after the connection is acquired, so if acquiring throws, the
            ' existing items (such as the saved object name) stay in the list.
            ObjectComboBox.Properties.Items.Clear()
            Dim response As DescribeGlobalResult = CreateRuntimeSoapClient(connection).describeGlobal()
            For i = 0 To response.sobjects.Length - 1
                If response.sobjects(i).queryable Then
                    ObjectComboBox.Properties.Items.Add(response.sobjects(i).name)
                End If
            Next
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("Could not load objects: " & ex.Message, "Error", Nothing, False)
        Finally
            If connection IsNot Nothing Then connection.Close()
            BaseForm.HideLoading()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a cached describe result when one exists, otherwise fetches and caches it. A
    ''' connection is acquired and closed even on a cache hit; on any failure a message is shown and
    ''' Nothing is returned.
    ''' </summary>
    Private Function GetObjectDescriptionFromSalesForce(ByVal ObjectName As String) As DescribeSObjectResult
        Dim connection As SalesForceConnection = Nothing
        Try

            connection = GetRuntimeConnection()

            If _objectDescriptions.ContainsKey(ObjectName) Then
                Return _objectDescriptions(ObjectName)
            End If
            Dim result As DescribeSObjectResult = CreateRuntimeSoapClient(connection).describeSObject(ObjectName)
            ' Add cannot hit a duplicate key here because the ContainsKey check above already
            ' returned for cached names.
            _objectDescriptions.Add(ObjectName, result)
            Return result
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("Could not retrieve metadata for " & ObjectName & ". Error was " & ex.Message, "Error", Nothing, False)
            Return Nothing
        Finally
            If connection IsNot Nothing Then connection.Close()
        End Try
    End Function

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Copies saved settings into the controls with _hasLoaded set, so the change handlers fired by
    ''' those assignments skip their metadata work; the Finally resets the flag even if loading
    ''' fails.
    ''' </summary>
    Private Sub TaskForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "SalesForce.com Destination"
            TaskDescriptionLabel.Text = "Configure the properties below to insert data into a SalesForce.com object"
            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("SalesforceDestination_small"), System.Drawing.Image)
            _hasLoaded = True
            ' Fills the connection list and preselects the manager ID stored on the component,
            ' with MY_CONNECTION as the new-connection entry.
            LoadConnectionManagers("SALESFORCE", ConnectionComboBox, _packageConnections, GetConnectionManagerID("SALESFORCE", _dtsObject), MY_CONNECTION, False)
            ' LoadBindingProperties runs before the assignment rules are loaded below, so unless
            ' the rules for this connection were already cached, SetAssignmentRules inside it
            ' finds no entry and returns False.
            LoadBindingProperties()
            ' Rules are only queried when the component already has a connection manager ID; a
            ' fresh component skips the call.
            If Not String.IsNullOrEmpty(GetConnectionManagerID("SALESFORCE", _dtsObject)) Then
                LoadAssignmentRules(GetConnectionManagerFromRuntimeConnection("SALESFORCE", _dtsObject))
            End If

            ' The delete warning is shown as soon as the restored action is Delete.
            If DirectCast(ActionLookupEdit.EditValue, SalesForceActionTypesEnum) = SalesForceActionTypesEnum.Delete Then
                DeleteWarningLabel.Visible = True
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        Finally
            _hasLoaded = False
        End Try
    End Sub

    ''' <summary>
    ''' Queries assignment rules once per connection manager name and caches them. An early return
    ''' on a missing connection, service or empty result caches nothing, so a later call for the
    ''' same name queries again. Exceptions are not caught here and reach the caller, while the
    ''' Finally still closes the connection.
    ''' </summary>
    Private Sub LoadAssignmentRules(SalesForceConnection As ConnectionManager)

        If SalesForceConnection Is Nothing Then Return

        ' A cached name returns at once, so switching back to an earlier connection does not query
        ' again.
        If _runTimeAssignmentRules.ContainsKey(SalesForceConnection.Name) Then Return

        Dim connection = SalesForceConnectionManager.SharedMethods.GetConnectionFromConnectionManager(SalesForceConnection)

        If connection Is Nothing Then Return

        Try
            Dim service = CreateRuntimeSoapClient(connection)

            If service Is Nothing Then Return

            Dim queryResult As QueryResult = service.query(ASSIGNMENT_RULES_QUERY)

            If queryResult Is Nothing Then Return

            If queryResult.records Is Nothing Then Return

            If Not queryResult.records.Any() Then Return

            ' Rules that AssignmentRule.TryParse rejects are skipped, so the cached list can be
            ' empty even though records came back.
            Dim assignmentRules = New List(Of AssignmentRule)()
            For Each rule As sObject In queryResult.records
                Dim myRule As AssignmentRule = Nothing
                If AssignmentRule.TryParse(rule, myRule) Then
                    assignmentRules.Add(myRule)
                End If
            Next

            _runTimeAssignmentRules.Add(SalesForceConnection.Name, assignmentRules)
        Finally
            connection.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Copies the component's custom properties into the controls. It reads BatchSize with no null
    ''' check, so that property must exist and have a value.
    ''' </summary>
    Private Sub LoadBindingProperties()

        BatchSizeTextbox.Text = _dtsObject.CustomPropertyCollection("BatchSize").Value.ToString
        Dim sfObject As String = If(_dtsObject.CustomPropertyCollection("DestinationObjectName").Value IsNot Nothing, _dtsObject.CustomPropertyCollection("DestinationObjectName").Value.ToString, String.Empty)
        If Not String.IsNullOrEmpty(sfObject) Then

            'Make sure its in the combobox.. its possible with a different connection it isnt there
            ObjectComboBox.Properties.Items.Add(sfObject)

            ' Selecting index 0 picks the saved name when the list was empty before the Add above.
            ObjectComboBox.SelectedIndex = 0
            RefreshMetadataButton.Enabled = True
            ' The comparison is lower-cased, so "Account" matches too; the rule editor stays
            ' enabled only if SetAssignmentRules found rules for this object.
            If sfObject.ToLower = LEAD_OBJECT OrElse sfObject.ToLower = CASE_OBJECT OrElse sfObject.ToLower = ACCOUNT_OBJECT Then
                AssignmentRulesComboBoxEdit.Enabled = SetAssignmentRules(sfObject)
                If AssignmentRulesComboBoxEdit.Enabled Then
                    SetSelectedExistingAssignmentRule()
                End If
            End If
        End If

        If _dtsObject.CustomPropertyCollection("Monitor the bulk batch and wait for results").Value IsNot Nothing Then
            MonitorBulkResultsCheckbox.Checked = Convert.ToBoolean(_dtsObject.CustomPropertyCollection("Monitor the bulk batch and wait for results").Value)
        End If

        If _dtsObject.CustomPropertyCollection("Action").Value IsNot Nothing Then
            ' The stored action is converted back to the enum and drives which grid columns and
            ' editors are shown.
            Dim action As SalesForceActionTypesEnum = CType(_dtsObject.CustomPropertyCollection("Action").Value, SalesForceActionTypesEnum)
            ActionLookupEdit.EditValue = action

            ' Upsert reveals the relationship columns and builds the per-reference field lists
            ' from the grid rows; Delete disables the rule editor even if the object check above
            ' enabled it.
            Select Case action
                Case SalesForceActionTypesEnum.Upsert
                    RelationshipNameColumn.Visible = True
                    ReferenceObjectColumn.Visible = True
                    ExternalIDColumn.Visible = True
                    LoadReferenceAvailableFields()

                Case SalesForceActionTypesEnum.Delete
                    AssignmentRulesComboBoxEdit.Enabled = False
            End Select
        End If

        If _dtsObject.CustomPropertyCollection("DestinationMode").Value IsNot Nothing Then
            Dim mode As SalesForceDestinationMode = CType(_dtsObject.CustomPropertyCollection("DestinationMode").Value, SalesForceDestinationMode)
            ProcessModeLookupEdit.EditValue = mode

            If _dtsObject.CustomPropertyCollection("Bulk Mode Job Concurrency Mode (Parallel or Serial)").Value IsNot Nothing Then
                BulkConcurrencyModeLookupEdit.EditValue = CType(_dtsObject.CustomPropertyCollection("Bulk Mode Job Concurrency Mode (Parallel or Serial)").Value, SalesForceBulkJob.ConcurrencyModeEnum)
            End If

            ' Concurrency can be edited for any mode other than Normal.
            If mode <> SalesForceDestinationMode.Normal Then
                BulkConcurrencyModeLookupEdit.Enabled = True
            End If
        End If

        ' GetColumnValue on the hidden Value column gives the selected action, or Nothing when no
        ' action is selected.
        If ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)) IsNot Nothing Then
            ' ToString on the stored value requires UpsertExternalID to hold a non-null value.
            If _dtsObject.CustomPropertyCollection("UpsertExternalID").Value.ToString.Length > 0 Then
                If CType(ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)), SalesForceActionTypesEnum) = SalesForceActionTypesEnum.Upsert Then
                    'Add desc to list and values will come in later after cbchanged event fired
                    UpsertExternalIDCombobox.Properties.Items.Add(_dtsObject.CustomPropertyCollection("UpsertExternalID").Value)
                    ' Only the saved field is listed here; LoadUpsertExternalIDs replaces the list
                    ' with the object's real external ID fields later.
                    UpsertExternalIDCombobox.SelectedIndex = 0
                    UpsertExternalIDCombobox.Enabled = True
                End If
            End If
        End If

        Dim cp As IDTSCustomProperty100 = _dtsObject.CustomPropertyCollection("UseLegacyOutputMode")
        If cp IsNot Nothing Then
            ' A null property result leaves the box unchecked through the Else branch; a present
            ' one is read as a Boolean.
            UseLegacyOutputModeCheckBox.Checked = DirectCast(cp.Value, Boolean)
        Else
            UseLegacyOutputModeCheckBox.Checked = False
        End If

        ' Goes through the ErrorHandlingMode setter, which maps the disposition to a combo index.
        ErrorHandlingMode = _dtsObject.InputCollection(0).ErrorRowDisposition
    End Sub

    ''' <summary>
    ''' Reselects the saved assignment rule in the rule editor. It is only called after
    ''' SetAssignmentRules returned True, which guarantees that the rule dictionary has an entry for
    ''' the current connection, so the indexer below finds its key.
    ''' </summary>
    Private Sub SetSelectedExistingAssignmentRule()

        Dim sfObject As String = Nothing
        If Not GetCustomPropertyValue("DestinationObjectName", sfObject) Then
            Return
        End If

        'Get Assignment Rule from package
        Dim selectedRuleName As String = Nothing

        If Not GetCustomPropertyValue("AssignmentRule", selectedRuleName) Then
            Return
        End If

        ' This text matches the placeholder that SetAssignmentRules always inserts at index 0.
        If selectedRuleName = "[No Assignment Rule]" Then
            AssignmentRulesComboBoxEdit.SelectedIndex = 0
            Return
        End If

        'Set the combobox to that
        Dim connectionManager = GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString, _packageConnections)
        If connectionManager IsNot Nothing Then
            ' A rule matches when it applies to the saved object and its ToString equals the saved
            ' name; the first match is used.
            Dim rule = _runTimeAssignmentRules(connectionManager.Name).FirstOrDefault(Function(currentRule) currentRule.AppliesTo(sfObject) AndAlso currentRule.ToString = selectedRuleName)
            If rule IsNot Nothing Then
                ' The rule comes from the same cached list that SetAssignmentRules added to the
                ' items, so IndexOf can find it; -1 leaves the default selection in place.
                Dim selectedIndex = AssignmentRulesComboBoxEdit.Properties.Items.IndexOf(rule)
                If selectedIndex <> -1 Then
                    AssignmentRulesComboBoxEdit.SelectedIndex = selectedIndex
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True and sets Value only when the property exists with a non-null value. A null or
    ''' blank name returns False and leaves Value untouched; a missing or null value sets Value to
    ''' Nothing and returns False.
    ''' </summary>
    Private Function GetCustomPropertyValue(ByVal propertyName As String, ByRef Value As String) As Boolean
        If propertyName Is Nothing Then
            Return False
        End If
        If String.IsNullOrEmpty(propertyName.Trim) Then
            Return False
        End If
        Value = If(_dtsObject.CustomPropertyCollection(propertyName) IsNot Nothing AndAlso _dtsObject.CustomPropertyCollection(propertyName).Value IsNot Nothing, _dtsObject.CustomPropertyCollection(propertyName).Value.ToString, Nothing)
        If Value Is Nothing Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks, in order, connection, batch size, action and mode, then the upsert external ID and
    ''' the relationship external IDs; the first failing check shows a message and returns.
    ''' UpsertExternalID is written before the mapping check, so it stays written even if that check
    ''' then stops the save.
    ''' </summary>
    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        Try

            Dim connectionID As String = String.Empty
            If ConnectionComboBox.SelectedItem IsNot Nothing Then
                ' EditValue is the connection's key in _packageConnections, used for
                ' SaveConnectionManager further down.
                connectionID = ConnectionComboBox.EditValue.ToString.Trim
            End If

            Dim batchSize As String = BatchSizeTextbox.Text.Trim
            ' DirectCast to a nullable gives an empty value when nothing is selected, which the
            ' HasValue checks below catch.
            Dim actionMode As SalesForceActionTypesEnum? = DirectCast(ActionLookupEdit.EditValue, SalesForceActionTypesEnum?)
            Dim destinationMode As SalesForceDestinationMode? = DirectCast(ProcessModeLookupEdit.EditValue, SalesForceDestinationMode?)
            Dim sfObject As String = String.Empty
            If ObjectComboBox.EditValue IsNot Nothing Then
                sfObject = ObjectComboBox.EditValue.ToString.Trim
            End If
            Dim destinationRule As AssignmentRule = Nothing
            If AssignmentRulesComboBoxEdit.EditValue IsNot Nothing Then
                destinationRule = DirectCast(AssignmentRulesComboBoxEdit.EditValue, AssignmentRule)
            End If


            'Validation
            If String.IsNullOrEmpty(connectionID) OrElse connectionID = SelectConnectionManager Then
                ' SelectConnectionManager is the list's placeholder text, so choosing it counts as
                ' no connection.
                MessageHandler.ShowMessage("Please select a Connection Manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            ElseIf String.IsNullOrEmpty(batchSize) Then
                MessageHandler.ShowMessage("Please enter a Batch Size.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub

            ElseIf Not actionMode.HasValue Then
                MessageHandler.ShowMessage("Please select an Action for this task.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub

            ElseIf Not destinationMode.HasValue Then
                MessageHandler.ShowMessage("Please select a Process Mode for this task.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If actionMode.Value = SalesForceActionTypesEnum.Upsert Then
                Dim upsertExternalID As String = String.Empty
                If UpsertExternalIDCombobox.EditValue IsNot Nothing Then
                    upsertExternalID = UpsertExternalIDCombobox.EditValue.ToString.Trim
                End If
                If String.IsNullOrEmpty(upsertExternalID) Then
                    MessageHandler.ShowMessage("Please select the Upsert External ID.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                Else
                    _dtsObject.CustomPropertyCollection("UpsertExternalID").Value = upsertExternalID
                End If
            End If

            ' This is the same list bound in InitializeGridView, holding every edit made in the
            ' grid.
            Dim myMappings As List(Of ExternalColumnMapping) = GridControl1.DataSource

            For Each mapping As ExternalColumnMapping In myMappings
                ' A row with a chosen external ID field but no input column (ID 0) blocks the save
                ' and names that column in the message.
                If Not String.IsNullOrEmpty(mapping.RelationshipExternalID) And mapping.InputColumnID = 0 Then
                    MessageHandler.ShowMessage(String.Format("You have selected an external id column for '{0}' but have no mapped the column to an input column. Please map '{0}' to an input column.", mapping.ExternalColumnName), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                End If
            Next

            ' An empty object name leaves the stored DestinationObjectName unchanged.
            If Not String.IsNullOrEmpty(sfObject) Then
                _dtsObject.CustomPropertyCollection("DestinationObjectName").Value = sfObject
            End If

            SaveConnectionManager(_packageConnections(connectionID), "SALESFORCE", _dtsObject)

            _dtsObject.CustomPropertyCollection("BatchSize").Value = batchSize
            _dtsObject.CustomPropertyCollection("Action").Value = actionMode.Value
            ' The rule is written only when one is selected; the placeholder entry saves its own
            ' text and empty ID.
            If destinationRule IsNot Nothing Then
                _dtsObject.CustomPropertyCollection("AssignmentRule").Value = destinationRule.Name
                _dtsObject.CustomPropertyCollection("AssignmentRuleId").Value = destinationRule.Id
            End If
            _dtsObject.CustomPropertyCollection("DestinationMode").Value = destinationMode.Value
            _dtsObject.CustomPropertyCollection("Bulk Mode Job Concurrency Mode (Parallel or Serial)").Value = DirectCast(BulkConcurrencyModeLookupEdit.EditValue, SalesForceBulkJob.ConcurrencyModeEnum)
            _dtsObject.CustomPropertyCollection("UseLegacyOutputMode").Value = UseLegacyOutputModeCheckBox.Checked
            _dtsObject.CustomPropertyCollection("Monitor the bulk batch and wait for results").Value = MonitorBulkResultsCheckbox.Checked

            ' Every link is cleared first, so a column left unmapped in the grid ends up with no
            ' link. For example, an input column moved from external A to B is cleared here and
            ' then linked to B below.
            For Each col As IDTSInputColumn100 In _dtsObject.InputCollection(0).InputColumnCollection
                col.ExternalMetadataColumnID = 0
            Next

            For Each mapping As ExternalColumnMapping In myMappings
                If mapping.InputColumnID > 0 Then
                    ' Rows are matched to metadata by the IDs stored in the grid, so the rows must
                    ' come from the current metadata; any metadata rebuild also rebuilds the grid
                    ' to keep them in step.
                    _dtsObject.InputCollection(0).InputColumnCollection.GetObjectByID(mapping.InputColumnID).ExternalMetadataColumnID = mapping.ExternalColumnID
                    'Set External ID Custom Property Here
                    Dim metaDataColumn As IDTSExternalMetadataColumn100 = _dtsObject.InputCollection(0).ExternalMetadataColumnCollection.GetObjectByID(mapping.ExternalColumnID)

                    ' The chosen external ID field for the row is written onto its external
                    ' metadata column.
                    SharedMethods.SetCustomPropertySafe("ExternalID", mapping.RelationshipExternalID, metaDataColumn.CustomPropertyCollection, False)
                Else
                    Dim metaDataColumn As IDTSExternalMetadataColumn100 = _dtsObject.InputCollection(0).ExternalMetadataColumnCollection.GetObjectByID(mapping.ExternalColumnID)
                    ' Unmapped rows get an empty ExternalID so no earlier value remains on that
                    ' column.
                    SharedMethods.SetCustomPropertySafe("ExternalID", String.Empty, metaDataColumn.CustomPropertyCollection, False)
                End If
            Next

            ' The ErrorHandlingMode getter turns the combo index into a disposition; setting
            ' DialogResult to OK then closes the modal form.
            _dtsObject.InputCollection(0).ErrorRowDisposition = ErrorHandlingMode
            DialogResult = DialogResult.OK
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the selected connection manager to the component. The MY_CONNECTION entry asks the
    ''' designer's connection service to create a new manager; the first one created is bound, added
    ''' and selected, which raises this handler again for the new name. If none is created, the list
    ''' falls back to index 0.
    ''' </summary>
    Private Sub ConnectionComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ConnectionComboBox.SelectedIndexChanged
        Try
            If ConnectionComboBox.SelectedItem IsNot Nothing Then

                Dim cm As ConnectionManager = Nothing

                'Add new connection manager if new is selected
                If ConnectionComboBox.SelectedItem.ToString = MY_CONNECTION Then
                    Dim srv As IDtsConnectionService = TryCast(_serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
                    If srv IsNot Nothing Then
                        ' "SALESFORCE TF" is the connection type passed to the designer service;
                        ' the returned list holds whatever managers the dialog created.
                        Dim connections As System.Collections.ArrayList = srv.CreateConnection("SALESFORCE TF")
                        If connections IsNot Nothing AndAlso connections.Count > 0 Then
                            cm = TryCast(connections(0), ConnectionManager)
                            SaveConnectionManager(cm, "SALESFORCE", _dtsObject)
                            ConnectionComboBox.Properties.Items.Add(cm.Name)
                            ConnectionComboBox.SelectedIndex = ConnectionComboBox.Properties.Items.Count - 1
                        Else
                            ConnectionComboBox.SelectedIndex = 0
                        End If
                        Exit Sub
                    End If
                End If

                ' Any real selection is bound to the component right away and enables
                ' GroupControl1, before Save is pressed.
                If ConnectionComboBox.SelectedItem.ToString <> SelectConnectionManager Then
                    cm = GetConnectionManagerByName(ConnectionComboBox.EditValue.ToString, _packageConnections)
                    SaveConnectionManager(cm, "SALESFORCE", _dtsObject)
                    GroupControl1.Enabled = True
                End If

                ' Loads and caches the rules for the chosen manager, so SetAssignmentRules can use
                ' them when an object is picked.
                If cm IsNot Nothing Then
                    LoadAssignmentRules(cm)
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the rule editor with the current connection's rules that apply to the object and
    ''' returns True; it returns False with the editor untouched when there is no manager, no cached
    ''' entry or no matching rule. The placeholder goes first, and the first standard rule is
    ''' preselected. For example, a non-standard rule A and a standard rule B both applying to the
    ''' object give items [placeholder, A, B] with index 2 selected.
    ''' </summary>
    Private Function SetAssignmentRules(objectName As String) As Boolean
        If objectName Is Nothing Then
            Return False
        End If

        Dim connectionManager = GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString, _packageConnections)

        If connectionManager Is Nothing Then
            Return False
        End If

        If Not _runTimeAssignmentRules.ContainsKey(connectionManager.Name) Then
            Return False
        End If

        Dim allAssignmentRulesForConnectionManager = _runTimeAssignmentRules(connectionManager.Name)

        If allAssignmentRulesForConnectionManager Is Nothing Then Return False

        Dim filteredAssignmentRules = allAssignmentRulesForConnectionManager.Where(Function(currentRule) currentRule.AppliesTo(objectName)).ToList()

        If (filteredAssignmentRules Is Nothing) OrElse (filteredAssignmentRules.Count < 1) Then Return False

        filteredAssignmentRules.Insert(0, New AssignmentRule("[No Assignment Rule]", False, String.Empty))

        AssignmentRulesComboBoxEdit.Properties.Items.Clear()
        AssignmentRulesComboBoxEdit.Properties.Items.AddRange(filteredAssignmentRules)
        Dim defaultAssignmentRule As AssignmentRule = filteredAssignmentRules.FirstOrDefault(Function(currentRule) currentRule.IsStandard())
        ' With no standard rule the selection falls to index 0, the placeholder.
        AssignmentRulesComboBoxEdit.SelectedIndex = Convert.ToInt32(IIf(defaultAssignmentRule IsNot Nothing, AssignmentRulesComboBoxEdit.Properties.Items.IndexOf(defaultAssignmentRule), 0))

        Return True
    End Function


    ''' <summary>
    ''' Before listing objects, a connection is acquired and closed as a test; offline mode and any
    ''' failure stop here with a message. Objects are only queried while the list holds at most one
    ''' item (at most the saved name added by LoadBindingProperties), so later clicks reuse the
    ''' list.
    ''' </summary>
    Private Sub ObjectComboBox_Click(sender As Object, e As EventArgs) Handles ObjectComboBox.Click

        Try
            If IsPackageInOfflineMode(GetConnectionManagerFromRuntimeConnection("SALESFORCE", _dtsObject)) Then
                MessageHandler.ShowMessage("Package is in offline mode. Objects will not be queried.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            Dim testConnection As SalesForceConnection = GetRuntimeConnection()
            If testConnection IsNot Nothing Then testConnection.Close()
        Catch
            MessageHandler.ShowMessage("Please choose a connection", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End Try


        Try
            If ObjectComboBox.Properties.Items.Count <= 1 Then
                ' Keeps EditValueChanged from rebuilding metadata when the saved object is
                ' reselected below; the Finally clears the flag even if loading fails.
                _isRefreshingComboboxes = True
                LoadObjects()

                If Not String.IsNullOrEmpty(_dtsObject.CustomPropertyCollection("DestinationObjectName").Value.ToString) Then
                    ' LoadObjects cleared the list, so the saved object is reselected by name when
                    ' it is among the queried objects.
                    ObjectComboBox.SelectedItem = _dtsObject.CustomPropertyCollection("DestinationObjectName").Value.ToString
                End If

                ObjectComboBox.ShowPopup()
                _isRefreshingComboboxes = False
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        Finally
            _isRefreshingComboboxes = False
        End Try

    End Sub

    ''' <summary>
    ''' Colors mapped rows light green and the rest white; negative row handles, which are not data
    ''' rows, are skipped.
    ''' </summary>
    Private Sub GridView1_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        Dim View As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        If e.RowHandle >= 0 Then
            Dim mapping As ExternalColumnMapping = CType(View.GetRow(e.RowHandle), ExternalColumnMapping)
            If mapping.InputColumnID > 0 Then
                e.Appearance.BackColor = Color.LightGreen
            Else
                e.Appearance.BackColor = Color.White
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the box until the value is valid. The limit is 10,000 for Bulk or
    ''' Normal mode and 200 otherwise, so with another mode "500" is rejected, "abc" is rejected as
    ''' not an integer, and 0 is accepted.
    ''' </summary>
    Private Sub BatchSizeTextbox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles BatchSizeTextbox.Validating

        Dim batchSize As Integer = 0
        Dim batchUpperLimit As Integer = BATCH_RECORD_LIMIT

        If CType(ProcessModeLookupEdit.EditValue, SalesForceDestinationMode) = SalesForceDestinationMode.Bulk OrElse CType(ProcessModeLookupEdit.EditValue, SalesForceDestinationMode) = SalesForceDestinationMode.Normal Then
            batchUpperLimit = RECORD_LIMIT_BULK_MODE
        End If

        If Not Integer.TryParse(BatchSizeTextbox.Text, batchSize) Then
            e.Cancel = True
        ElseIf batchSize < 0 Or batchSize > batchUpperLimit Then
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Runs only for a user change. The object, action and mode are written to the component before
    ''' ReinitializeMetaData so the rebuild uses the new choice, then the input lookup and grid are
    ''' rebuilt from the result. The Finally writes the object name again, so it is stored even when
    ''' the rebuild throws.
    ''' </summary>
    Private Sub ObjectComboBox_EditValueChanged(sender As Object, e As EventArgs) Handles ObjectComboBox.EditValueChanged
        If Not _isRefreshingComboboxes AndAlso (Not _hasLoaded) Then
            Dim changedSfObject As String = ObjectComboBox.SelectedItem.ToString
            Try
                Dim action As SalesForceActionTypesEnum = DirectCast(ActionLookupEdit.EditValue, SalesForceActionTypesEnum)
                Dim mode As SalesForceDestinationMode = DirectCast(ProcessModeLookupEdit.EditValue, SalesForceDestinationMode)

                'Allow to run with offline settings..
                _dtsObject.CustomPropertyCollection("DestinationObjectName").Value = changedSfObject
                _dtsObject.CustomPropertyCollection("Action").Value = action
                _dtsObject.CustomPropertyCollection("DestinationMode").Value = mode

                ' Connections are acquired only for the rebuild and released right after, matching
                ' the design-time wrapper's expected call order.
                _designTimeComponent.AcquireConnections(Nothing)
                _designTimeComponent.ReinitializeMetaData()
                _designTimeComponent.ReleaseConnections()

                InputColumnsLookupEdit.DataSource = Nothing
                LoadInputColumnsComboBox()
                InitializeGridView()

                ' Reference field lists are rebuilt from the new grid rows, since the old ones
                ' belonged to the previous object.
                If action = SalesForceActionTypesEnum.Upsert Then LoadReferenceAvailableFields()

                ' Case, lead and account enable the rule editor only when SetAssignmentRules found
                ' matching rules; any other object disables it.
                If changedSfObject.ToLower = LEAD_OBJECT OrElse changedSfObject.ToLower = CASE_OBJECT OrElse changedSfObject.ToLower = ACCOUNT_OBJECT Then
                    AssignmentRulesComboBoxEdit.Enabled = SetAssignmentRules(changedSfObject)
                ElseIf changedSfObject.ToLower = ACCOUNT_OBJECT Then
                    AssignmentRulesComboBoxEdit.Enabled = SetAssignmentRules(changedSfObject) And (action = SalesForceActionTypesEnum.Update)
                Else
                    AssignmentRulesComboBoxEdit.Enabled = False
                End If

                ' Once an object has been chosen, metadata can be refreshed on demand.
                RefreshMetadataButton.Enabled = True
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            Finally
                _dtsObject.CustomPropertyCollection("DestinationObjectName").Value = changedSfObject
            End Try
        End If
    End Sub

    Private Sub InputColumnsLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles InputColumnsLookupEdit.EditValueChanged

    End Sub

    ''' <summary>
    ''' For a user change with a connection and object chosen, the new action is stored and metadata
    ''' is rebuilt, then the grid columns and editors are set for that action. Upsert shows the
    ''' relationship columns in positions 2 to 4 and loads external ID fields; Delete disables the
    ''' object and rule editors and shows the warning.
    ''' </summary>
    Private Sub ActionLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles ActionLookupEdit.EditValueChanged
        If Not _isRefreshingComboboxes AndAlso (Not _hasLoaded) Then
            If ConnectionComboBox.SelectedItem.ToString = SelectConnectionManager Then Return

            If ObjectComboBox.EditValue Is Nothing Then Return

            Try
                Dim action As SalesForceActionTypesEnum = DirectCast(ActionLookupEdit.EditValue, SalesForceActionTypesEnum)
                _dtsObject.CustomPropertyCollection("Action").Value = action

                _designTimeComponent.AcquireConnections(Nothing)

                _designTimeComponent.ReinitializeMetaData()

                _designTimeComponent.ReleaseConnections()

                InputColumnsLookupEdit.DataSource = Nothing

                LoadInputColumnsComboBox()

                InitializeGridView()

                Dim SFObject As String = String.Empty
                If ObjectComboBox.EditValue IsNot Nothing Then
                    SFObject = ObjectComboBox.EditValue.ToString.Trim
                End If

                If action = SalesForceActionTypesEnum.Upsert Then
                    LoadUpsertExternalIDs()
                    LoadReferenceAvailableFields()
                    RelationshipNameColumn.Visible = True
                    RelationshipNameColumn.VisibleIndex = 2
                    ReferenceObjectColumn.Visible = True
                    ReferenceObjectColumn.VisibleIndex = 3
                    ExternalIDColumn.Visible = True
                    ExternalIDColumn.VisibleIndex = 4
                    UpsertExternalIDCombobox.Enabled = True
                    ObjectComboBox.Enabled = True
                    DeleteWarningLabel.Visible = False

                    If Not String.IsNullOrEmpty(SFObject) Then
                        ' Under Upsert only lead and case enable the rule editor; for actions
                        ' other than Upsert and Delete, account enables it as well.
                        If SFObject.ToLower = LEAD_OBJECT OrElse SFObject.ToLower = CASE_OBJECT Then
                            AssignmentRulesComboBoxEdit.Enabled = True
                        End If
                    End If
                Else
                    RelationshipNameColumn.Visible = False
                    ReferenceObjectColumn.Visible = False
                    ExternalIDColumn.Visible = False
                    UpsertExternalIDCombobox.Enabled = False
                    If action = SalesForceActionTypesEnum.Delete Then
                        ObjectComboBox.Enabled = False
                        DeleteWarningLabel.Visible = True
                        AssignmentRulesComboBoxEdit.Enabled = False
                    Else
                        ObjectComboBox.Enabled = True
                        DeleteWarningLabel.Visible = False
                        If Not String.IsNullOrEmpty(SFObject) Then
                            If SFObject.ToLower = LEAD_OBJECT OrElse SFObject.ToLower = CASE_OBJECT OrElse SFObject.ToLower = ACCOUNT_OBJECT Then
                                AssignmentRulesComboBoxEdit.Enabled = True
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the reference-object-to-fields map from the current grid rows. Rows without a
    ''' reference object or field list are skipped, and only the first row for each reference object
    ''' counts. The field list is split on "|", so "Id|Name" becomes "Id" and "Name".
    ''' </summary>
    Private Sub LoadReferenceAvailableFields()
        _filteredAssignmentRules = New Dictionary(Of String, IList(Of String))()
        Dim myMappings As List(Of ExternalColumnMapping) = GridControl1.DataSource

        For Each mapping As ExternalColumnMapping In myMappings
            If String.IsNullOrEmpty(mapping.ReferenceObject) Then Continue For

            If String.IsNullOrEmpty(mapping.ReferenceAvailableFields) Then Continue For

            If _filteredAssignmentRules.ContainsKey(mapping.ReferenceObject) Then Continue For

            Dim availableFields = New List(Of String)()
            availableFields.AddRange(mapping.ReferenceAvailableFields.[Split]("|"c))

            _filteredAssignmentRules.Add(mapping.ReferenceObject, availableFields)
        Next
    End Sub

    ''' <summary>
    ''' Only the RelationshipExternalID column gets a custom editor: a dropdown of the fields known
    ''' for that row's reference object. Other columns, rows without a reference object and objects
    ''' with no field list fall back to the grid's default editor.
    ''' </summary>
    Private Sub GridView1_CustomRowCellEdit(sender As Object, e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs) Handles GridView1.CustomRowCellEdit
        If e.Column.FieldName <> "RelationshipExternalID" Then
            e.RepositoryItem = Nothing
            Exit Sub
        End If


        Dim columnMapping As ExternalColumnMapping = GridView1.GetRow(e.RowHandle)

        If String.IsNullOrEmpty(columnMapping.ReferenceObject) Then
            e.RepositoryItem = Nothing
            Exit Sub
        End If

        Dim myCmb As New DevExpress.XtraEditors.Repository.RepositoryItemComboBox

        ' On a dictionary with no matching key, FirstOrDefault returns a default pair whose Value
        ' is Nothing, which the check below handles.
        Dim availableFields = _filteredAssignmentRules.Where(Function(item) item.Key = columnMapping.ReferenceObject).FirstOrDefault()

        If availableFields.Value Is Nothing Then
            e.RepositoryItem = Nothing
            Exit Sub
        End If

        For Each field As String In availableFields.Value
            myCmb.Items.Add(field)
        Next

        e.RepositoryItem = myCmb

    End Sub

    ''' <summary>
    ''' Lists the selected object's fields that have the externalId flag and enables the editor only
    ''' when at least one exists. The describe result comes from the cache when one is held, so
    ''' later calls do not query again.
    ''' </summary>
    Private Sub LoadUpsertExternalIDs()
        Try
            If CType(ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)), SalesForceActionTypesEnum) = SalesForceActionTypesEnum.Upsert Then

                If ObjectComboBox.SelectedItem IsNot Nothing Then
                    Dim objDesc = GetObjectDescriptionFromSalesForce(ObjectComboBox.SelectedItem.ToString)
                    Dim whatever = objDesc.fields

                    UpsertExternalIDCombobox.Properties.Items.Clear()
                    For y = 0 To whatever.Length - 1
                        If whatever(y).externalId Then
                            UpsertExternalIDCombobox.Properties.Items.Add(whatever(y).name)
                        End If
                    Next

                    If UpsertExternalIDCombobox.Properties.Items.Count = 0 Then
                        UpsertExternalIDCombobox.Enabled = False
                    Else
                        UpsertExternalIDCombobox.Enabled = True
                    End If
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the upsert external ID list in step with the selected object while the action is
    ''' Upsert.
    ''' </summary>
    Private Sub ObjectComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ObjectComboBox.SelectedIndexChanged
        If CType(ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)), SalesForceActionTypesEnum) = SalesForceActionTypesEnum.Upsert Then
            LoadUpsertExternalIDs()
        End If
    End Sub

    ''' <summary>
    ''' Checks, in order, that an object is chosen, a real connection is selected and the package is
    ''' online, then rebuilds metadata for the chosen object and reloads the grid. Under Upsert it
    ''' also reloads the external ID and reference field lists; errors are shown as information
    ''' messages.
    ''' </summary>
    Private Sub RefreshMetadataButton_Click(sender As Object, e As EventArgs) Handles RefreshMetadataButton.Click
        If ObjectComboBox.SelectedItem Is Nothing Then

            MessageHandler.ShowMessage("Please choose an object first", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

        ElseIf ConnectionComboBox.SelectedItem.ToString = SelectConnectionManager Then

            MessageHandler.ShowMessage("Please select a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

        ElseIf IsPackageInOfflineMode(GetConnectionManagerFromRuntimeConnection("SALESFORCE", _dtsObject)) Then

            MessageHandler.ShowMessage("Package is in offline mode. Cannot refresh metadata.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

        Else
            Try
                _dtsObject.CustomPropertyCollection("DestinationObjectName").Value = ObjectComboBox.SelectedItem.ToString

                _designTimeComponent.AcquireConnections(Nothing)

                _designTimeComponent.ReinitializeMetaData()

                _designTimeComponent.ReleaseConnections()

                InputColumnsLookupEdit.DataSource = Nothing

                LoadInputColumnsComboBox()
                InitializeGridView()

                If ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)) IsNot Nothing Then
                    If CType(ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)), SalesForceActionTypesEnum) = SalesForceActionTypesEnum.Upsert Then
                        LoadUpsertExternalIDs()
                        LoadReferenceAvailableFields()
                    End If
                End If
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Refreshes the input column choices from the full input list and the current mappings each
    ''' time the editor gets focus; exceptions are swallowed so entering the editor never shows an
    ''' error.
    ''' </summary>
    Private Sub InputColumnsLookupEdit_Enter(sender As Object, e As EventArgs) Handles InputColumnsLookupEdit.Enter
        Try
            CommonMethods.ReloadLookupEditColumns(DirectCast(sender, DevExpress.XtraEditors.LookUpEdit), _inputColumns, DirectCast(GridControl1.DataSource, List(Of ExternalColumnMapping)))
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Set the batch size, if processing records as a batch then show customized message on screen giving user info 
    ''' to user about the batch size
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ProcessModeLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles ProcessModeLookupEdit.EditValueChanged
        ' Bulk and Normal get the 10,000 label and editable concurrency. Other modes get the 200
        ' label, and focus is moved into the batch size box and back out so that its Validating
        ' event checks the current value against the new limit.
        If CType(ProcessModeLookupEdit.EditValue, SalesForceDestinationMode) = SalesForceDestinationMode.Bulk OrElse CType(ProcessModeLookupEdit.EditValue, SalesForceDestinationMode) = SalesForceDestinationMode.Normal Then
            BatchSizeLabel.Text = "10,000 or less"
            BulkConcurrencyModeLookupEdit.Enabled = True
        Else
            BatchSizeLabel.Text = "200 or less"
            BatchSizeTextbox.Focus()
            ProcessModeLookupEdit.Focus()
            BulkConcurrencyModeLookupEdit.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Closes without writing the remaining settings; values that handlers already wrote to the
    ''' component, such as the object, action or legacy output flag, are kept.
    ''' </summary>
    Private Sub btnCancelButton_Click(sender As Object, e As EventArgs) Handles btnCancelButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Defers to the shared lookup in the connection manager project, so every connection lookup in
    ''' this form resolves the runtime connection the same way.
    ''' </summary>
    Protected Overrides Function GetConnectionManagerFromRuntimeConnection(runtimeConnectionName As String, metaData As IDTSComponentMetaData100) As ConnectionManager
        Return SalesForceConnectionManager.SharedMethods.GetConnectionManagerFromRuntimeCollection(runtimeConnectionName, metaData)
    End Function

    ''' <summary>
    ''' Written straight to the component on each change, not held until Save.
    ''' </summary>
    Private Sub UseLegacyOutputModeCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles UseLegacyOutputModeCheckBox.CheckedChanged
        _dtsObject.CustomPropertyCollection("UseLegacyOutputMode").Value = UseLegacyOutputModeCheckBox.Checked
    End Sub

    ''' <summary>
    ''' Only warns in offline mode; the action can still be changed.
    ''' </summary>
    Private Sub ActionLookupEdit_Click(sender As Object, e As EventArgs) Handles ActionLookupEdit.Click
        If IsPackageInOfflineMode(GetConnectionManagerFromRuntimeConnection("SALESFORCE", _dtsObject)) Then
            MessageHandler.ShowMessage("Package is in offline mode. Changing the action causes the metadata to be queried from salesforce and cannot be executed in Offline mode.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End If
    End Sub

#End Region

End Class


End Namespace
