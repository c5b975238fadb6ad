' Provides the design-time dialog for an SSIS pipeline component: the user chooses a lookup cache
' connection manager and maps each upstream column to a column of that cache. The constructor
' keeps the connections, metadata and service provider, and creates the design-time wrapper. Load
' fills the connection combobox and builds the grid from mappings already saved on the input
' columns. Changing or creating a connection rebuilds the grid by matching names. OK writes usage
' types and CacheColumnName properties back to the metadata, then stores the connection reference.
' f_inLoadingMode keeps the selection handler from reacting while the combobox is filled in code.
Imports DevExpress.XtraEditors
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports ZENMEFEN.TaskFactory.SharedLibrary

Namespace AdvancedLookupCacheTransform.UI
Public Class AdvancedCacheLookupTransformForm
    Inherits MappedColumnsBaseForm

    Private f_connectionManagers As Connections = Nothing
    Private f_variables As Variables = Nothing
    Private f_metadata As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Design-time wrapper from Instantiate; OKButton_Click calls SetUsageType on it to add columns
    ''' to or drop columns from the component's input.
    ''' </summary>
    Private cachingComponent As CManagedComponentWrapper = Nothing
    Private valueList As DataTable = Nothing
    Private joinColumnList As DataTable = Nothing
    Private f_allInputColumns As List(Of ColumnMapping) = Nothing
    Private f_allReferenceColumns As List(Of ColumnMapping) = Nothing
    Private f_serviceProvider As System.IServiceProvider
    ''' <summary>
    ''' True while the combobox is filled in code, so the SelectedIndexChanged handler returns at
    ''' once instead of opening dialogs or rebuilding the grid.
    ''' </summary>
    Private f_inLoadingMode As Boolean = False
    ''' <summary>
    ''' Extra combobox entry that opens the create-connection dialog; the Load handler passes the
    ''' same text as a literal.
    ''' </summary>
    Private Const CreateNewConnectionText As String = "<Create New Lookup Cache Connection...>"


    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider)

        ' Any failure while applying the skin is swallowed, so the form is still built with its
        ' default look.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try

        InitializeComponent()

        Try
            IsProTask = True
            IsFreeTask = False
            f_inLoadingMode = True
            f_connectionManagers = connections
            f_variables = variables
            f_metadata = metaData
            f_serviceProvider = serviceProvider
            ' The wrapper must exist before OK is pressed, since every column change in
            ' OKButton_Click goes through it.
            cachingComponent = f_metadata.Instantiate
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
        Finally
            ' Finally clears the flag even if setup failed, so later user selections in the
            ' combobox are handled.
            f_inLoadingMode = False
        End Try

    End Sub

    ''' <summary>
    ''' Returns a fixed help key; the setter discards any value, so the key cannot be changed.
    ''' </summary>
    Protected Overrides Property HelpLinkURL As String
        Get
            Return "taskfactory-help-advancedlookupcache"
        End Get
        Set(value As String)
            ' Empty because this should not be editable
        End Set
    End Property

    ''' <summary>
    ''' Always reports True; the setter discards the value, so the assignment in the constructor has
    ''' no effect on what this property returns.
    ''' </summary>
    Protected Overrides Property IsProTask As Boolean
        Get
            Return True
        End Get
        Set(value As Boolean)
            ' Empty because this should not be editable
        End Set
    End Property

#Region "Combobox Load Functions"
    ''' <summary>
    ''' Runs on SelectedIndexChanged, so it also fires for changes made in code; the loading flag
    ''' filters those out.
    ''' </summary>
    Private Sub CacheConnectionManagerCombobox_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CacheConnectionManagerCombobox.SelectedIndexChanged
        Try
            If f_inLoadingMode = True Then
                Exit Sub
            End If
            ' Choosing the placeholder entry leaves the grid and the cache column list as they
            ' are.
            If CacheConnectionManagerCombobox.SelectedItem.ToString() = SelectConnectionManager Then
                Exit Sub
            End If
            If CacheConnectionManagerCombobox.SelectedItem.ToString() = CreateNewConnectionText Then
                Dim cms As IDtsConnectionService = TryCast(f_serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

                If cms IsNot Nothing Then
                    ' The create dialog gets the virtual input columns of the first input, so the
                    ' new cache can be built from the upstream columns.
                    Dim args As AdvancedLookupCacheConnectionManagerUIArgs = New AdvancedLookupCacheConnectionManagerUIArgs(f_metadata.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection)
                    ' A null or empty list means no connection was created, and the selection is
                    ' reset to the first entry.
                    Dim scms As ArrayList = cms.CreateConnection("AdvancedLookupCache", args)

                    If (scms IsNot Nothing) Then
                        If (scms.Count > 0) Then
                            Dim scm As ConnectionManager = TryCast(scms(0), ConnectionManager)
                            If scm IsNot Nothing Then
                                ' Only connections whose creation name contains
                                ' AdvancedLookupCache are accepted, because the InnerObject cast
                                ' below needs that type.
                                If scm.CreationName.Contains("AdvancedLookupCache") Then
                                    ' Reloads the combobox with the new connection selected by its
                                    ' ID, then maps its columns.
                                    LoadConnectionManagers("AdvancedLookupCache", CacheConnectionManagerCombobox, f_connectionManagers, scm.ID, CreateNewConnectionText, False)
                                    Dim acm As AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager = DirectCast(scm.InnerObject, AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
                                    MapAvailableCacheColumns(acm)
                                Else
                                    MessageHandler.ShowMessage("You must select an cache connection manager", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                                End If

                            Else
                                CacheConnectionManagerCombobox.SelectedIndex = 0
                            End If
                        Else
                            CacheConnectionManagerCombobox.SelectedIndex = 0
                        End If
                    Else
                        CacheConnectionManagerCombobox.SelectedIndex = 0
                    End If
                End If
            Else
                ' An existing connection is found by its displayed name; if its InnerObject is of
                ' another type, DirectCast throws and the Catch below shows the error.
                Dim cm As AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager = DirectCast(GetConnectionManagerByName(CacheConnectionManagerCombobox.SelectedItem.ToString(), f_connectionManagers).InnerObject, AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
                MapAvailableCacheColumns(cm)
            End If
            Return
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while selecting or creating the connection manager: " + ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Return
        End Try
    End Sub

    Private Sub MapAvailableCacheColumns(ByVal cm As AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
        ' The dropdown is filled before the grid is rebound, so the grid's editor offers the new
        ' connection's columns.
        s_LoadAvailableCacheColumns(cm.Columns)
        ' Rows are rebuilt from name matches only, so mappings the user made by hand are lost when
        ' the connection changes. Rows come from the virtual input, so every upstream column gets
        ' one.
        Dim cols As List(Of ExternalColumnMapping) = f_MapExistingMappedColumns(cm.Columns, f_metadata.InputCollection(0).InputColumnCollection)

        GridControl1.DataSource = cols
    End Sub

    ''' <summary>
    ''' Sorts the caller's list in place with the name comparer, so the connection manager's Columns
    ''' list keeps the new order afterwards.
    ''' </summary>
    Private Sub s_LoadAvailableCacheColumns(ByVal cacheColumns As List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn))
        CacheColumnsCombobox.Items.Clear()
        'First Add A Ignore Item
        CacheColumnsCombobox.Items.Add("<ignore>")

        Dim comparer As New AdvancedLookupCacheConnectionManager.AdvancedLookupColumnNameComparer
        cacheColumns.Sort(comparer)

        For Each col As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In cacheColumns
            CacheColumnsCombobox.Items.Add(col.Name)
        Next
    End Sub

    ''' <summary>
    ''' Rows are built from the first input's virtual input, not from the collection passed in.
    ''' Example: upstream CustomerID and Name with a cache holding CustomerID gives
    ''' CustomerID→CustomerID and Name→&lt;ignore&gt;.
    ''' </summary>
    Private Function f_MapExistingMappedColumns(ByVal cacheColumns As List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn), ByVal inputCollection As IDTSInputColumnCollection100) As List(Of ExternalColumnMapping)
        Dim cols As New List(Of ExternalColumnMapping)

        For Each col As IDTSVirtualInputColumn100 In f_metadata.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection
            Dim tExColMap As New ExternalColumnMapping
            tExColMap.InputColumnID = col.LineageID
            tExColMap.InputColumnName = col.Name
            tExColMap.ExternalColumnName = "<ignore>"


            'now search through available cache columns for match. if match is found
            'change the drop down select value to the cache column name
            For Each exCol As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In cacheColumns
                ' If several cache columns match, the last one in the sorted list wins.
                If col.Name = exCol.Name Then
                    tExColMap.ExternalColumnName = exCol.Name
                End If
            Next
            cols.Add(tExColMap)
        Next

        Return cols
    End Function

#End Region

#Region "Data Validation"
    ''' <summary>
    ''' The only check is that a connection is chosen; an empty string means the form may be saved.
    ''' </summary>
    Private Function GetErrorString() As String
        If CacheConnectionManagerCombobox.SelectedItem.ToString() = SelectConnectionManager Then Return "Please select a connection manager."

        Return String.Empty
    End Function


#End Region
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click

        Try
            Dim errStr As String = GetErrorString()
            If Not String.IsNullOrEmpty(errStr) Then
                MessageHandler.ShowMessage(errStr, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

                Exit Sub
            End If
            ' The grid source is always the List(Of ExternalColumnMapping) set by MapInputColumns
            ' or MapAvailableCacheColumns.
            For Each col As ExternalColumnMapping In CType(GridControl1.DataSource, IEnumerable(Of ExternalColumnMapping))
                If col.ExternalColumnName <> "<ignore>" Then
                    ' SetUsageType must come first, because GetInputColumnByLineageID on the next
                    ' line finds the column only once it has been added to the input.
                    Dim inputCol As IDTSInputColumn100 = cachingComponent.SetUsageType(f_metadata.InputCollection(0).ID, f_metadata.InputCollection(0).GetVirtualInput(), col.InputColumnID, DTSUsageType.UT_READONLY)
                    Dim inputColumnProps As IDTSCustomPropertyCollection100 = f_metadata.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(col.InputColumnID).CustomPropertyCollection
                    ' The chosen cache column name is stored on the input column as the
                    ' CacheColumnName custom property, which MapInputColumns reads back when the
                    ' dialog reopens.
                    Dim revIndexProp As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(inputColumnProps, "CacheColumnName", "", col.ExternalColumnName, "", True, False)
                    revIndexProp.Value = col.ExternalColumnName
                Else
                    ' col usage type is UT_IGNORED
                    Dim vcol As IDTSVirtualInputColumn100 = f_metadata.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(col.InputColumnID)
                    ' Setting UT_IGNORED removes the column from the input collection, and its
                    ' CacheColumnName property goes with it.
                    Dim inputCol As IDTSInputColumn100 = cachingComponent.SetUsageType(f_metadata.InputCollection(0).ID, f_metadata.InputCollection(0).GetVirtualInput(), col.InputColumnID, DTSUsageType.UT_IGNORED)
                End If

            Next

            ' The connection is saved under the key ConnectionManager, the same key
            ' GetConnectionManagerID reads in the Load handler.
            SaveConnectionManager(f_connectionManagers.Item(CacheConnectionManagerCombobox.SelectedItem.ToString()), "ConnectionManager", f_metadata)

            ' DialogResult is set only after every step has succeeded; on an exception the message
            ' is shown and the dialog stays open.
            DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As System.Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub

    Private Sub AdvancedLookupCacheTransformForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Without the flag, selecting the saved connection during the load would run the
            ' selection handler and replace the grid built by MapInputColumns.
            f_inLoadingMode = True
            LoadConnectionManagers("AdvancedLookupCache", CacheConnectionManagerCombobox, f_connectionManagers, GetConnectionManagerID("ConnectionManager", f_metadata), "<Create New Lookup Cache Connection...>", False)
            ' The grid comes from the saved CacheColumnName properties and not from name matching,
            ' so mappings made by hand survive when the dialog is reopened.
            MapInputColumns()
            ' The cache column dropdown is filled only when a saved connection was found and
            ' selected.
            If CacheConnectionManagerCombobox.SelectedItem.ToString <> SelectConnectionManager Then
                Dim cm As AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager = DirectCast(GetConnectionManagerByName(CacheConnectionManagerCombobox.SelectedItem.ToString(), f_connectionManagers).InnerObject, AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
                s_LoadAvailableCacheColumns(cm.Columns)
            End If

            TaskNameLabel.Text = "Advanced Lookup Cache Transform"
            TaskDescriptionLabel.Text = "Configure the properties below to cache data from a source"
            IconPictureBox.Image = My.Resources.AdvancedLookupCache
            f_inLoadingMode = False
        Catch ex As Exception
            ' The flag is also cleared on failure, otherwise later user selections in the combobox
            ' would be ignored.
            f_inLoadingMode = False
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)


        End Try
    End Sub


    ''' <summary>
    ''' Builds one row per virtual input column. A selected column with CacheColumnName gets that
    ''' value; a column without it, or an ignored one, gets &lt;ignore&gt;. Example: Name selected
    ''' with CacheColumnName CustName, and City ignored, gives Name→CustName and
    ''' City→&lt;ignore&gt;.
    ''' </summary>
    Private Sub MapInputColumns()
        Dim tExColMaps As New List(Of ExternalColumnMapping)
        For Each col As IDTSVirtualInputColumn100 In f_metadata.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection

            ' Only selected columns exist in the input collection, so only they can be looked up
            ' and carry the property.
            If col.UsageType <> DTSUsageType.UT_IGNORED Then
                Dim inputCol As IDTSInputColumn100 = f_metadata.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(col.LineageID)

                Dim CacheColumnName_cp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(inputCol.CustomPropertyCollection, "CacheColumnName")
                If CacheColumnName_cp IsNot Nothing Then
                    Dim tExColMap As New ExternalColumnMapping
                    tExColMap.InputColumnID = inputCol.LineageID
                    tExColMap.InputColumnName = inputCol.Name
                    ' The property value is shown as text; a cache column with that name need not
                    ' exist in the current dropdown.
                    tExColMap.ExternalColumnName = CacheColumnName_cp.Value.ToString
                    tExColMaps.Add(tExColMap)
                Else
                    Dim tExColMap As New ExternalColumnMapping
                    tExColMap.InputColumnID = inputCol.LineageID
                    tExColMap.InputColumnName = inputCol.Name
                    tExColMap.ExternalColumnName = "<ignore>"

                    tExColMaps.Add(tExColMap)
                End If
            Else
                Dim tExColMap As New ExternalColumnMapping
                tExColMap.InputColumnID = col.LineageID
                tExColMap.InputColumnName = col.Name
                tExColMap.ExternalColumnName = "<ignore>"


                tExColMaps.Add(tExColMap)
            End If
        Next

        GridControl1.DataSource = tExColMaps

    End Sub

    Private Sub CacheColumnsCombobox_BeforePopup(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.BeforeShowMenuEventArgs) Handles CacheColumnsCombobox.BeforeShowMenu

    End Sub

    Private Sub ReferenceColumnsCombobox_QueryPopUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles CacheColumnsCombobox.Click
    End Sub


    Private Sub ReferenceColumnsCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CacheColumnsCombobox.SelectedIndexChanged
    End Sub

    Private Sub GridView1_FocusedColumnChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedColumnChangedEventArgs) Handles GridView1.FocusedColumnChanged

    End Sub

    Private Sub DestinationColumnsLookupEdit_QueryPopUp(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs) Handles DestinationColumnsLookupEdit.QueryPopUp

    End Sub

    ''' <summary>
    ''' Opens the edit dialog for the selected connection and, when the user confirms, reloads the
    ''' dropdown from its columns; the grid rows stay unchanged.
    ''' </summary>
    Private Sub EditConnectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditConnectionButton.Click
        Try

            ' With no connection chosen there is nothing to edit.
            If CacheConnectionManagerCombobox.SelectedItem.ToString() = SelectConnectionManager Then
                Exit Sub
            End If

            Dim args As AdvancedLookupCacheConnectionManagerUIArgs = New AdvancedLookupCacheConnectionManagerUIArgs(True)
            Dim cms As IDtsConnectionService = TryCast(f_serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

            If cms IsNot Nothing Then
                ' EditConnection returns True only when the edit was confirmed; otherwise the
                ' dropdown keeps its current columns.
                If (cms.EditConnection(f_connectionManagers.Item(CacheConnectionManagerCombobox.SelectedItem.ToString()), args)) Then
                    Dim acm As AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager = DirectCast(f_connectionManagers.Item(CacheConnectionManagerCombobox.SelectedItem.ToString()).InnerObject,
                                                                                                                    AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
                    s_LoadAvailableCacheColumns(acm.Columns)
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub


End Class
End Namespace
