' Edits the design-time settings of a pipeline component that writes rows to a Salesforce object,
' then writes the user's choices back into the component's custom properties and input metadata.
' On Load, saved properties are read into the controls. The object list, object descriptions and
' assignment rules are fetched from Salesforce through the component's SALESFORCE connection
' manager. Changing the object or action, or clicking Refresh, calls AcquireConnections,
' ReinitializeMetaData and ReleaseConnections on the design-time wrapper, then rebuilds the
' input-column lookup and the mapping grid from the refreshed metadata. The _isLoadingForm and
' _isLoadingDropdown flags keep the change handlers from doing this while code, rather than the
' user, is filling the controls. Save validates the inputs, clears every input column's external
' link, and reapplies the links from the grid.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports ZENMEFEN.TaskFactory.SalesForce.Service
Imports ZENMEFEN.TaskFactory.SalesForceConnectionManager
Imports ZENMEFEN.TaskFactory.SharedMethods
Imports ZENMEFEN.TaskFactory.Enums
Imports ZENMEFEN.TaskFactory.CommonMethods

Namespace SalesForceDestination.UI
Public Class SalesForceDestinationForm
    Inherits ZENMEFEN.TaskFactory.BaseForm
    ''' <summary>
    ''' Upper batch size accepted by BatchSizeTextbox_Validating when the process mode is neither
    ''' bulk mode; the label then reads "200 or less".
    ''' </summary>
    Const MaxNormalBatchSize As Integer = 200
    ''' <summary>
    ''' Upper batch size accepted when the mode is BulkApi or BulkApiWithParallelConcurrency,
    ''' matching the "10,000 or less" label.
    ''' </summary>
    Const MaxBulkBatchSize As Integer = 10000
    ''' <summary>
    ''' Sentinel entry in the connection combo; selecting it opens the create-connection dialog
    ''' instead of choosing an existing manager.
    ''' </summary>
    Const CreateSalesforceConnection As String = "<Create New SalesForce.com Connection...>"

    ''' <summary>
    ''' Run by LoadAssignmentRules once per connection manager name; each returned record goes
    ''' through AssignmentRule.TryParse, and records that fail to parse are dropped.
    ''' </summary>
    Const AssignmentRulesQuery As String = "SELECT Name, Active, SobjectType, Id FROM AssignmentRule"
    Const TerritoryAssignmentRulesQuery As String = "SELECT MasterLabel, IsActive, ObjectType, Id From ObjectTerritory2AssignmentRule"

    ''' <summary>
    ''' Lower-case object names compared against ToLower of the chosen object; only these objects
    ''' can get an enabled assignment rule combo.
    ''' </summary>
    Const CaseString As String = "case"
    Const LeadString As String = "lead"
    Const AccountString As String = "account"

    ''' <summary>
    ''' Describe results keyed by the object name exactly as passed to GetSObject, using the default
    ''' case-sensitive comparer, so "Lead" and "lead" are cached separately; a second request for
    ''' the same name is answered from here without calling describeSObject.
    ''' </summary>
    Private ReadOnly _objectCache As New Dictionary(Of String, DescribeSObjectResult)

    Private ReadOnly _connections As Connections = Nothing
    Private ReadOnly _metaData As IDTSComponentMetaData100 = Nothing
    Private ReadOnly _designTimeComponent As CManagedComponentWrapper = Nothing
    Private ReadOnly _serviceProvider As IServiceProvider

    ''' <summary>
    ''' Rules per connection manager name. An entry is added only when the query returns at least
    ''' one record, so a manager with no rules is queried again the next time LoadAssignmentRules
    ''' sees it.
    ''' </summary>
    Private ReadOnly _assignmentRulesDictionary As New Dictionary(Of String, List(Of AssignmentRule))
    ''' <summary>
    ''' True for the whole of Form1_Load, so the EditValueChanged handlers skip metadata
    ''' reinitialisation while saved properties are pushed into the controls.
    ''' </summary>
    Private _isLoadingForm As Boolean = False

    ''' <summary>
    ''' Data source of the mapping grid, one item per external metadata column; SaveButton_Click
    ''' reads this same list back through GridControl1.DataSource.
    ''' </summary>
    Private _mappings As List(Of ExternalColumnMapping)

    'Set while the object combo box is being loaded by code instead of by the user changing a value.
    Private _isLoadingDropdown As Boolean = False

    ''' <summary>
    ''' Maps a reference object name to its candidate external ID field names; built by
    ''' FillExternalIdColumnsList and read by GridView1_CustomRowCellEdit for the per-row dropdown.
    ''' </summary>
    Private _externalIdHash As New Dictionary(Of String, IList(Of String))

    ''' <summary>
    ''' Input columns without the "&lt;ignore&gt;" entry; handed to ReloadLookupEditColumns each
    ''' time the input column lookup gains focus.
    ''' </summary>
    Private _listOfAvailableColumns As New List(Of ListItem)

    ''' <summary>
    ''' Connect returns an untyped object; the cast fails with an exception if the connection yields
    ''' anything other than a SforceService.
    ''' </summary>
    Private Function GetSForceService(connection As SalesForceConnection) As SforceService
        Return DirectCast(connection.Connect(), SforceService)
    End Function

    ''' <summary>
    ''' Acquires the <see cref="SalesForceConnection"/> from the component's SalesForce connection manager.
    ''' </summary>
    ''' <returns></returns>
    Private Function GetSForceConnectionManager() As SalesForceConnection
        ' Callers own the returned connection and must Close it; every caller in this form does so
        ' in a Finally block or right after use.
        Dim result As SalesForceConnection
        Dim manager As ConnectionManager = GetConnectionManagerFromRuntimeConnection("SALESFORCE", _metaData)
        ' Throws rather than returning Nothing, so callers such as ObjectComboBox_Click treat
        ' offline mode as a failed connection.
        If IsPackageInOfflineMode(manager) Then
            Throw New Exception("Package is in offline mode. Cannot acquire a connection.")
        Else

            ' The inner object can be either of two connection manager types; both are asked for a
            ' connection with no transaction and the result is cast to SalesForceConnection.
            If TypeOf (manager.InnerObject) Is SalesForceConnectionManager.SalesForceConnectionManager Then
                result = DirectCast(DirectCast(manager.InnerObject, SalesForceConnectionManager.SalesForceConnectionManager).AcquireConnection(Nothing), SalesForceConnection)
            Else
                result = DirectCast(DirectCast(manager.InnerObject, TaskFactorySalesForceConnectionManager).AcquireConnection(Nothing), SalesForceConnection)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' The setter ignores the assigned value, so the help key stays fixed.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-salesforcedestination"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Sub New(ByVal connections As Connections,
                   ByVal variables As Variables,
                   ByVal metaData As IDTSComponentMetaData100,
                   serviceProvider As IServiceProvider)

        MyBase.New()
        _serviceProvider = serviceProvider

        'Unit testing was showing that doing this in the code slowed stuff down.
        Try
            ' A failure while applying the skin is caught and discarded, so the dialog still opens
            ' with the default look.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
            Dim es = ex
        End Try

        ' The loading indicator covers InitializeComponent and all control setup; the Finally
        ' block hides it even when setup throws.
        ShowLoading("DevExpress.XtraGrid", "")
        InitializeComponent()
        Try
            _connections = connections
            _metaData = metaData
            _serviceProvider = serviceProvider
            ' Design-time wrapper kept for the whole dialog; every metadata refresh in this form
            ' goes through it.
            _designTimeComponent = metaData.Instantiate()

            ' Fills the lookup only while its DataSource is Nothing; later refreshes set
            ' DataSource to Nothing first to force a rebuild.
            LoadInputColumnsComboBox()
            LoadTaskActionComboBox()

            ' The text argument becomes the combo's prompt, and the enum values become the
            ' selectable items.
            LoadComboBoxWithEnum(ProcessModeLookupEdit, GetType(SalesForceDestinationMode), "Select Mode")
            LoadComboBoxWithEnum(BulkConcurrencyModeLookupEdit, GetType(SalesForceBulkJob.ConcurrencyModeEnum), "Select Concurrency")
            SetupMappingsGrid()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        Finally
            HideLoading()
        End Try
    End Sub

    ''' <summary>
    ''' Maps combo index to row disposition: 0 fail, 1 redirect, 2 ignore. Any other disposition is
    ''' shown as index 0, and any other index is read back as RD_FailComponent, so an unsupported
    ''' stored value is saved as RD_FailComponent.
    ''' </summary>
    Private Property ErrorHandlingOption() As DTSRowDisposition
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
    End Property

    Private Sub LoadTaskActionComboBox()
        ' Built only once per form, because the check on DataSource skips later calls.
        If Me.ActionLookupEdit.Properties.DataSource Is Nothing Then

            Dim actionList As New List(Of ListItem)
            ' Display text is the enum member name with underscores replaced by spaces, so a
            ' member named A_B appears as "A B".
            For Each value In System.Enum.GetValues(GetType(SalesForceActionTypesEnum))
                actionList.Add(New ListItem With {.Value = value,
                                                  .Text = System.Enum.GetName(GetType(SalesForceActionTypesEnum), value).Replace("_", " ")
                               })

            Next

            ' Column 0 holds the enum value and is hidden. Other methods read it through
            ' GetColumnValue(Columns(0)) to get the action's numeric value.
            Me.ActionLookupEdit.Properties.Columns.Add(New LookUpColumnInfo("Value"))
            Me.ActionLookupEdit.Properties.Columns(0).Visible = False
            Me.ActionLookupEdit.Properties.Columns.Add(New LookUpColumnInfo("Text"))
            Me.ActionLookupEdit.Properties.Columns(1).Caption = "Select Action"

            Me.ActionLookupEdit.Properties.DisplayMember = "Text"
            Me.ActionLookupEdit.Properties.ValueMember = "Value"
            Me.ActionLookupEdit.Properties.DataSource = actionList

        End If
    End Sub

    Private Sub SetupMappingsGrid()
        ' A fresh list is built from metadata on every call, so grid edits not yet saved are
        ' discarded by any refresh.
        _mappings = New List(Of ExternalColumnMapping)

        ' Input columns are copied once so each external column can be matched without
        ' re-enumerating the collection.
        Dim l As List(Of IDTSInputColumn100) = _metaData.InputCollection(0).InputColumnCollection.OfType(Of IDTSInputColumn100)().ToList
        For Each outputColumn As IDTSExternalMetadataColumn100 In _metaData.InputCollection(0).ExternalMetadataColumnCollection
            Dim mapping As New ExternalColumnMapping
            mapping.ExternalColumnID = outputColumn.ID
            mapping.ExternalColumnName = outputColumn.Name

            ' Each reference-related custom property falls back to an empty string when it is
            ' absent, so later String.IsNullOrEmpty checks cover both cases.
            mapping.RelationshipName = GetCustomPropertyValueInCollection(outputColumn.CustomPropertyCollection, "RelationshipName", String.Empty).ToString
            mapping.ReferenceObject = GetCustomPropertyValueInCollection(outputColumn.CustomPropertyCollection, "ReferenceType", String.Empty).ToString
            mapping.RelationshipExternalID = GetCustomPropertyValueInCollection(outputColumn.CustomPropertyCollection, "ExternalID", String.Empty).ToString
            mapping.ReferenceAvailableFields = GetCustomPropertyValueInCollection(outputColumn.CustomPropertyCollection, "AvailableRefFields", String.Empty).ToString
            ' An input column counts as mapped when its ExternalMetadataColumnID equals this
            ' external column's ID; otherwise InputColumnID keeps its default, which Save and row
            ' styling treat as unmapped.
            Dim foundColumn As IDTSInputColumn100 = l.FirstOrDefault(Function(x) x.ExternalMetadataColumnID = outputColumn.ID)
            If foundColumn IsNot Nothing Then
                mapping.InputColumnID = foundColumn.ID
                mapping.InputColumnName = foundColumn.Name
            End If

            _mappings.Add(mapping)
        Next
        GridControl1.DataSource = _mappings
    End Sub

    Protected Sub LoadInputColumnsComboBox()

        If InputColumnsLookupEdit.DataSource Is Nothing Then

            InputColumnsLookupEdit.Columns.Clear()
            ' Items carry the input column ID as Value, the same ID stored in
            ' ExternalColumnMapping.InputColumnID.
            Dim it As List(Of ListItem) = New List(Of ListItem)()

            For Each inputColumn As IDTSInputColumn100 In _metaData.InputCollection(0).InputColumnCollection
                it.Add(New ListItem() With {
                            .Value = inputColumn.ID,
                            .Text = inputColumn.Name
                       })
            Next

            ' The copy is taken before "<ignore>" is inserted, so _listOfAvailableColumns holds
            ' only real columns.
            _listOfAvailableColumns = it.ToList()
            ' "<ignore>" uses value 0, the value SaveButton_Click and the row style treat as "no
            ' input column".
            it.Insert(0, New ListItem() With {
                            .Value = 0,
                            .Text = "<ignore>"
                       })
            With Me.InputColumnsLookupEdit
                .Columns.Add(New LookUpColumnInfo("Value"))
                .Columns(0).Visible = False

                .Columns.Add(New LookUpColumnInfo("Text"))
                .Columns(1).Caption = "Input Columns"

                .DisplayMember = "Text"
                .ValueMember = "Value"
                .DataSource = it
            End With
        End If
    End Sub

    ''' <summary>
    ''' Returns the first input column linked to the given external column ID, or Nothing when no
    ''' input column is linked to it.
    ''' </summary>
    Private Function FindInputColumnByExternalID(ByVal columnId As Integer) As IDTSInputColumn100
        For Each inputColumn As IDTSInputColumn100 In _metaData.InputCollection(0).InputColumnCollection
            If inputColumn.ExternalMetadataColumnID = columnId Then
                Return inputColumn
            End If
        Next
        Return Nothing
    End Function

    Private Sub FillObjectComboBox()
        ' Lists only queryable objects from describeGlobal. If the call fails after Clear, the
        ' combo stays empty and the error is shown; the connection is closed either way.
        ShowLoading(String.Empty, "Loading SalesForce Objects...")
        Dim sForceConnection As SalesForceConnection = Nothing
        Try
            sForceConnection = GetSForceConnectionManager()

            ObjectComboBox.Properties.Items.Clear()

            Dim result As DescribeGlobalResult = GetSForceService(sForceConnection).describeGlobal()
            For i As Integer = 0 To result.sobjects.Length - 1
                If result.sobjects(i).queryable Then
                    ObjectComboBox.Properties.Items.Add(result.sobjects(i).name)
                End If
            Next

        Catch ex As Exception
            MessageHandler.ShowErrorMessage("Could not load objects: " & ex.Message, "Error", Nothing, False)
        Finally
            If sForceConnection IsNot Nothing Then
                sForceConnection.Close()
            End If
            HideLoading()
        End Try
    End Sub

    ''' <summary>
    ''' On any failure the error is shown and Nothing is returned; the connection is opened before
    ''' the cache check, so even cached lookups need a reachable connection manager.
    ''' </summary>
    Private Function GetSObject(ByVal objectName As String) As DescribeSObjectResult
        Dim sForceConnection As SalesForceConnection = Nothing
        Try
            sForceConnection = GetSForceConnectionManager()
            If _objectCache.ContainsKey(objectName) Then
                Return _objectCache(objectName)
            End If

            Dim result As DescribeSObjectResult = GetSForceService(sForceConnection).describeSObject(objectName)

            _objectCache.Add(objectName, result)

            Return result
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("Could not retrieve metadata for " & objectName & ". Error was " & ex.Message, "Error", Nothing, False)
            Return Nothing
        Finally
            If sForceConnection IsNot Nothing Then
                sForceConnection.Close()
            End If
        End Try
    End Function

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As EventArgs) Handles Me.Load

        Try
            TaskNameLabel.Text = "SalesForce.com Destination"
            TaskDescriptionLabel.Text = "Configure the properties below to insert data into a SalesForce.com object"
            IconPictureBox.Image = My.Resources.SalesforceDestination_small

            ' Set before anything fills the controls; reset in Finally so the change handlers work
            ' again after Load, even if loading failed.
            _isLoadingForm = True
            ' Fills the connection combo and preselects the manager the component already
            ' references, if any.
            LoadConnectionManagers("SALESFORCE", ConnectionComboBox, _connections, GetConnectionManagerID("SALESFORCE", _metaData), CreateSalesforceConnection, False)

            LoadCustomProperties()

            ' Rules are fetched only when the component already has a SALESFORCE connection
            ' assigned.
            If Not String.IsNullOrEmpty(GetConnectionManagerID("SALESFORCE", _metaData)) Then
                LoadAssignmentRules(GetConnectionManagerFromRuntimeConnection("SALESFORCE", _metaData))
            End If

            ' Shows the delete warning when the saved action is Delete; set after
            ' LoadCustomProperties has pushed the action into the lookup.
            If DirectCast(ActionLookupEdit.EditValue, SalesForceActionTypesEnum) = SalesForceActionTypesEnum.Delete Then
                DeleteWarningLabel.Visible = True
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        Finally
            _isLoadingForm = False
        End Try
    End Sub

    Private Sub LoadAssignmentRules(ByVal manager As ConnectionManager)
        ' Runs at most once per manager name while rules are cached; a Nothing manager is ignored.
        If manager IsNot Nothing AndAlso Not _assignmentRulesDictionary.ContainsKey(manager.Name) Then
            Dim sForceConnection As SalesForceConnection = SalesForceConnectionManager.SharedMethods.GetConnectionFromConnectionManager(manager)

            If sForceConnection IsNot Nothing Then
              ' The Finally block closes the connection whether the query succeeds or throws;
              ' exceptions still reach the caller's handler.
              Try
                Dim service As SforceService = GetSForceService(sForceConnection)

                If service IsNot Nothing Then

                    Dim result As QueryResult = service.query(AssignmentRulesQuery)

                    ' An empty or missing result adds no dictionary entry, which later makes
                    ' PopulateAssignmentRulesComboBox return False for that manager.
                    If result IsNot Nothing AndAlso result.records IsNot Nothing AndAlso result.records.Any Then
                        Dim items As New List(Of AssignmentRule)()
                        For Each record As sObject In result.records
                            Dim parsedValue As AssignmentRule = Nothing
                            If AssignmentRule.TryParse(record, parsedValue) Then
                                items.Add(parsedValue)
                            End If
                        Next

                        _assignmentRulesDictionary.Add(manager.Name, items)
                    End If
                End If
              Finally
                sForceConnection.Close()
              End Try
            End If
        End If
    End Sub

    'all from meta data
    Private Sub LoadCustomProperties()
        ' Only the saved object name is added to the object combo, so it holds a single item until
        ' ObjectComboBox_Click fetches the full list.
        BatchSizeTextbox.Text = _metaData.CustomPropertyCollection("BatchSize").Value.ToString()
        Dim objectName As String = If(_metaData.CustomPropertyCollection("DestinationObjectName").Value IsNot Nothing, _metaData.CustomPropertyCollection("DestinationObjectName").Value.ToString(), String.Empty).ToString

        If Not String.IsNullOrEmpty(objectName) Then
            ObjectComboBox.Properties.Items.Add(objectName)
            ObjectComboBox.SelectedIndex = 0
            RefreshMetadataButton.Enabled = True
            ' For Lead, Case or Account, the rule combo is enabled only when rules were available,
            ' and only then is the saved rule reselected.
            If objectName.ToLower = LeadString OrElse objectName.ToLower = CaseString OrElse objectName.ToLower = AccountString Then
                AssignmentRulesComboBoxEdit.Enabled = PopulateAssignmentRulesComboBox(objectName)
                If AssignmentRulesComboBoxEdit.Enabled Then
                    TrySelectPreviousAssignmentRule()
                End If
            End If
        End If

        If _metaData.CustomPropertyCollection("Monitor the bulk batch and wait for results").Value IsNot Nothing Then
            MonitorBulkResultsCheckbox.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection("Monitor the bulk batch and wait for results").Value)
        End If

        If _metaData.CustomPropertyCollection("Action").Value IsNot Nothing Then
            ' Upsert shows the relationship columns and rebuilds the external ID choices from the
            ' stored AvailableRefFields; Delete disables the rule combo.
            Dim action As SalesForceActionTypesEnum = CType(_metaData.CustomPropertyCollection("Action").Value, SalesForceActionTypesEnum)
            ActionLookupEdit.EditValue = action
            Select Case action
                Case SalesForceActionTypesEnum.Upsert
                    RelationshipNameColumn.Visible = True
                    ReferenceObjectColumn.Visible = True
                    ExternalIDColumn.Visible = True
                    FillExternalIdColumnsList()
                Case SalesForceActionTypesEnum.Delete
                    AssignmentRulesComboBoxEdit.Enabled = False
            End Select

        End If

        If _metaData.CustomPropertyCollection("DestinationMode").Value IsNot Nothing Then
            Dim destinationMode As SalesForceDestinationMode = CType(_metaData.CustomPropertyCollection("DestinationMode").Value, SalesForceDestinationMode)

            ' Setting EditValue raises ProcessModeLookupEdit_EditValueChanged, which also updates
            ' the batch size label.
            ProcessModeLookupEdit.EditValue = destinationMode

            If _metaData.CustomPropertyCollection("Bulk Mode Job Concurrency Mode (Parallel or Serial)").Value IsNot Nothing Then

                BulkConcurrencyModeLookupEdit.EditValue = CType(_metaData.CustomPropertyCollection("Bulk Mode Job Concurrency Mode (Parallel or Serial)").Value, SalesForceBulkJob.ConcurrencyModeEnum)
            End If

            ' Concurrency is enabled for every mode except REST.
            If destinationMode <> SalesForceDestinationMode.REST Then
                BulkConcurrencyModeLookupEdit.Enabled = True
            End If
        End If


        ' Compares the action's numeric value with 1, the same test used by
        ' FillExternalIDComboBox, ObjectComboBox_SelectedIndexChanged and the Refresh handler,
        ' before restoring the saved upsert external ID as the only item.
        If ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)) IsNot Nothing Then
            If _metaData.CustomPropertyCollection("UpsertExternalID").Value.ToString.Length > 0 Then
                If CType(ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)), Integer) = 1 Then
                    UpsertExternalIDCombobox.Properties.Items.Add(_metaData.CustomPropertyCollection("UpsertExternalID").Value)
                    UpsertExternalIDCombobox.SelectedIndex = 0
                    UpsertExternalIDCombobox.Enabled = True
                End If
            End If
        End If


        Dim legacyOutputModeProperty As IDTSCustomProperty100 = _metaData.CustomPropertyCollection("UseLegacyOutputMode")
        If legacyOutputModeProperty IsNot Nothing Then
            ' DirectCast requires the stored value to already be a Boolean.
            Me.UseLegacyOutputModeCheckBox.Checked = DirectCast(legacyOutputModeProperty.Value, Boolean)
        Else
            Me.UseLegacyOutputModeCheckBox.Checked = False
        End If

        ' Goes through the ErrorHandlingOption setter, so an unsupported disposition shows as
        ' index 0.
        ErrorHandlingOption = _metaData.InputCollection(0).ErrorRowDisposition

    End Sub

    ''' <summary>
    ''' Restores the saved rule by comparing the stored AssignmentRule text with each rule's
    ''' ToString, among rules that apply to the saved object.
    ''' </summary>
    Private Sub TrySelectPreviousAssignmentRule()

        Dim objectName As String = Nothing
        If GetCustomProperty("DestinationObjectName", objectName) Then
            Dim assignmentRuleDescription As String = Nothing
            If GetCustomProperty("AssignmentRule", assignmentRuleDescription) Then
                If assignmentRuleDescription = "[No Assignment Rule]" Then
                    ' Index 0 is the "[No Assignment Rule]" placeholder inserted by
                    ' PopulateAssignmentRulesComboBox.
                    Me.AssignmentRulesComboBoxEdit.SelectedIndex = 0
                Else
                    Dim connMgr As ConnectionManager = GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString, _connections)

                    If connMgr IsNot Nothing Then
                        ' The dictionary lookup finds its key here because this method runs only
                        ' after PopulateAssignmentRulesComboBox returned True for the same
                        ' selected manager.
                        Dim rule = _assignmentRulesDictionary(connMgr.Name).FirstOrDefault(Function(rule2) rule2.AppliesTo(objectName) AndAlso rule2.ToString() = assignmentRuleDescription)
                        If rule IsNot Nothing Then
                            ' The rule found is the same instance PopulateAssignmentRulesComboBox
                            ' added to the items, so IndexOf locates it; -1 leaves the default
                            ' selection in place.
                            Dim idx As Integer = AssignmentRulesComboBoxEdit.Properties.Items.IndexOf(rule)
                            If idx <> -1 Then
                                AssignmentRulesComboBoxEdit.SelectedIndex = idx
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns False for a null or blank name, or when the property or its value is Nothing. An
    ''' empty string value still returns True.
    ''' </summary>
    Private Function GetCustomProperty(propertyName As String, ByRef propertyValue As String) As Boolean
        If propertyName Is Nothing Then
            Return False
        End If

        If String.IsNullOrEmpty(propertyName.Trim()) Then
            Return False
        End If

        propertyValue = If(_metaData.CustomPropertyCollection(propertyName) IsNot Nothing AndAlso _metaData.CustomPropertyCollection(propertyName).Value IsNot Nothing, _metaData.CustomPropertyCollection(propertyName).Value.ToString(), Nothing)

        If propertyValue Is Nothing Then
            Return False
        End If

        Return True
    End Function

    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles SaveButton.Click
        ' Checks run in order: connection, batch size, action, mode, upsert ID, then mapping rows.
        ' The first failure shows a message and leaves without closing. UpsertExternalID is
        ' written as soon as it passes, before the mapping check runs.
        Try
            'do all checking here
            Dim connectionString As String = String.Empty
            If ConnectionComboBox.SelectedItem IsNot Nothing Then
                connectionString = ConnectionComboBox.EditValue.ToString().Trim()
            End If

            Dim batchSize As String = BatchSizeTextbox.Text.Trim()
            ' An empty lookup gives Nothing, which becomes a Nullable with no value and fails the
            ' HasValue check below.
            Dim action As Nullable(Of SalesForceActionTypesEnum) = DirectCast(ActionLookupEdit.EditValue, Nullable(Of SalesForceActionTypesEnum))
            Dim destinationMode As Nullable(Of SalesForceDestinationMode) = DirectCast(ProcessModeLookupEdit.EditValue, Nullable(Of SalesForceDestinationMode))

            Dim selectedObject As String = String.Empty

            If ObjectComboBox.EditValue IsNot Nothing Then
                selectedObject = ObjectComboBox.EditValue.ToString().Trim()
            End If

            Dim selectedAssignmentRule As AssignmentRule = Nothing
            If AssignmentRulesComboBoxEdit.EditValue IsNot Nothing Then
                selectedAssignmentRule = CType(AssignmentRulesComboBoxEdit.EditValue, AssignmentRule)
            End If

            ' SelectConnectionManager is the placeholder entry from the base form; selecting it
            ' counts as no connection.
            If String.IsNullOrEmpty(connectionString) OrElse connectionString = SelectConnectionManager Then
                MessageHandler.ShowMessage("Please select a Connection Manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            ' Only emptiness is checked here; the numeric range is enforced by
            ' BatchSizeTextbox_Validating.
            If String.IsNullOrEmpty(batchSize) Then
                MessageHandler.ShowMessage("Please enter a Batch Size.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If Not action.HasValue Then
                MessageHandler.ShowMessage("Please select an Action for this task.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If Not destinationMode.HasValue Then
                MessageHandler.ShowMessage("Please select a Process Mode for this task.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If action.Value = SalesForceActionTypesEnum.Upsert Then
                Dim upsertIdentifier As String = String.Empty

                If UpsertExternalIDCombobox.EditValue IsNot Nothing Then
                    upsertIdentifier = UpsertExternalIDCombobox.EditValue.ToString().Trim()
                End If

                If String.IsNullOrEmpty(upsertIdentifier) Then
                    MessageHandler.ShowMessage("Please select the Upsert External ID.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                Else
                    _metaData.CustomPropertyCollection("UpsertExternalID").Value = upsertIdentifier
                End If
            End If

            Dim metamaps As List(Of ExternalColumnMapping) = DirectCast(GridControl1.DataSource, List(Of ExternalColumnMapping))

            For Each mapItem In metamaps

                ' A row with a relationship external ID but no input column (ID 0) stops the save;
                ' such a row has nothing to send for that reference.
                If Not String.IsNullOrEmpty(mapItem.RelationshipExternalID) And mapItem.InputColumnID = 0 Then

                    MessageHandler.ShowMessage(String.Format("You have selected an external id column for '{0}' but have no mapped the column to an input column. Please map '{0}' to an input column.", mapItem.ExternalColumnName), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return
                End If

            Next


            If Not String.IsNullOrEmpty(selectedObject) Then
                _metaData.CustomPropertyCollection("DestinationObjectName").Value = selectedObject
            End If

            ' The manager is looked up by the combo text, which LoadConnectionManagers fills with
            ' manager names.
            SaveConnectionManager(_connections(connectionString), "SALESFORCE", _metaData)

            _metaData.CustomPropertyCollection("BatchSize").Value = batchSize
            _metaData.CustomPropertyCollection("Action").Value = action.Value

            ' With no rule selected, the previously stored AssignmentRule and AssignmentRuleId are
            ' kept unchanged.
            If selectedAssignmentRule IsNot Nothing Then
                _metaData.CustomPropertyCollection("AssignmentRule").Value = selectedAssignmentRule.Name
                _metaData.CustomPropertyCollection("AssignmentRuleId").Value = selectedAssignmentRule.Id
            End If

            _metaData.CustomPropertyCollection("DestinationMode").Value = destinationMode.Value
            ' An empty concurrency selection is cast from Nothing and stored as the enum's zero
            ' value.
            _metaData.CustomPropertyCollection("Bulk Mode Job Concurrency Mode (Parallel or Serial)").Value = DirectCast(BulkConcurrencyModeLookupEdit.EditValue, SalesForceBulkJob.ConcurrencyModeEnum)
            _metaData.CustomPropertyCollection("UseLegacyOutputMode").Value = Me.UseLegacyOutputModeCheckBox.Checked
            _metaData.CustomPropertyCollection("Monitor the bulk batch and wait for results").Value = MonitorBulkResultsCheckbox.Checked

            '' START PROCESS TO SAVE MAPPINGS ''
            For Each inputColumn As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In _metaData.InputCollection(0).InputColumnCollection
                ' Every link is cleared first, so columns that were unmapped in the grid lose
                ' their old external column link.
                inputColumn.ExternalMetadataColumnID = 0
            Next

            For Each mapping As ExternalColumnMapping In metamaps
                ' Mapped rows link the input column and store the chosen relationship external ID.
                ' Unmapped rows get an empty ExternalID, so a previously chosen relationship ID
                ' does not survive unmapping.
                If mapping.InputColumnID > 0 Then
                    _metaData.InputCollection(0).InputColumnCollection.GetObjectByID(mapping.InputColumnID).ExternalMetadataColumnID = mapping.ExternalColumnID
                    Dim outputColumn As IDTSExternalMetadataColumn100 = _metaData.InputCollection(0).ExternalMetadataColumnCollection.GetObjectByID(mapping.ExternalColumnID)
                    SetCustomPropertySafe("ExternalID", mapping.RelationshipExternalID, outputColumn.CustomPropertyCollection, False)

                Else
                    Dim outputColumn As IDTSExternalMetadataColumn100 = _metaData.InputCollection(0).ExternalMetadataColumnCollection.GetObjectByID(mapping.ExternalColumnID)
                    SetCustomPropertySafe("ExternalID", String.Empty, outputColumn.CustomPropertyCollection, False)

                End If
            Next
            ' Read from the combo through ErrorHandlingOption, so indexes outside 0 to 2 save as
            ' RD_FailComponent.
            _metaData.InputCollection(0).ErrorRowDisposition = Me.ErrorHandlingOption

            '' END PROCESS TO SAVE MAPPINGS

            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub ConnectionComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles ConnectionComboBox.SelectedIndexChanged
        Try
            If ConnectionComboBox.SelectedItem IsNot Nothing Then
                Dim connMgr As ConnectionManager = Nothing
                ' The sentinel opens the create-connection dialog for the "SALESFORCE TF" type. A
                ' created manager is saved, added and selected, which raises this handler again
                ' for the new name; a cancelled dialog selects index 0.
                If ConnectionComboBox.SelectedItem.ToString = CreateSalesforceConnection Then
                    Dim connService As IDtsConnectionService = TryCast(_serviceProvider.GetService(GetType(IDtsConnectionService)),
                                                                       IDtsConnectionService)

                    If connService IsNot Nothing Then
                        Dim newConnList As ArrayList = connService.CreateConnection("SALESFORCE TF")

                        If newConnList IsNot Nothing AndAlso newConnList.Count > 0 Then
                            connMgr = TryCast(newConnList(0), ConnectionManager)
                            SaveConnectionManager(connMgr, "SALESFORCE", _metaData)

                            ConnectionComboBox.Properties.Items.Add(connMgr.Name)
                            ConnectionComboBox.SelectedIndex = ConnectionComboBox.Properties.Items.Count - 1
                        Else
                            ConnectionComboBox.SelectedIndex = 0
                        End If

                        ' Leaves without the code below, so assignment rules for a new manager
                        ' load on the re-raised event instead.
                        Exit Sub
                    End If
                End If

                ' Any real manager becomes the component's SALESFORCE runtime connection and
                ' unlocks the settings group.
                If ConnectionComboBox.SelectedItem.ToString <> SelectConnectionManager Then
                    connMgr = GetConnectionManagerByName(ConnectionComboBox.EditValue.ToString(), _connections)
                    SaveConnectionManager(connMgr, "SALESFORCE", _metaData)
                    GroupControl1.Enabled = True
                End If

                ' Remains Nothing when the placeholder is chosen, so no rule query runs for it.
                If connMgr IsNot Nothing Then
                    LoadAssignmentRules(connMgr)
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False, leaving the combo's existing items, when there is no manager, no cached
    ''' rules, or no rule applies to the object type. For example, with two Lead rules where the
    ''' second is standard, the items become placeholder, first, second, and index 2 is selected.
    ''' </summary>
    Private Function PopulateAssignmentRulesComboBox(ByVal sobjectType As String) As Boolean
        If sobjectType Is Nothing Then
            Return False
        End If

        Dim connMgr As ConnectionManager = GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString, _connections)
        If connMgr Is Nothing Then
            Return False
        End If

        If Not _assignmentRulesDictionary.ContainsKey(connMgr.Name) Then
            Return False
        End If

        Dim properties = _assignmentRulesDictionary(connMgr.Name)
        If properties Is Nothing Then
            Return False
        End If

        Dim filteredProperties As List(Of AssignmentRule) = properties.Where(Function(r) r.AppliesTo(sobjectType)).ToList()
        If filteredProperties Is Nothing OrElse filteredProperties.Count < 1 Then
            Return False
        End If

        ' Placeholder at index 0, the entry TrySelectPreviousAssignmentRule selects for "[No
        ' Assignment Rule]".
        filteredProperties.Insert(0, New AssignmentRule("[No Assignment Rule]", False, ""))

        'this for some reason .add throws a handled exception into the visual studio debugger. making visual studio debug
        'unbearably slow.
        Me.AssignmentRulesComboBoxEdit.Properties.Items.Clear()
        Me.AssignmentRulesComboBoxEdit.Properties.Items.AddRange(filteredProperties)


        Dim rule As AssignmentRule = filteredProperties.FirstOrDefault(Function(r) r.IsStandard())

        ' IIf evaluates both branches; Convert.ToInt32 turns the boxed result back into an index,
        ' and index 0 is chosen when no rule is standard.
        Me.AssignmentRulesComboBoxEdit.SelectedIndex = Convert.ToInt32(IIf(rule IsNot Nothing, Me.AssignmentRulesComboBoxEdit.Properties.Items.IndexOf(rule), 0))

        Return True
    End Function

    Private Sub ObjectComboBox_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ObjectComboBox.Click
        Try
            ' Offline packages never query objects. A test connection is opened and closed only to
            ' confirm the manager works; any failure is shown as "Please choose a connection".
            If IsPackageInOfflineMode(GetConnectionManagerFromRuntimeConnection("SALESFORCE", _metaData)) Then
                MessageHandler.ShowMessage("Package is in offline mode. Objects will not be queried.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            Else
                Dim testConnection As SalesForceConnection = GetSForceConnectionManager()
                If testConnection IsNot Nothing Then
                    testConnection.Close()
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowMessage("Please choose a connection", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Return
        End Try


        Try
            ' Reloads only while the combo holds at most the single saved name, so later clicks
            ' keep the already-fetched list.
            If ObjectComboBox.Properties.Items.Count <= 1 Then
                ' Stops ObjectComboBox_EditValueChanged from reinitialising metadata while the
                ' list is refilled and the saved object is reselected.
                _isLoadingDropdown = True
                FillObjectComboBox()

                If Not String.IsNullOrEmpty(_metaData.CustomPropertyCollection("DestinationObjectName").Value.ToString) Then
                    ObjectComboBox.SelectedItem = _metaData.CustomPropertyCollection("DestinationObjectName").Value.ToString
                End If

                ObjectComboBox.ShowPopup()
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        Finally
            _isLoadingDropdown = False
        End Try


    End Sub

    Private Sub GridView1_RowStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs) Handles GridView1.RowStyle
        Dim rowView As GridView = DirectCast(sender, GridView)
        ' Negative handles are group or special rows with no mapping object behind them.
        If e.RowHandle >= 0 Then

            Dim mappingItem As ExternalColumnMapping = DirectCast(rowView.GetRow(e.RowHandle), ExternalColumnMapping)
            ' Mapped rows turn green; InputColumnID 0, the "<ignore>" value, stays white.
            If mappingItem.InputColumnID > 0 Then
                e.Appearance.BackColor = Color.LightGreen
            Else
                e.Appearance.BackColor = Color.White
            End If
        End If
    End Sub

    Private Sub BatchSizeTextbox_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles BatchSizeTextbox.Validating
        Dim value As Integer = 0
        Dim upperBatchSize As Integer = MaxNormalBatchSize

        ' The limit follows the process mode. For example, "250" is cancelled in REST mode, above
        ' 200, but accepted in BulkApi, at or below 10000.
        If CType(ProcessModeLookupEdit.EditValue, Integer) = SalesForceDestinationMode.BulkApi OrElse
            CType(ProcessModeLookupEdit.EditValue, Integer) = SalesForceDestinationMode.BulkApiWithParallelConcurrency Then
            upperBatchSize = MaxBulkBatchSize
        End If

        ' Non-numeric text cancels the focus change; 0 is within range and accepted.
        If Not Integer.TryParse(BatchSizeTextbox.Text, value) Then
            e.Cancel = True
            Exit Sub
        Else
            If value < 0 Or value > upperBatchSize Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub ObjectComboBox_EditValueChanged(sender As Object, e As EventArgs) Handles ObjectComboBox.EditValueChanged
        ' Ignored while code fills the combo, so only a user choice triggers the costly metadata
        ' rebuild.
        If _isLoadingDropdown OrElse _isLoadingForm Then
            Exit Sub
        End If

        Dim selectedObject As String = ObjectComboBox.SelectedItem.ToString

        Try
            Dim selectedAction As SalesForceActionTypesEnum = DirectCast(ActionLookupEdit.EditValue, SalesForceActionTypesEnum)
            Dim selectedDestinationMode As SalesForceDestinationMode = DirectCast(ProcessModeLookupEdit.EditValue, SalesForceDestinationMode)

            ' Object, action and mode are stored before ReinitializeMetaData so they are in place
            ' when the component rebuilds its metadata.
            _metaData.CustomPropertyCollection("DestinationObjectName").Value = selectedObject
            _metaData.CustomPropertyCollection("Action").Value = selectedAction
            _metaData.CustomPropertyCollection("DestinationMode").Value = selectedDestinationMode

            ' Connections are acquired for the rebuild and released right after it, in that order.
            _designTimeComponent.AcquireConnections(Nothing)
            _designTimeComponent.ReinitializeMetaData()
            _designTimeComponent.ReleaseConnections()

            ' Clearing DataSource makes LoadInputColumnsComboBox rebuild the lookup from the new
            ' input columns.
            InputColumnsLookupEdit.DataSource = Nothing
            LoadInputColumnsComboBox()
            SetupMappingsGrid()

            If selectedAction = SalesForceActionTypesEnum.Upsert Then
                FillExternalIdColumnsList()
            End If

            ' Lead, Case and Account get an enabled rule combo only when matching rules exist.
            If selectedObject.ToLower = LeadString OrElse selectedObject.ToLower = CaseString OrElse selectedObject.ToLower = AccountString Then
                AssignmentRulesComboBoxEdit.Enabled = PopulateAssignmentRulesComboBox(selectedObject)
            ElseIf selectedObject.ToLower = AccountString Then
                AssignmentRulesComboBoxEdit.Enabled = PopulateAssignmentRulesComboBox(selectedObject) And selectedAction = SalesForceActionTypesEnum.Update
            Else
                AssignmentRulesComboBoxEdit.Enabled = False
            End If

            RefreshMetadataButton.Enabled = True
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        Finally
            ' The Finally block writes the object name again, so it is stored even if the rebuild
            ' failed.
            _metaData.CustomPropertyCollection("DestinationObjectName").Value = selectedObject
        End Try
    End Sub

    Private Sub InputColumnsLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles InputColumnsLookupEdit.EditValueChanged

    End Sub

    Private Sub ActionLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles ActionLookupEdit.EditValueChanged
        ' Ignored while code is filling controls, and when no connection or object is chosen,
        ' since the rebuild needs both.
        If _isLoadingDropdown OrElse _isLoadingForm Then
            Exit Sub
        End If

        If ConnectionComboBox.SelectedItem.ToString = SelectConnectionManager OrElse ObjectComboBox.EditValue Is Nothing Then
            Exit Sub
        End If

        Try
            Dim selectedAction As SalesForceActionTypesEnum = DirectCast(ActionLookupEdit.EditValue, SalesForceActionTypesEnum)
            _metaData.CustomPropertyCollection("Action").Value = selectedAction

            _designTimeComponent.AcquireConnections(Nothing)
            _designTimeComponent.ReinitializeMetaData()
            _designTimeComponent.ReleaseConnections()

            InputColumnsLookupEdit.DataSource = Nothing
            LoadInputColumnsComboBox()
            SetupMappingsGrid()
            Dim selectedObject As String = String.Empty
            If ObjectComboBox.EditValue IsNot Nothing Then
                selectedObject = ObjectComboBox.EditValue.ToString().Trim()
            End If
            ' Upsert fills both external ID sources and shows the three relationship columns at
            ' grid positions 2 to 4.
            If selectedAction = SalesForceActionTypesEnum.Upsert Then
                FillExternalIDComboBox()
                FillExternalIdColumnsList()
                RelationshipNameColumn.Visible = True
                RelationshipNameColumn.VisibleIndex = 2
                ReferenceObjectColumn.Visible = True
                ReferenceObjectColumn.VisibleIndex = 3
                ExternalIDColumn.Visible = True
                ExternalIDColumn.VisibleIndex = 4
                UpsertExternalIDCombobox.Enabled = True
                ObjectComboBox.Enabled = True
                DeleteWarningLabel.Visible = False
                If Not String.IsNullOrEmpty(selectedObject) Then
                    ' After an Upsert change, only Lead and Case re-enable the rule combo here.
                    If selectedObject.ToLower = LeadString OrElse selectedObject.ToLower = CaseString Then
                        AssignmentRulesComboBoxEdit.Enabled = True
                    End If
                End If

            Else
                RelationshipNameColumn.Visible = False
                ReferenceObjectColumn.Visible = False
                ExternalIDColumn.Visible = False
                UpsertExternalIDCombobox.Enabled = False
                ' Delete locks the object combo, shows the warning and disables assignment rules;
                ' every other action unlocks the object and hides the warning.
                If selectedAction = SalesForceActionTypesEnum.Delete Then
                    ObjectComboBox.Enabled = False
                    DeleteWarningLabel.Visible = True
                    AssignmentRulesComboBoxEdit.Enabled = False
                Else
                    ObjectComboBox.Enabled = True
                    DeleteWarningLabel.Visible = False
                    If Not String.IsNullOrEmpty(selectedObject) Then
                        If selectedObject.ToLower = LeadString OrElse selectedObject.ToLower = CaseString OrElse selectedObject.ToLower = AccountString Then
                            AssignmentRulesComboBoxEdit.Enabled = True
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub FillExternalIdColumnsList()
        ' Rebuilt from scratch from the grid's current rows, so choices follow the latest
        ' metadata.
        _externalIdHash = New Dictionary(Of String, IList(Of String))
        Dim mappingList As List(Of ExternalColumnMapping) = DirectCast(GridControl1.DataSource, List(Of ExternalColumnMapping))

        For Each mapping As ExternalColumnMapping In mappingList
            ' Rows without a reference object or without available fields contribute nothing.
            If String.IsNullOrEmpty(mapping.ReferenceObject) Then
                Continue For
            End If

            If String.IsNullOrEmpty(mapping.ReferenceAvailableFields) Then
                Continue For

            End If

            ' The first row for a given reference object wins; later rows with the same object are
            ' skipped.
            If _externalIdHash.ContainsKey(mapping.ReferenceObject) Then
                Continue For
            End If
            Dim fields As New List(Of String)
            ' Stored fields are pipe-separated, so "A|B" becomes the two choices A and B.
            fields.AddRange(mapping.ReferenceAvailableFields.Split("|"c))
            _externalIdHash.Add(mapping.ReferenceObject, fields)

        Next

    End Sub

    Private Sub GridView1_CustomRowCellEdit(sender As Object, e As CustomRowCellEditEventArgs) Handles GridView1.CustomRowCellEdit
        'aparently we cant have the same items in different combobox's so that means we have to go in and populate it with
        'custom items on the fly.
        If e.Column.FieldName = "RelationshipExternalID" Then
            ' Each relationship external ID cell gets its own new combo filled from the row's
            ' reference object.
            Dim row As ExternalColumnMapping = CType(GridView1.GetRow(e.RowHandle), ExternalColumnMapping)
            If Not String.IsNullOrEmpty(row.ReferenceObject) Then

                Dim repo As New RepositoryItemComboBox()
                ' With no match, FirstOrDefault returns a default pair whose Value is Nothing,
                ' which the next test catches.
                Dim found = _externalIdHash.Where(Function(pair) pair.Key = row.ReferenceObject).FirstOrDefault()
                If found.Value IsNot Nothing Then
                    For Each item In found.Value
                        repo.Items.Add(item)
                    Next

                    e.RepositoryItem = repo

                    Exit Sub

                End If


            End If

        End If
        ' Rows without choices get Nothing, so the grid uses the column's default editor.
        e.RepositoryItem = Nothing
    End Sub

    Private Sub FillExternalIDComboBox()
        Try


            ' Runs only when the action's numeric value is 1 and an object is chosen.
            If CType(ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)), Integer) = 1 Then
                If ObjectComboBox.SelectedItem IsNot Nothing Then
                    Dim result As Field() = GetSObject(ObjectComboBox.SelectedItem.ToString).fields

                    UpsertExternalIDCombobox.Properties.Items.Clear()
                    For i As Integer = 0 To result.Length - 1
                        Dim field As Field = result(i)
                        ' Only fields flagged as external IDs are offered for the upsert key; an
                        ' object with none leaves the combo disabled.
                        If field.externalId Then
                            UpsertExternalIDCombobox.Properties.Items.Add(field.name)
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

    Private Sub ObjectComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ObjectComboBox.SelectedIndexChanged

        ' Refreshes the upsert ID choices whenever the object changes under the same action test
        ' used elsewhere.
        If CType(ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)), Integer) = 1 Then

            FillExternalIDComboBox()
        End If

    End Sub

    Private Sub RefreshMetadataButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RefreshMetadataButton.Click

        Dim selectedObject As String = String.Empty

        If ObjectComboBox.SelectedItem Is Nothing Then
            MessageHandler.ShowMessage("Please choose an object first", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End If

        If ConnectionComboBox.SelectedItem.ToString = SelectConnectionManager Then
            MessageHandler.ShowMessage("Please select a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End If

        ' The object, connection and online checks run before any metadata is touched.
        If IsPackageInOfflineMode(GetConnectionManagerFromRuntimeConnection("SALESFORCE", _metaData)) Then
            MessageHandler.ShowMessage("Package is in offline mode. Cannot refresh metadata.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End If

        Try

            selectedObject = ObjectComboBox.SelectedItem.ToString()

            ' The object name is stored before the rebuild so the component uses the current
            ' selection.
            _metaData.CustomPropertyCollection("DestinationObjectName").Value = ObjectComboBox.SelectedItem.ToString


            _designTimeComponent.AcquireConnections(Nothing)
            _designTimeComponent.ReinitializeMetaData()
            _designTimeComponent.ReleaseConnections()

            InputColumnsLookupEdit.DataSource = Nothing
            LoadInputColumnsComboBox()
            SetupMappingsGrid()

            ' The test for Nothing keeps the Integer conversion from running on an empty action.
            If ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)) IsNot Nothing Then
                If CType(ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)), Integer) = 1 Then
                    FillExternalIDComboBox()
                    FillExternalIdColumnsList()
                End If
            End If
        Catch ex As Exception
            ' Errors are shown as information and leave the grid as it was before the rebuild
            ' failed.
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End Try
    End Sub

    Private Sub InputColumnsLookupEdit_Enter(sender As Object, e As EventArgs) Handles InputColumnsLookupEdit.Enter
        Try
            ' The lookup is rebuilt from the available columns and current mappings on every
            ' entry; failures are swallowed so focus still moves into the cell.
            ReloadLookupEditColumns(DirectCast(sender, LookUpEdit), _listOfAvailableColumns, DirectCast(GridControl1.DataSource, List(Of ExternalColumnMapping)))

        Catch ex As Exception
            Dim es = ex
        End Try
    End Sub

    Private Sub ProcessModeLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles ProcessModeLookupEdit.EditValueChanged
        ' The label and the concurrency control follow the mode; bulk modes enable concurrency.
        If CType(ProcessModeLookupEdit.EditValue, Integer) = SalesForceDestinationMode.BulkApi OrElse
            CType(ProcessModeLookupEdit.EditValue, Integer) = SalesForceDestinationMode.BulkApiWithParallelConcurrency Then
            BatchSizeLabel.Text = "10,000 or less"
            BulkConcurrencyModeLookupEdit.Enabled = True
        Else
            BatchSizeLabel.Text = "200 or less"
            ' Moving focus into the batch box and back raises its Validating event, so a value
            ' above 200 left over from a bulk mode is checked against the lower limit.
            BatchSizeTextbox.Focus()
            ProcessModeLookupEdit.Focus()
            BulkConcurrencyModeLookupEdit.Enabled = False
        End If
    End Sub

    Private Sub btnCancelButton_Click(sender As Object, e As EventArgs) Handles btnCancelButton.Click
        ' Closes without setting DialogResult to OK, so nothing validated by Save is applied.
        Me.Close()
    End Sub

    Protected Overrides Function GetConnectionManagerFromRuntimeConnection(runtimeConnectionName As String, metaData As IDTSComponentMetaData100) As ConnectionManager
        ' Resolves the component's runtime connection through the shared connection-manager
        ' helpers.
        Return SalesForceConnectionManager.SharedMethods.GetConnectionManagerFromRuntimeCollection(runtimeConnectionName, metaData)
    End Function

    Private Sub UseLegacyOutputModeCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles UseLegacyOutputModeCheckBox.CheckedChanged
        ' Written at once on every change, unlike most settings, which wait for Save.
        _metaData.CustomPropertyCollection("UseLegacyOutputMode").Value = Me.UseLegacyOutputModeCheckBox.Checked
    End Sub

    Private Sub ActionLookupEdit_Click(sender As Object, e As EventArgs) Handles ActionLookupEdit.Click
        ' Only warns in offline mode; the click is not blocked, but the change handler's rebuild
        ' would need a connection.
        If IsPackageInOfflineMode(GetConnectionManagerFromRuntimeConnection("SALESFORCE", _metaData)) Then
            MessageHandler.ShowMessage("Package is in offline mode. Changing the action causes the metadata to be queried from salesforce and cannot be executed in Offline mode.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub

        End If
    End Sub


End Class
End Namespace
