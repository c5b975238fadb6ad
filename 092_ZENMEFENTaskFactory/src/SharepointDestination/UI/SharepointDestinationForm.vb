' Windows Forms editor for a SharePoint destination data flow component, built on component
' metadata and a design-time wrapper. The constructor fills the action and input-column lookups.
' Form1_Load then fills the connection managers, reads the BatchSize, DestinationList and Action
' properties, and builds the column-mapping grid. Changing the list or the action writes them into
' metadata for a moment so ReinitializeMetaData can rebuild the external columns, then puts the
' old values back. Nothing is kept until Save writes the properties and mappings. The flags
' _isLoadingForm and _isLoadingDropdown stop event handlers from reacting when the code itself
' changes a control.
Imports System.Windows
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.Common
Imports ZENMEFEN.TaskFactory.SharepointConnectionManager
Imports ZENMEFEN.TaskFactory.UI
Imports System.ComponentModel

Namespace SharepointDestination.UI
''' <summary>
''' Edits one component's metadata, passed in as mMetaData, and reads everything from its first
''' input, InputCollection(0).
''' </summary>
Public Class SharepointDestinationForm
    Inherits MappedColumnsBaseForm

    ''' <summary>
    ''' Open SharePoint connection used by FillObjectComboBox. It is set when the connection combo
    ''' changes, or lazily on the first click of the list combo.
    ''' </summary>
    Private _mConnection As SharePointConnection
    Private mConnections As Microsoft.SqlServer.Dts.Runtime.Connections = Nothing
    Private mMetaData As IDTSComponentMetaData100 = Nothing
    Private mDesignTimeComponent As CManagedComponentWrapper = Nothing
    Private mServiceProvider As IServiceProvider
    Private _isLoadingForm As Boolean = False
    ''' <summary>
    ''' Rows shown in the mapping grid. The grid binds to this list directly, so user edits change
    ''' these objects.
    ''' </summary>
    Private _mMappings As List(Of ExternalColumnMapping)
    ''' <summary>
    ''' Set to the previous grid rows on each rebuild. When it holds rows, SetupMappingsGrid skips
    ''' matching columns by name.
    ''' </summary>
    Private _mPreviousMappings As List(Of ExternalColumnMapping)
    ''' <summary>
    ''' Starts True. LoadCustomProperties clears it when a list or action is already saved, the
    ''' list-change handler sets it again, and SetupMappingsGrid clears it after each build.
    ''' </summary>
    Private _mIsFirstTimeLoadOrObjectChanged As Boolean = True
    Private _isLoadingDropdown As Boolean = False
    ''' <summary>
    ''' Set when a different connection is chosen, so the next list-combo click reloads the lists
    ''' from the server.
    ''' </summary>
    Private _objectsNeedRefresh As Boolean = False

    ''' <summary>
    ''' Extra entry in the connection combo; choosing it opens the new-connection dialog.
    ''' </summary>
    Const CreateSharepointConnection As String = "<Create New Sharepoint Connection...>"

    ''' <summary>
    ''' Input columns without the &lt;ignore&gt; entry; passed to ReloadLookupEditColumns when the
    ''' grid editor gets focus.
    ''' </summary>
    Private _listOfAvailableColumns As New List(Of ListItem)

    ''' <summary>
    ''' Returns Nothing after showing a message when the package is offline, and returns Nothing
    ''' when no manager matches. Otherwise it acquires and connects, and exceptions from Connect go
    ''' to the caller's Catch.
    ''' </summary>
    Private Function GetConnection() As SharePointConnection
        Dim local_ConnectionManager As ConnectionManager = Nothing
        Try
            local_ConnectionManager = GetLocalSelectedConnectionManager()
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            Return Nothing
        End Try

        If local_ConnectionManager Is Nothing Then
            Return Nothing
        End If

        Dim connection As SharePointConnection
        ' CType throws InvalidCastException when the manager's inner object or the acquired
        ' connection is not of the expected type.
        connection = CType(CType(local_ConnectionManager.InnerObject, ZENMEFEN.TaskFactory.SharepointConnectionManager.SharepointConnectionManager).AcquireConnection(Nothing), SharePointConnection)
        connection.Connect()
        Return connection
    End Function

    ''' <summary>
    ''' Throws instead of returning Nothing when offline, so the click handlers can call it only for
    ''' this check and show the message.
    ''' </summary>
    Private Function GetLocalSelectedConnectionManager() As ConnectionManager
        Dim local_ConnectionManager As ConnectionManager = GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString(), mConnections)
        If local_ConnectionManager IsNot Nothing AndAlso IsPackageInOfflineMode(local_ConnectionManager) Then
            Throw New Exception("Package is in offline mode. Cannot create a connection to the sharepoint server.")
        End If
        Return local_ConnectionManager
    End Function


    ''' <summary>
    ''' The setter discards its value, so the help key is always this constant.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-sharepointdestination"
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    ''' <summary>
    ''' Errors after InitializeComponent are shown but not rethrown, so the form can still open with
    ''' empty lookups. The loading indicator is hidden in Finally either way.
    ''' </summary>
    Public Sub New(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, _
        ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, _
        ByVal metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, _
        ByVal serviceProvider As IServiceProvider)

        ' This call is required by the designer.
        ' Add any initialization after the InitializeComponent() call.
        Try
            ' A failure to apply the skin is ignored and the form uses default styling.
            Dim defaultLookAndFeel As DevExpress.LookAndFeel.UserLookAndFeel = DevExpress.LookAndFeel.UserLookAndFeel.Default
            defaultLookAndFeel.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
            'no skin
        End Try
        BaseForm.ShowLoading("DevExpress.XtraGrid", "")
        InitializeComponent()
        Try
            mConnections = connections
            mMetaData = metaData
            mServiceProvider = serviceProvider
            ' The design-time wrapper is kept for the AcquireConnections, ReinitializeMetaData and
            ' ReleaseConnections calls in the edit handlers.
            mDesignTimeComponent = mMetaData.Instantiate()
            LoadInputColumnsComboBox()
            LoadTaskActionComboBox()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        Finally
            BaseForm.HideLoading()
        End Try

    End Sub

    ''' <summary>
    ''' Runs only while DataSource is unset, so the lookup columns are not added twice.
    ''' </summary>
    Private Sub LoadTaskActionComboBox()
        If Not Me.ActionLookupEdit.Properties.DataSource Is Nothing Then
            Exit Sub
        End If

        Dim list As New List(Of ListItem)

        For Each action As Object In [Enum].GetValues(GetType(Enums.SharepointActionTypesEnum))
            ' The display text is the enum member name with underscores turned into spaces; a
            ' member named A_B shows as "A B".
            list.Add(New ListItem() With {.Value = action, .Text = [Enum].GetName(GetType(Enums.SharepointActionTypesEnum), action).Replace("_", " ")})
        Next

        ' Column 0 holds the enum value and is hidden. Other handlers read the chosen action with
        ' GetColumnValue(Columns(0)).
        Me.ActionLookupEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
        Me.ActionLookupEdit.Properties.Columns(0).Visible = False
        Me.ActionLookupEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
        Me.ActionLookupEdit.Properties.Columns(1).Caption = "Select Action"
        Me.ActionLookupEdit.Properties.DisplayMember = "Text"
        Me.ActionLookupEdit.Properties.ValueMember = "Value"
        Me.ActionLookupEdit.Properties.DataSource = list
    End Sub

    ''' <summary>
    ''' Builds one row per external metadata column. An input column is linked first by its
    ''' ExternalMetadataColumnID, then by case-insensitive name, but the name fallback runs only
    ''' while the first-load flag is set and the previous row list is Nothing or empty. Example:
    ''' external column "Title" with no linked input column and an input column named "title" gives
    ''' a row mapped to that input's ID.
    ''' </summary>
    Private Sub SetupMappingsGrid()

        If _mMappings IsNot Nothing Then
            _mPreviousMappings = _mMappings
        End If
        _mMappings = New List(Of ExternalColumnMapping)

        For Each extColumn As IDTSExternalMetadataColumn100 In mMetaData.InputCollection(0).ExternalMetadataColumnCollection
            Dim mapping As New ExternalColumnMapping
            mapping.ExternalColumnID = extColumn.ID
            mapping.ExternalColumnName = extColumn.Name

            Dim localInputColumn As IDTSInputColumn100 = FindInputColumnByExternalId(extColumn.ID)
            If Not localInputColumn Is Nothing Then
                mapping.InputColumnID = localInputColumn.ID
                mapping.InputColumnName = localInputColumn.Name
            End If

            If _mIsFirstTimeLoadOrObjectChanged Then
                If _mPreviousMappings Is Nothing OrElse _mPreviousMappings.Count = 0 Then
                    If localInputColumn Is Nothing Then
                        localInputColumn = FindInputColumnByColumnName(extColumn.Name)
                        If Not localInputColumn Is Nothing Then
                            mapping.InputColumnID = localInputColumn.ID
                            mapping.InputColumnName = localInputColumn.Name
                        End If
                    End If
                End If
            End If

            _mMappings.Add(mapping)
        Next

        ' Cleared so later rebuilds, for example after an action change, keep only links made by
        ' ID.
        _mIsFirstTimeLoadOrObjectChanged = False

        Me.GridControl1.DataSource = _mMappings
    End Sub

    ''' <summary>
    ''' Returns early once DataSource is set. Callers set DataSource to Nothing first to force a
    ''' reload after metadata changes.
    ''' </summary>
    Protected Sub LoadInputColumnsComboBox()
        If Not InputColumnsLookupEdit.DataSource Is Nothing Then
            Exit Sub
        End If
        InputColumnsLookupEdit.Columns.Clear()
        Dim inputColumns As New List(Of ListItem)
        For Each inputColumn As IDTSInputColumn100 In mMetaData.InputCollection(0).InputColumnCollection
            ' Value is the input column ID and Text is "UpstreamComponent.Column", for example
            ' "Source.Name".
            inputColumns.Add(New ListItem() With {.Value = inputColumn.ID, .Text = String.Format("{0}.{1}", inputColumn.UpstreamComponentName, inputColumn.Name)})
        Next
        ' Copied before <ignore> is inserted, so the available-columns list holds real columns
        ' only.
        _listOfAvailableColumns = inputColumns.ToList()
        ' The <ignore> entry has ID 0. Save and RowStyle count only IDs above 0 as mapped, so
        ' choosing it leaves the row unmapped.
        inputColumns.Insert(0, (New ListItem() With {.Value = 0, .Text = "<ignore>"}))
        With InputColumnsLookupEdit

            .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            .Columns(0).Visible = False
            .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Input Columns"
            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = inputColumns

        End With
    End Sub

    ''' <summary>
    ''' Returns the first input column linked to the given external column ID, or Nothing if none is
    ''' linked.
    ''' </summary>
    Private Function FindInputColumnByExternalId(ByVal columnId As Integer) As IDTSInputColumn100
        For Each inputColumn As IDTSInputColumn100 In mMetaData.InputCollection(0).InputColumnCollection
            If inputColumn.ExternalMetadataColumnID = columnId Then
                Return inputColumn
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares lower-cased names, so "Title" matches "TITLE". The first match in collection order
    ''' wins.
    ''' </summary>
    Private Function FindInputColumnByColumnName(ByVal columnName As String) As IDTSInputColumn100

        For Each inputColumn As IDTSInputColumn100 In mMetaData.InputCollection(0).InputColumnCollection
            If inputColumn.Name.ToLower = columnName.ToLower Then
                Return inputColumn
            End If
        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' Replaces the combo items with the list names from _mConnection, which the caller has made
    ''' sure is not Nothing. On failure the error is shown and the combo keeps whatever was added
    ''' before the error.
    ''' </summary>
    Private Sub FillObjectComboBox()

        BaseForm.ShowLoading(String.Empty, "Loading Sharepoint Lists...")
        Try
            ObjectComboBox.Properties.Items.Clear()
            Dim lists As List(Of String) = _mConnection.GetLists()
            For Each item As String In lists
                ObjectComboBox.Properties.Items.Add(item)
            Next
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("Could not load lists: " & ex.Message, "Error", Nothing, False)
        Finally
            BaseForm.HideLoading()
        End Try
    End Sub

    ''' <summary>
    ''' _isLoadingForm is raised so the SelectedIndexChanged and EditValueChanged handlers ignore
    ''' the values set here.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            _isLoadingForm = True
            ' Selects the connection manager whose ID is already stored on the component, without
            ' connecting to the server.
            LoadConnectionManagers("SharePointTF", Me.ConnectionComboBox, mConnections, GetConnectionManagerID("SharePointTF", mMetaData), CreateSharepointConnection, False)
            ' Must run before SetupMappingsGrid because it can clear the name-matching flag.
            LoadCustomProperties()

            SetupMappingsGrid()
            Me.TaskNameLabel.Text = "Sharepoint Destination"
            Me.TaskDescriptionLabel.Text = "Configure the properties below to insert, update or delete data into a Sharepoint list"
            Me.IconPictureBox.Image = My.Resources.sharepoint_destination_small
            ' The setter turns the input's row disposition into a combo index.
            ErrorHandlingOption = mMetaData.InputCollection(0).ErrorRowDisposition
            _isLoadingForm = False

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fills controls from the custom properties only; no server call is made.
    ''' </summary>
    Private Sub LoadCustomProperties()

        'load batch size
        BatchSizeTextbox.Text = mMetaData.CustomPropertyCollection("BatchSize").Value.ToString()

        'Load Destination List
        If (mMetaData.CustomPropertyCollection("DestinationList").Value.ToString.Length > 0) Then
            _mIsFirstTimeLoadOrObjectChanged = False
            ' The saved list becomes the only combo item, so it shows without a connection.
            ' ObjectComboBox_Click reloads the real lists because the item count is then 1 or
            ' less.
            ObjectComboBox.Properties.Items.Add(mMetaData.CustomPropertyCollection("DestinationList").Value)
            ObjectComboBox.SelectedIndex = 0
        End If

        'load action

        If Not mMetaData.CustomPropertyCollection("Action").Value Is Nothing Then
            _mIsFirstTimeLoadOrObjectChanged = False
            ' The stored Action value is cast to the enum so the lookup's ValueMember can match
            ' it.
            Me.ActionLookupEdit.EditValue = CType(mMetaData.CustomPropertyCollection("Action").Value, Enums.SharepointActionTypesEnum)
        End If

    End Sub

    ''' <summary>
    ''' Each check shows a message and leaves the form open. Only after all pass are the connection,
    ''' batch size, action, mappings and error disposition written and the dialog closed with OK.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click

        Try

            ' Refuses to save while the combo still shows the select-a-connection entry.
            If ConnectionComboBox.SelectedItem.ToString() = SelectConnectionManager Then
                MessageHandler.ShowMessage("Please select a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If

            If BatchSizeTextbox.Text.Trim().Length = 0 Then
                MessageHandler.ShowMessage("Please enter a batch size.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If

            If Not ObjectComboBox.SelectedItem Is Nothing Then
                mMetaData.CustomPropertyCollection("DestinationList").Value = ObjectComboBox.SelectedItem.ToString()
            Else
                MessageHandler.ShowMessage("Please select a list.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If

            SaveConnectionManager(mConnections(ConnectionComboBox.SelectedItem.ToString()), "SharePointTF", mMetaData)
            ' BatchSize is stored as the textbox text; the Validating handler limits it to
            ' integers from 0 to 200.
            mMetaData.CustomPropertyCollection("BatchSize").Value = BatchSizeTextbox.Text
            mMetaData.CustomPropertyCollection("Action").Value = ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0))

            'clear existing mappings
            For Each columnMapping As IDTSInputColumn100 In mMetaData.InputCollection(0).InputColumnCollection
                ' Every link is reset first, so a grid row set back to <ignore> no longer maps any
                ' input column.
                columnMapping.ExternalMetadataColumnID = 0
            Next

            Dim mappings As List(Of ExternalColumnMapping) = GridControl1.DataSource
            For Each item As ExternalColumnMapping In mappings
                If item.InputColumnID > 0 Then
                    ' Example: a row with ExternalColumnID 7 and InputColumnID 12 sets input
                    ' column 12's ExternalMetadataColumnID to 7.
                    mMetaData.InputCollection(0).InputColumnCollection.GetObjectByID(item.InputColumnID).ExternalMetadataColumnID = item.ExternalColumnID
                End If
            Next
            mMetaData.InputCollection(0).ErrorRowDisposition = ErrorHandlingOption
            Me.DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try


    End Sub

    ''' <summary>
    ''' Ignored while the form is loading, so the stored selection does not save or reconnect.
    ''' </summary>
    Private Sub ConnectionComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectionComboBox.SelectedIndexChanged
        Try
            If _isLoadingForm Then
                Exit Sub
            End If
            If ConnectionComboBox.SelectedItem Is Nothing Then
                Exit Sub
            End If

            If ConnectionComboBox.SelectedItem.ToString() = CreateSharepointConnection Then
                ' The designer's connection service creates the new connection manager. If it is
                ' unavailable, the code goes on to the normal path below.
                Dim service As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)
                If Not service Is Nothing Then
                    Dim list As ArrayList = service.CreateConnection("SharePointTF")
                    ' When a manager was created, the first one is saved to the component, the
                    ' combo is reloaded with it selected, and a connection is opened. An empty or
                    ' Nothing result, such as a cancelled dialog, resets the combo to its first
                    ' entry.
                    If Not list Is Nothing AndAlso list.Count > 0 Then
                        Dim local_ConnectionManager As ConnectionManager = TryCast(list(0), ConnectionManager)
                        SaveConnectionManager(local_ConnectionManager, "SharePointTF", mMetaData)
                        LoadConnectionManagers("SharePointTF", ConnectionComboBox, mConnections, local_ConnectionManager.ID, CreateSharepointConnection, False)
                        _mConnection = GetConnection()
                    Else
                        ConnectionComboBox.SelectedIndex = 0
                    End If
                    Exit Sub
                End If
            End If

            ' Any real manager is saved to the component and connected. The list combo is flagged
            ' for reload and the settings group is enabled.
            If Not ConnectionComboBox.SelectedItem.ToString() = SelectConnectionManager Then
                SaveConnectionManager(GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString, mConnections), "SharePointTF", mMetaData)

                _mConnection = GetConnection()
                _objectsNeedRefresh = True

                GroupControl1.Enabled = True
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub


    ''' <summary>
    ''' Loads the SharePoint lists only when the dropdown is opened, so opening the form does not
    ''' contact the server.
    ''' </summary>
    Private Sub ObjectComboBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ObjectComboBox.Click
        Try
            ' Called only for its offline check; the exception is shown and the click ends.
            GetLocalSelectedConnectionManager()
            If _mConnection Is Nothing Then
                _mConnection = GetConnection()
            End If

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            Exit Sub
        End Try

        If _mConnection Is Nothing Then
            MessageHandler.ShowMessage("Please choose a connection", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            Exit Sub
        End If

        Try
            ' Reloads when the combo holds at most the one saved list, or when the connection has
            ' changed since the last load.
            If ObjectComboBox.Properties.Items.Count <= 1 OrElse _objectsNeedRefresh Then
                ' Raised so re-selecting the saved list below does not trigger the metadata
                ' rebuild in EditValueChanged.
                _isLoadingDropdown = True
                _objectsNeedRefresh = False
                FillObjectComboBox()
                If Not String.IsNullOrEmpty(mMetaData.CustomPropertyCollection("DestinationList").Value.ToString()) Then
                    ObjectComboBox.SelectedItem = mMetaData.CustomPropertyCollection("DestinationList").Value.ToString()
                End If
                ' Opens the dropdown on the newly filled items.
                ObjectComboBox.ShowPopup()
                _isLoadingDropdown = False
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub GridView1_RowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        Dim grid As DevExpress.XtraGrid.Views.Grid.GridView = DirectCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        ' Negative row handles are not data rows, so only real mappings are coloured: green when
        ' mapped, white otherwise.
        If e.RowHandle >= 0 Then

            Dim mapping As ExternalColumnMapping = grid.GetRow(e.RowHandle)

            If mapping.InputColumnID > 0 Then
                e.Appearance.BackColor = Color.LightGreen
            Else
                e.Appearance.BackColor = Color.White
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the textbox. "abc", -1 or 250 are rejected; 0 and 200 pass.
    ''' </summary>
    Private Sub BatchSizeTextbox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles BatchSizeTextbox.Validating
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
    ''' Combo indices 0, 1 and 2 stand for fail component, redirect row and ignore failure. An
    ''' unknown index or value falls back to fail component in both directions.
    ''' </summary>
    Private Property ErrorHandlingOption() As DTSRowDisposition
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
        Set(ByVal Value As DTSRowDisposition)
            Select Case Value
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
    ''' Writes the chosen list and action into metadata only for the rebuild, then restores them in
    ''' Finally, so the choice is kept only when Save runs.
    ''' </summary>
    Private Sub ObjectComboBox_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ObjectComboBox.EditValueChanged

        If _isLoadingDropdown OrElse _isLoadingForm Then
            Exit Sub
        End If
        Dim currentDestList As String = String.Empty
        ' Used when no action is stored; the Finally block then writes this 0 back.
        Dim currentAction As Enums.SharepointActionTypesEnum = 0

        Try

            If Not mMetaData.CustomPropertyCollection("DestinationList").Value Is Nothing Then
                currentDestList = mMetaData.CustomPropertyCollection("DestinationList").Value.ToString
            End If

            If Not mMetaData.CustomPropertyCollection("Action").Value Is Nothing Then
                currentAction = CType(mMetaData.CustomPropertyCollection("Action").Value, Enums.SharepointActionTypesEnum)
            End If

            mMetaData.CustomPropertyCollection("DestinationList").Value = ObjectComboBox.SelectedItem.ToString
            mMetaData.CustomPropertyCollection("Action").Value = ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0))
            SaveConnectionManager(mConnections(ConnectionComboBox.SelectedItem.ToString()), "SharePointTF", mMetaData)

            ' ReinitializeMetaData needs the connection acquired first; it rebuilds the external
            ' columns for the newly chosen list.
            mDesignTimeComponent.AcquireConnections(Nothing)
            mDesignTimeComponent.ReinitializeMetaData()
            mDesignTimeComponent.ReleaseConnections()

            'input columns
            Me.InputColumnsLookupEdit.DataSource = Nothing
            LoadInputColumnsComboBox()

            ' A new list means new external columns, so matching by name is allowed again for this
            ' rebuild.
            _mIsFirstTimeLoadOrObjectChanged = True
            SetupMappingsGrid()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        Finally
            ' The earlier list is restored only when one existed. On a first choice, the new list
            ' stays in metadata.
            If Not String.IsNullOrEmpty(currentDestList) Then
                mMetaData.CustomPropertyCollection("DestinationList").Value = currentDestList
            End If
            mMetaData.CustomPropertyCollection("Action").Value = currentAction

        End Try

    End Sub

    Private Sub InputColumnsLookupEdit_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles InputColumnsLookupEdit.EditValueChanged
    End Sub

    ''' <summary>
    ''' Same rebuild as for a list change, but only the action is restored afterwards. The
    ''' name-matching flag is not set, so rows keep only links made by ID.
    ''' </summary>
    Private Sub ActionLookupEdit_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActionLookupEdit.EditValueChanged
        If _isLoadingDropdown OrElse _isLoadingForm Then
            Exit Sub
        End If
        ' Without a chosen list there is nothing to rebuild against.
        If ObjectComboBox.SelectedItem Is Nothing Then
            Exit Sub
        End If

        Dim currentAction As Enums.SharepointActionTypesEnum = 0
        Try
            If Not mMetaData.CustomPropertyCollection("Action").Value Is Nothing Then
                currentAction = CType(mMetaData.CustomPropertyCollection("Action").Value, Enums.SharepointActionTypesEnum)
            End If
            SaveConnectionManager(mConnections(ConnectionComboBox.SelectedItem.ToString()), "SharePointTF", mMetaData)

            mMetaData.CustomPropertyCollection("DestinationList").Value = ObjectComboBox.SelectedItem.ToString
            mMetaData.CustomPropertyCollection("Action").Value = ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0))

            mDesignTimeComponent.AcquireConnections(Nothing)
            mDesignTimeComponent.ReinitializeMetaData()


            'input columns
            Me.InputColumnsLookupEdit.DataSource = Nothing
            LoadInputColumnsComboBox()
            SetupMappingsGrid()
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        Finally
            mMetaData.CustomPropertyCollection("Action").Value = currentAction
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the grid editor's items from the available columns and the current mappings; any
    ''' error is swallowed so no message box appears.
    ''' </summary>
    Private Sub InputColumnsLookupEdit_Enter(sender As System.Object, e As System.EventArgs) Handles InputColumnsLookupEdit.Enter
        Try
            CommonMethods.ReloadLookupEditColumns(sender, _listOfAvailableColumns, GridControl1.DataSource)
        Catch ex As Exception
            'Must have a value inside of it otherwise the exception goes to the exception handler
            'and displays in a message box
        End Try
    End Sub

    ''' <summary>
    ''' Gives the offline warning as soon as the action lookup is clicked.
    ''' </summary>
    Private Sub ActionLookupEdit_Click(sender As System.Object, e As System.EventArgs) Handles ActionLookupEdit.Click
        Try
            GetLocalSelectedConnectionManager()
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub
End Class
End Namespace
