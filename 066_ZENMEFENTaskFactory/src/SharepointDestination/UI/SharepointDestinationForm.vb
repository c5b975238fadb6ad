' Provides the design-time editor for a SharePoint destination data flow component, where the user
' picks a SharePoint connection manager, a target list, an action, a batch size and an error row
' disposition, and maps upstream input columns onto the component's external metadata columns. On
' load, the settings are read from the component's custom properties. Changing the list or the
' action writes those values onto the component, rebuilds its metadata through the design-time
' wrapper, and reloads the input-column lookup and mapping grid. The Save button validates the
' inputs and writes the list, batch size, action, column mappings and error disposition back to
' the component. Several flags coordinate the event handlers so that populating controls does not
' trigger metadata refreshes and automatic name matching happens only under set conditions.
Imports ZENMEFEN.TaskFactory.Common.UI
Imports ZENMEFEN.TaskFactory.UI
Imports ExternalColumn = ZENMEFEN.TaskFactory.Common.ExternalColumn
Imports ZENMEFEN.TaskFactory.Common
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.DataWarehouse.VsIntegration.Controls
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports ZENMEFEN.TaskFactory.SharepointDestination
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace SharepointDestination.UI
Public Class SharepointDestinationForm
    Inherits MappedColumnsBaseForm

#Region "Member Properties"

    ''' <summary>
    ''' Live connection used to enumerate lists. It is created when a connection is chosen, or
    ''' lazily when the list combo is clicked, and stays Nothing if creation returned Nothing.
    ''' </summary>
    Private _sharepointConnection As SharePointConnection
    Private _connections As Connections = Nothing
    Private _dataFlowComponent As IDTSComponentMetaData100 = Nothing
    Private _designTimeInstance As CManagedComponentWrapper = Nothing
    Private _serviceProvider As IServiceProvider
    ''' <summary>
    ''' True while the Load handler fills the controls, so the SelectedIndexChanged and
    ''' EditValueChanged handlers return early instead of saving or refreshing metadata.
    ''' </summary>
    Private _formLoading As Boolean = False
    ''' <summary>
    ''' Rows bound to the mapping grid, one per external metadata column of the first input, rebuilt
    ''' on every LoadGridlookups call.
    ''' </summary>
    Private _inputColumns As List(Of ExternalColumnMapping)
    ''' <summary>
    ''' Mapping rows from the previous LoadGridlookups call; when this list is non-empty,
    ''' case-insensitive name matching is skipped.
    ''' </summary>
    Private _previousInputColumns As List(Of ExternalColumnMapping)
    ''' <summary>
    ''' When True and no earlier mapping rows exist, LoadGridlookups matches unmapped external
    ''' columns to input columns by name. It is cleared after each grid load and by
    ''' LoadGeneralSettings when a list or action is already stored.
    ''' </summary>
    Private _firstTime As Boolean = True
    ''' <summary>
    ''' Set while the list combo is being repopulated so its EditValueChanged, and the action
    ''' handler, do not start a metadata refresh.
    ''' </summary>
    Private _skipObjectComboLoad As Boolean = False
    ''' <summary>
    ''' Set when another connection is chosen so the next click on the list combo fetches lists
    ''' again even if the combo already has several items.
    ''' </summary>
    Private _mustReLoadLists As Boolean = False

    ''' <summary>
    ''' Text of the connection combo entry whose selection opens the connection creation dialog
    ''' instead of choosing an existing manager.
    ''' </summary>
    Private Const SELECT_NEW_CONNECTION As String = "<Create New Sharepoint Connection...>"

    ''' <summary>
    ''' Input columns without the "&lt;ignore&gt;" entry; handed to
    ''' CommonMethods.ReloadLookupEditColumns together with the current grid mappings when the
    ''' column editor gets focus.
    ''' </summary>
    Private _inputColumnList As New List(Of ListItem)()

#End Region

    ''' <summary>
    ''' Any failure while applying the skin is swallowed so the dialog still opens with the default
    ''' look.
    ''' </summary>
    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
        Try
            'set the skin so that it appears the same as SSIS.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try
        ' Paired with HideLoading in the Finally block below, so the loading indicator closes even
        ' when setup throws.
        BaseForm.ShowLoading("DevExpress.XtraGrid", "")
        ' This call is required by the designer.
        InitializeComponent()

        Try
            _connections = connections
            _dataFlowComponent = metaData
            _serviceProvider = serviceProvider
            ' The design-time wrapper is kept for the list and action handlers, which call
            ' AcquireConnections and ReinitializeMetaData on it.
            _designTimeInstance = _dataFlowComponent.Instantiate()

            ' Fills the input column lookup before the form's Load handler builds the mapping
            ' grid.
            Me.LoadInputColumnsComboBox()

            LoadActions()

        Catch exc As Exception
            MessageHandler.ShowErrorMessage(exc.Message, "Error", Me, False)
        Finally
            BaseForm.HideLoading()
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing after showing an information message when the selected manager cannot be
    ''' resolved or the package is offline. Otherwise it casts the manager's InnerObject to the
    ''' SharePoint connection manager type, acquires a connection from it, and calls Connect before
    ''' returning it.
    ''' </summary>
    Private Function CreateSharepointConnection() As SharePointConnection

        Dim cm As ConnectionManager = Nothing
        Try
            cm = CreateNewSharepointConnectionManager()
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Return Nothing
        End Try

        If cm Is Nothing Then
            Return Nothing
        End If

        ' A manager whose InnerObject is of another type makes DirectCast throw, and the exception
        ' reaches the caller.
        Dim spConnectionManager As ZENMEFEN.TaskFactory.SharepointConnectionManager.SharepointConnectionManager = DirectCast(cm.InnerObject, ZENMEFEN.TaskFactory.SharepointConnectionManager.SharepointConnectionManager)
        Dim returnedConnection As SharePointConnection = DirectCast(spConnectionManager.AcquireConnection(Nothing), SharePointConnection)
        Dim connected As Boolean = returnedConnection.Connect()
        Return returnedConnection

    End Function

    ''' <summary>
    ''' Resolves the connection manager named by the connection combo's current selection, and
    ''' throws when the package is offline so callers can report that instead of connecting. A
    ''' selected item is required, since ToString is called on it.
    ''' </summary>
    Private Function CreateNewSharepointConnectionManager() As ConnectionManager

        Dim cm As ConnectionManager = GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString, _connections)

        If Not cm Is Nothing Then
            If IsPackageInOfflineMode(cm) Then
                Throw New Exception("Package is in offline mode. Cannot create a connection to the sharepoint server.")
            End If
        End If

        Return cm


    End Function

    ''' <summary>
    ''' Returns a fixed help key; values assigned to the setter are ignored.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-sharepointdestination"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Builds one entry per value of the action enum, with underscores in the member name shown as
    ''' spaces. The hidden Value column carries the enum value itself. The DataSource check keeps
    ''' repeated calls from adding the columns twice.
    ''' </summary>
    Private Sub LoadActions()

        If Me.ActionLookupEdit.Properties.DataSource Is Nothing Then

            Dim items As New List(Of ListItem)()
            For Each action As Object In [Enum].GetValues(GetType(Enums.SharepointActionTypesEnum))
                items.Add(New ListItem() With {.Value = action, .Text = [Enum].GetName(GetType(Enums.SharepointActionTypesEnum), action).Replace("_", " ")})
            Next

            Me.ActionLookupEdit.Properties.Columns.Add(New LookUpColumnInfo("Value"))
            Me.ActionLookupEdit.Properties.Columns(0).Visible = False
            Me.ActionLookupEdit.Properties.Columns.Add(New LookUpColumnInfo("Text"))
            Me.ActionLookupEdit.Properties.Columns(1).Caption = "Select Action"

            Me.ActionLookupEdit.Properties.DisplayMember = "Text"
            Me.ActionLookupEdit.Properties.ValueMember = "Value"

            Me.ActionLookupEdit.Properties.DataSource = items

        End If


    End Sub

    ''' <summary>
    ''' Builds one mapping row per external metadata column. The existing mapping is found through
    ''' the input column whose ExternalMetadataColumnID equals the external column's ID; for
    ''' example, external column 12 shows as mapped when some input column has
    ''' ExternalMetadataColumnID 12.
    ''' </summary>
    Private Sub LoadGridlookups()

        If (Not _inputColumns Is Nothing) Then
            ' Keeps the previous rows so the name-matching condition below can tell a first load
            ' from a reload.
            _previousInputColumns = _inputColumns
        End If

        _inputColumns = New List(Of ExternalColumnMapping)()
        For Each inputColumn As IDTSExternalMetadataColumn100 In _dataFlowComponent.InputCollection(0).ExternalMetadataColumnCollection
            Dim columnMapping As New ExternalColumnMapping()
            columnMapping.ExternalColumnID = inputColumn.ID
            columnMapping.ExternalColumnName = inputColumn.Name

            'set input column id (if available)
            Dim mappedColumn As IDTSInputColumn100 = GetInputColumn(inputColumn.ID)

            If Not mappedColumn Is Nothing Then
                columnMapping.InputColumnID = mappedColumn.ID
                columnMapping.InputColumnName = mappedColumn.Name
            End If

            ' Name matching only fills rows that have no mapping yet, and only when no earlier
            ' rows exist. For example, an external column "Title" picks up an unmapped input
            ' column named "TITLE".
            If _firstTime Then
                If _previousInputColumns Is Nothing OrElse _previousInputColumns.Count = 0 Then

                    'does the name match a column name
                    If mappedColumn Is Nothing Then
                        mappedColumn = GetInputColumnByName(inputColumn.Name)
                        If Not mappedColumn Is Nothing Then
                            columnMapping.InputColumnID = mappedColumn.ID
                            columnMapping.InputColumnName = mappedColumn.Name
                        End If
                    End If

                End If
            End If

            _inputColumns.Add(columnMapping)
        Next

        ' Cleared so later reloads keep only real mappings unless a handler sets the flag again.
        _firstTime = False
        GridControl1.DataSource = _inputColumns


    End Sub

    ''' <summary>
    ''' Does nothing once a data source is set, so callers clear DataSource first to force a
    ''' rebuild. Each entry shows "upstream component.column name" and carries the input column ID
    ''' as its value.
    ''' </summary>
    Protected Sub LoadInputColumnsComboBox()
        If Me.InputColumnsLookupEdit.DataSource Is Nothing Then
            Me.InputColumnsLookupEdit.Columns.Clear()

            'get input columns
            Dim items As New List(Of ListItem)()

            For Each inputColumn As IDTSInputColumn100 In _dataFlowComponent.InputCollection(0).InputColumnCollection
                items.Add(New ListItem() With {.Value = inputColumn.ID, .Text = String.Format("{0}.{1}", inputColumn.UpstreamComponentName, inputColumn.Name)})
            Next

            ' ToList copies the items before "<ignore>" is inserted, so _inputColumnList holds
            ' only real input columns.
            _inputColumnList = items.ToList()
            ' The "<ignore>" entry has value 0, which the InputColumnID > 0 checks in
            ' SaveButton_Click and the row style handler treat as unmapped.
            items.Insert(0, New ListItem() With {.Value = 0, .Text = "<ignore>"})

            With Me.InputColumnsLookupEdit
                .Columns.Add(New LookUpColumnInfo("Value"))
                .Columns(0).Visible = False
                .Columns.Add(New LookUpColumnInfo("Text"))
                .Columns(1).Caption = "Input Columns"

                .DisplayMember = "Text"
                .ValueMember = "Value"

                .DataSource = items
            End With

        End If
    End Sub

    ''' <summary>
    ''' The argument is compared with each input column's ExternalMetadataColumnID, and the first
    ''' match is returned; Nothing means the external column is unmapped.
    ''' </summary>
    Private Function GetInputColumn(ByVal inputColumnID As Integer) As IDTSInputColumn100

        For Each col As IDTSInputColumn100 In _dataFlowComponent.InputCollection(0).InputColumnCollection
            If col.ExternalMetadataColumnID = inputColumnID Then
                Return col
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Compares lower-cased names, so the match ignores case. With duplicate names, the first input
    ''' column wins.
    ''' </summary>
    Private Function GetInputColumnByName(ByVal colName As String) As IDTSInputColumn100

        For Each col As IDTSInputColumn100 In _dataFlowComponent.InputCollection(0).InputColumnCollection
            If col.Name.ToLower() = colName.ToLower() Then
                Return col
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Clears the list combo and adds each list name returned by the connection. On any failure an
    ''' error is shown and the combo stays empty. The loading indicator is hidden in Finally either
    ''' way.
    ''' </summary>
    Private Sub LoadLists()

        BaseForm.ShowLoading(String.Empty, "Loading Sharepoint Lists...")

        Try

            ObjectComboBox.Properties.Items.Clear()

            Dim lists As List(Of String) = _sharepointConnection.GetLists()
            For Each List As String In lists
                ObjectComboBox.Properties.Items.Add(List)
            Next

        Catch ex As System.Exception
            MessageHandler.ShowErrorMessage("Could not load lists: " + ex.Message, "Error", Nothing, False)
        Finally
            BaseForm.HideLoading()
        End Try

    End Sub

    ''' <summary>
    ''' The order of steps matters: LoadGeneralSettings may clear _firstTime, and LoadGridlookups
    ''' runs after it, so a component that already has a list or action keeps its saved mappings
    ''' without name matching.
    ''' </summary>
    Private Sub SharepointDestinationForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            _formLoading = True

            ' Selects the manager whose ID is currently stored on the component under the
            ' "SharePointTF" connection type.
            LoadConnectionManagers("SharePointTF", Me.ConnectionComboBox, _connections, GetConnectionManagerID("SharePointTF", _dataFlowComponent), SELECT_NEW_CONNECTION, False)

            'Load general settings 
            LoadGeneralSettings()

            'load the columns
            LoadGridlookups()

            TaskNameLabel.Text = "Sharepoint Destination"
            TaskDescriptionLabel.Text = "Configure the properties below to insert, update or delete data into a Sharepoint list"
            IconPictureBox.Image = My.Resources.sharepoint_destination_small

            ' The property setter turns the first input's disposition into a combo index.
            ErrorRowDisposition = _dataFlowComponent.InputCollection(0).ErrorRowDisposition

            _formLoading = False

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' The stored list is added as the only combo item and selected, so it displays without
    ''' contacting SharePoint. Because the combo then holds a single item, the first click on it
    ''' fetches the full set of lists.
    ''' </summary>
    Private Sub LoadGeneralSettings()

        BatchSizeTextbox.Text = _dataFlowComponent.CustomPropertyCollection("BatchSize").Value.ToString()

        If _dataFlowComponent.CustomPropertyCollection("DestinationList").Value.ToString().Length > 0 Then

            _firstTime = False

            ObjectComboBox.Properties.Items.Add(_dataFlowComponent.CustomPropertyCollection("DestinationList").Value)

            ObjectComboBox.SelectedIndex = 0

        End If

        If _dataFlowComponent.CustomPropertyCollection("Action").Value IsNot Nothing Then
            _firstTime = False
            ' The Action property holds an integer; it is converted to the enum so it matches the
            ' lookup's ValueMember values.
            ActionLookupEdit.EditValue = CType(CInt(_dataFlowComponent.CustomPropertyCollection("Action").Value), Enums.SharepointActionTypesEnum)

        End If

    End Sub

    ''' <summary>
    ''' Checks the connection, then the batch size, then the list. Each failed check shows a message
    ''' and leaves the dialog open without writing anything further.
    ''' </summary>
    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click

        Try

            If ConnectionComboBox.SelectedItem.ToString() = SelectConnectionManager Then
                MessageHandler.ShowMessage("Please select a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If BatchSizeTextbox.Text.Trim().Length = 0 Then
                Dim result As DialogResult = MessageHandler.ShowMessage("Please enter a batch size.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If Not ObjectComboBox.SelectedItem Is Nothing Then
                _dataFlowComponent.CustomPropertyCollection("DestinationList").Value = ObjectComboBox.SelectedItem.ToString
            Else
                MessageHandler.ShowMessage("Please select a list.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            ' _connections is indexed by the selected name; a missing name throws and is reported
            ' by the Catch below.
            SaveConnectionManager(_connections(ConnectionComboBox.SelectedItem.ToString), "SharePointTF", _dataFlowComponent)
            _dataFlowComponent.CustomPropertyCollection("BatchSize").Value = BatchSizeTextbox.Text
            ' Reading the hidden Value column yields the enum value of the selected action.
            _dataFlowComponent.CustomPropertyCollection("Action").Value = ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0))

            'clear the existing input columns from the component
            For Each input As IDTSInputColumn100 In _dataFlowComponent.InputCollection(0).InputColumnCollection
                ' Resetting every input column to 0 first means rows set to "<ignore>" end up
                ' unmapped instead of keeping an earlier external column.
                input.ExternalMetadataColumnID = 0
            Next

            'map the selected input columns to the destination columns
            Dim inputColumns As List(Of ExternalColumnMapping) = CType(GridControl1.DataSource, List(Of ExternalColumnMapping))
            For Each colMapping As ExternalColumnMapping In inputColumns
                ' Only rows with a positive InputColumnID are mapped. GetObjectByID finds the
                ' input column by its own ID and points it at the row's external column.
                If colMapping.InputColumnID > 0 Then
                    _dataFlowComponent.InputCollection(0).InputColumnCollection.GetObjectByID(colMapping.InputColumnID).ExternalMetadataColumnID = colMapping.ExternalColumnID
                End If
            Next

            _dataFlowComponent.InputCollection(0).ErrorRowDisposition = ErrorRowDisposition
            ' Setting DialogResult closes the modal dialog with OK; the Catch path leaves it open.
            DialogResult = DialogResult.OK

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Handles three cases: the create-new entry, an existing manager, and the
    ''' SelectConnectionManager placeholder, which is left alone.
    ''' </summary>
    Private Sub ConnectionComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ConnectionComboBox.SelectedIndexChanged
        Try

            If _formLoading Then Exit Sub

            If Not ConnectionComboBox.SelectedItem Is Nothing Then

                If ConnectionComboBox.SelectedItem.ToString() = SELECT_NEW_CONNECTION Then
                    ' The connection service comes from the designer's service provider.
                    Dim ConManagerService As IDtsConnectionService = TryCast(_serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
                    If ConManagerService IsNot Nothing Then
                        ' CreateConnection shows the creation dialog for the "SharePointTF" type
                        ' and returns the managers created; only the first is used.
                        Dim newCms As ArrayList = ConManagerService.CreateConnection("SharePointTF")

                        If newCms IsNot Nothing Then
                            If newCms.Count > 0 Then
                                Dim newCm As ConnectionManager = TryCast(newCms(0), ConnectionManager)
                                'Now save the connection manager in the component and load the combo.
                                SaveConnectionManager(newCm, "SharePointTF", _dataFlowComponent)
                                ' Reloads the combo with the new manager's ID so it becomes the
                                ' selected entry.
                                LoadConnectionManagers("SharePointTF", ConnectionComboBox, _connections, newCm.ID, SELECT_NEW_CONNECTION, False)
                                'Let's connect now
                                _sharepointConnection = CreateSharepointConnection()

                                Exit Sub
                            End If
                        End If

                        ' Reached when the dialog produced no manager: the selection moves back to
                        ' the first entry.
                        ConnectionComboBox.SelectedIndex = 0
                        Exit Sub
                    End If
                End If

                ' For an existing manager, it is stored on the component and connected, the list
                ' combo is flagged for reloading, and the group holding the remaining settings is
                ' enabled.
                If ConnectionComboBox.SelectedItem.ToString() <> SelectConnectionManager Then
                    SaveConnectionManager(GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString, _connections), "SharePointTF", _dataFlowComponent)
                    _sharepointConnection = CreateSharepointConnection()
                    _mustReLoadLists = True
                    'load the items
                    Me.GroupControl1.Enabled = True

                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' The connection manager lookup here serves only as an offline check: an offline package
    ''' throws, and the handler shows the message and stops.
    ''' </summary>
    Private Sub ObjectComboBox_Click(sender As Object, e As EventArgs) Handles ObjectComboBox.Click
        Try

            CreateNewSharepointConnectionManager()

            If _sharepointConnection Is Nothing Then
                _sharepointConnection = CreateSharepointConnection()
            End If

        Catch ex As Exception
            Dim result As DialogResult = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End Try

        ' Reached when no connection could be made, for example when no manager matches the
        ' selected name.
        If _sharepointConnection Is Nothing Then
            MessageHandler.ShowMessage("Please choose a connection", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End If

        Try

            ' Lists are fetched when the combo has at most one item (none, or only the stored list
            ' from LoadGeneralSettings) or when the connection changed.
            If ObjectComboBox.Properties.Items.Count <= 1 OrElse _mustReLoadLists Then
                ' Suppresses the EditValueChanged metadata refresh while the combo is cleared,
                ' refilled and the stored list reselected.
                _skipObjectComboLoad = True
                _mustReLoadLists = False
                LoadLists()

                ' Clearing the items dropped the selection, so the saved list is selected again
                ' when present.
                If Not String.IsNullOrEmpty(_dataFlowComponent.CustomPropertyCollection("DestinationList").Value.ToString()) Then
                    ObjectComboBox.SelectedItem = _dataFlowComponent.CustomPropertyCollection("DestinationList").Value.ToString()
                End If

                ObjectComboBox.ShowPopup()
                _skipObjectComboLoad = False
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Colours mapped rows (InputColumnID &gt; 0) light green and the rest white. Negative row
    ''' handles, which the grid uses for non-data rows, are left unstyled.
    ''' </summary>
    Private Sub GridView1_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridView1.RowStyle
        Dim View As GridView = DirectCast(sender, GridView)
        If e.RowHandle >= 0 Then
            Dim estat As ExternalColumnMapping = CType(View.GetRow(e.RowHandle), ExternalColumnMapping)
            If estat.InputColumnID > 0 Then
                e.Appearance.BackColor = Color.LightGreen
            Else
                e.Appearance.BackColor = Color.White
            End If
        End If
    End Sub


    ''' <summary>
    ''' Cancelling keeps focus in the box until the text parses as an integer from 0 to 200
    ''' inclusive; for example, "200" passes while "250" and "abc" are rejected.
    ''' </summary>
    Private Sub BatchSizeTextbox_Validating(sender As Object, e As CancelEventArgs) Handles BatchSizeTextbox.Validating
        Dim batchSize As Integer = 0
        If Not Integer.TryParse(BatchSizeTextbox.Text, batchSize) Then
            e.Cancel = True
            Exit Sub
        End If

        If batchSize < 0 Or batchSize > 200 Then
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Combo indexes 0, 1 and 2 map to fail, redirect and ignore. Any other index, such as -1 when
    ''' nothing is selected, reads as fail, and an unknown disposition selects index 0.
    ''' </summary>
    Private Property ErrorRowDisposition() As DTSRowDisposition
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

    ''' <summary>
    ''' Writes the selected list and action onto the component, then rebuilds its metadata with a
    ''' connection held around ReinitializeMetaData, and reloads the lookup and grid from the new
    ''' external columns. Finally puts the earlier list and action back; for example, with "A" saved
    ''' and "B" picked, the grid reflects B while DestinationList reads "A" again.
    ''' </summary>
    Private Sub ObjectComboBox_EditValueChanged(sender As Object, e As EventArgs) Handles ObjectComboBox.EditValueChanged
        If _skipObjectComboLoad OrElse _formLoading Then Exit Sub

        Dim originalList As String = String.Empty
        'set the action
        Dim action As Enums.SharepointActionTypesEnum = Enums.SharepointActionTypesEnum.Create

        Try

            'save the list and action values so that they are restored after the metadata is refreshed
            If Not _dataFlowComponent.CustomPropertyCollection("DestinationList").Value Is Nothing Then
                originalList = _dataFlowComponent.CustomPropertyCollection("DestinationList").Value.ToString()
            End If

            If Not _dataFlowComponent.CustomPropertyCollection("Action").Value Is Nothing Then
                action = CType(CInt(_dataFlowComponent.CustomPropertyCollection("Action").Value), Enums.SharepointActionTypesEnum)
            End If


            _dataFlowComponent.CustomPropertyCollection("DestinationList").Value = ObjectComboBox.SelectedItem.ToString()
            _dataFlowComponent.CustomPropertyCollection("Action").Value = ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0))

            ' The component needs its connection manager assigned before AcquireConnections can
            ' reach SharePoint.
            SaveConnectionManager(_connections(ConnectionComboBox.SelectedItem.ToString), "SharePointTF", _dataFlowComponent)
            _designTimeInstance.AcquireConnections(Nothing)
            _designTimeInstance.ReinitializeMetaData()
            _designTimeInstance.ReleaseConnections()

            ' Clearing DataSource makes LoadInputColumnsComboBox rebuild instead of returning
            ' early.
            Me.InputColumnsLookupEdit.DataSource = Nothing

            'reload input columns
            LoadInputColumnsComboBox()

            ' Re-enables name matching, though LoadGridlookups applies it only when the earlier
            ' mapping list is empty.
            _firstTime = True

            LoadGridlookups()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        Finally
            ' A blank earlier list is not restored, so the property then keeps the newly selected
            ' list.
            If Not String.IsNullOrEmpty(originalList) Then
                _dataFlowComponent.CustomPropertyCollection("DestinationList").Value = originalList
            End If

            _dataFlowComponent.CustomPropertyCollection("Action").Value = action

        End Try

    End Sub

    Private Sub InputColumnsLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles InputColumnsLookupEdit.EditValueChanged
    End Sub

    ''' <summary>
    ''' Follows the same steps as the list handler, but only the Action property is restored
    ''' afterwards; DestinationList keeps the selected list. Errors are shown as information
    ''' messages.
    ''' </summary>
    Private Sub ActionLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles ActionLookupEdit.EditValueChanged

        If _skipObjectComboLoad OrElse _formLoading Then Exit Sub

        ' A list must be chosen, since the metadata rebuild depends on it.
        If ObjectComboBox.SelectedItem Is Nothing Then
            Exit Sub
        End If


        'set the action
        Dim action As Enums.SharepointActionTypesEnum = Enums.SharepointActionTypesEnum.Create

        Try

            If Not _dataFlowComponent.CustomPropertyCollection("Action").Value Is Nothing Then
                action = CType(CInt(_dataFlowComponent.CustomPropertyCollection("Action").Value), Enums.SharepointActionTypesEnum)
            End If

            'save the component
            SaveConnectionManager(_connections(ConnectionComboBox.SelectedItem.ToString), "SharePointTF", _dataFlowComponent)
            'save the new action to the custom prop
            _dataFlowComponent.CustomPropertyCollection("DestinationList").Value = ObjectComboBox.SelectedItem.ToString()
            _dataFlowComponent.CustomPropertyCollection("Action").Value = ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0))
            _designTimeInstance.AcquireConnections(Nothing)
            _designTimeInstance.ReinitializeMetaData()

            Me.InputColumnsLookupEdit.DataSource = Nothing

            'reload input columns
            LoadInputColumnsComboBox()

            LoadGridlookups()

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

            Exit Sub
        Finally
            _dataFlowComponent.CustomPropertyCollection("Action").Value = action
        End Try


    End Sub

    Private Sub InputColumnsLookupEdit_Enter(sender As Object, e As EventArgs) Handles InputColumnsLookupEdit.Enter
        Try
            ' Errors while refreshing the editor's items are ignored so focusing the grid editor
            ' never shows a message.
            CommonMethods.ReloadLookupEditColumns(DirectCast(sender, LookUpEdit), _inputColumnList, CType(GridControl1.DataSource, List(Of ExternalColumnMapping)))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Performs only the offline check, showing its message when the package is offline; the
    ''' returned manager is not used.
    ''' </summary>
    Private Sub ActionLookupEdit_Click(sender As Object, e As EventArgs) Handles ActionLookupEdit.Click
        Try
            Dim cm As ConnectionManager = CreateNewSharepointConnectionManager()
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End Try
    End Sub
End Class
End Namespace
