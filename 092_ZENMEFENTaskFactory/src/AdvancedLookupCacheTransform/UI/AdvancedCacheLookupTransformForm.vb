' Edits a data flow component that reads upstream columns and matches them against the columns of
' a lookup cache connection manager. On load, the form fills the connection list, then rebuilds
' the mapping grid from the CacheColumnName custom properties already stored on the input columns.
' Picking a different or newly created cache connection replaces the grid with a fresh name-based
' auto-mapping. On OK, each mapped row becomes a read-only input column tagged with its cache
' column name, each unmapped row is ignored, and the chosen connection is saved. The mIsLoading
' flag keeps the selection handler from rebuilding the grid while the list is filled in code.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Dts.Pipeline
Imports ZENMEFEN.TaskFactory.UI
Imports DevExpress.XtraGrid.Views.Base
Imports System.ComponentModel

Namespace AdvancedLookupCacheTransform.UI
Public Class AdvancedCacheLookupTransformForm
    Inherits MappedColumnsBaseForm

#Region "Members"
    ''' <summary>
    ''' Set once in the constructor from the designer's arguments; every later method reads these
    ''' instead of its own parameters.
    ''' </summary>
    Private mConnections As Connections = Nothing
    Private mVariables As Variables = Nothing
    Private mMetaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Design-time wrapper from mMetaData.Instantiate(), through which OK changes column usage so
    ''' the component itself records the change.
    ''' </summary>
    Private mDesignTimeComponent As CManagedComponentWrapper = Nothing
    Private mDestinationMetaDataTable As DataTable = Nothing
    Private mInputMetaDataTable As DataTable = Nothing
    Private mColumnMappings As List(Of ColumnMapping) = Nothing
    Private mColumnUpdateMappings As List(Of ColumnMapping) = Nothing
    Private mServiceProvider As IServiceProvider
    ''' <summary>
    ''' True while the connection combobox is filled in code, so
    ''' CacheConnectionManagerCombobox_SelectedIndexChanged returns at once instead of acting on a
    ''' selection the user never made.
    ''' </summary>
    Private mIsLoading As Boolean = False

    ''' <summary>
    ''' Extra combobox item; choosing it opens the connection creation dialog instead of selecting
    ''' an existing connection.
    ''' </summary>
    Private Const CREATE_CACHE_CONNECTION As String = "<Create New Lookup Cache Connection...>"
#End Region

#Region "Properties"
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-advancedlookupcache"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Protected Overrides Property IsProTask() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New(ByVal connections As Connections, _
                    ByVal variables As Variables, _
                    ByVal metaData As IDTSComponentMetaData100, _
                    ByVal serviceProvider As IServiceProvider)

        ' Skin setup runs in its own Try, so a failure there does not stop InitializeComponent
        ' from building the controls.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()

        Catch ex As Exception

        End Try

        InitializeComponent()

        Try
            Me.IsProTask = True
            Me.IsFreeTask = False
            ' The Finally below clears this flag even when Exit Sub leaves the Try after an error.
            mIsLoading = True

            mConnections = connections
            mVariables = variables
            mMetaData = metaData
            mServiceProvider = serviceProvider
            ' If metadata is missing this throws, the message is shown and mDesignTimeComponent
            ' stays Nothing, so a later OK would fail inside its own Catch.
            mDesignTimeComponent = mMetaData.Instantiate()
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
            Exit Sub
        Finally
            mIsLoading = False
        End Try
    End Sub
#End Region
#Region "Methods"  
    Private Sub CacheConnectionManagerCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CacheConnectionManagerCombobox.SelectedIndexChanged
        Try
            ' Filling the combobox in code raises this event; without this guard, reopening the
            ' form would replace the saved mappings with auto-mapped ones.
            If mIsLoading Then Exit Sub

            Dim newSelection As String = CacheConnectionManagerCombobox.SelectedItem.ToString

            'If they didn't select an actual connection manager, let's just go on from here
            If newSelection = SelectConnectionManager Then
                Return
            End If

            If newSelection = CREATE_CACHE_CONNECTION Then
                Dim cs As IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
                If Not cs Is Nothing Then
                    ' The creation dialog receives the upstream virtual columns, so a new cache
                    ' can be shaped from what the pipeline supplies.
                    Dim uiArgs As New AdvancedLookupCacheConnectionManagerUIArgs(mMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection)
                    Dim returnList As ArrayList = cs.CreateConnection("AdvancedLookupCache", uiArgs)

                    ' A Nothing or empty list means the dialog was cancelled or created nothing,
                    ' and the selection falls back to the first item.
                    If Not returnList Is Nothing AndAlso returnList.Count > 0 Then
                        Dim cm As ConnectionManager = TryCast(returnList(0), ConnectionManager)

                        'We should at this time have a valid connection manager.  Let's set it to the combo box
                        If Not cm Is Nothing Then
                            ' Only connections whose creation name contains the cache type are
                            ' used; other types get a message and leave the combobox as it is.
                            If cm.CreationName.Contains("AdvancedLookupCache") Then
                                'Now, let's load our connection managers and set the focus to this new item
                                LoadConnectionManagers("AdvancedLookupCache", Me.CacheConnectionManagerCombobox, mConnections, cm.ID, CREATE_CACHE_CONNECTION, False)
                                'Now, let's cast the connection manager
                                Dim cacheConnectionManager As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager = DirectCast(cm.InnerObject, ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)

                                'And load the form, since we are creating a new connection, the form will be empty
                                LoadFormFromCacheConnectionManager(cacheConnectionManager)
                            Else
                                MessageHandler.ShowMessage("You must select an cache connection manager", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                            End If
                        Else
                            ' Setting index 0 raises this handler again with whatever the first
                            ' item is, so the combobox never stays on the create entry.
                            CacheConnectionManagerCombobox.SelectedIndex = 0
                        End If

                    Else
                        CacheConnectionManagerCombobox.SelectedIndex = 0
                    End If
                End If
            Else
                ' Any other item is looked up by its display name; if its inner object is not a
                ' cache connection manager, the DirectCast throws and the Catch below shows the
                ' message.
                Dim cacheConnectionManager As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager = DirectCast(GetConnectionManagerByName(CacheConnectionManagerCombobox.SelectedItem.ToString, mConnections).InnerObject, ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
                LoadFormFromCacheConnectionManager(cacheConnectionManager)
            End If

        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while selecting or creating the connection manager: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Switching connections discards the current grid: the cache columns fill the editor's choices
    ''' and every upstream column is auto-mapped against them.
    ''' </summary>
    Private Sub LoadFormFromCacheConnectionManager(ByVal cacheConnectionManager As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
        LoadCacheComboBox(cacheConnectionManager.Columns)
        Dim columnMapings As List(Of ExternalColumnMapping) = AutoMapInputColumnsToCacheColumns(cacheConnectionManager.Columns, mMetaData.InputCollection(0).InputColumnCollection)
        GridControl1.DataSource = columnMapings

    End Sub

    ''' <summary>
    ''' The "&lt;ignore&gt;" entry comes first so any row can be unmapped; it must stay spelled
    ''' exactly as OK and the mapping builders compare it.
    ''' </summary>
    Private Sub LoadCacheComboBox(ByVal columns As List(Of ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupColumn))
        CacheColumnsCombobox.Items.Clear()
        CacheColumnsCombobox.Items.Add("<ignore>")

        Dim comparer As New ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupColumnNameComparer
        'Lets sort the column names
        columns.Sort(comparer)
        For Each advColumn As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In columns
            CacheColumnsCombobox.Items.Add(advColumn.Name)
        Next

    End Sub

    ''' <summary>
    ''' Every upstream column of the virtual input gets a row.
    ''' </summary>
    Private Function AutoMapInputColumnsToCacheColumns(ByVal columns As List(Of ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupColumn), ByVal inputColumns As IDTSInputColumnCollection100) As List(Of ExternalColumnMapping)
        Dim columnMappings As New List(Of ExternalColumnMapping)

        ' Rows come from the virtual input, not the inputColumns argument, so unselected upstream
        ' columns are offered too.
        For Each input As IDTSVirtualInputColumn100 In mMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection
            Dim map As New ExternalColumnMapping()
            map.InputColumnID = input.LineageID
            map.InputColumnName = input.Name
            map.ExternalColumnName = "<ignore>"
            ' A row maps only when names are equal; e.g. upstream CustomerID and Name against
            ' cache column CustomerID give CustomerID→CustomerID and Name→"<ignore>". With
            ' duplicate cache names the last match wins.
            For Each column As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In columns
                If input.Name = column.Name Then
                    map.ExternalColumnName = column.Name
                End If
            Next
            columnMappings.Add(map)
        Next

        Return columnMappings
    End Function


    ''' <summary>
    ''' An empty string means the form is valid; OKButton_Click treats any non-empty result as the
    ''' message to show.
    ''' </summary>
    Private Function ValidateForm() As String
        Dim validateMessage As String = String.Empty

        If CacheConnectionManagerCombobox.SelectedItem.ToString = SelectConnectionManager Then
            validateMessage = "Please select a connection manager."
        End If

        Return validateMessage
    End Function

#End Region
#Region "Form Events"

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Try

            Dim validateMessage As String = ValidateForm()

            'If we have a message, we have errors on our form.
            If Not String.IsNullOrEmpty(validateMessage) Then
                MessageHandler.ShowMessage(validateMessage, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            ' Both grid fillers assign a List(Of ExternalColumnMapping), so the DataSource can be
            ' read back as that sequence.
            Dim columnMappings As System.Collections.Generic.IEnumerable(Of ExternalColumnMapping) = CType(GridControl1.DataSource, System.Collections.Generic.IEnumerable(Of ExternalColumnMapping))
            'Now we need to set the usage type of the input columns to read, unless its an ignored column

            For Each colMap As ExternalColumnMapping In columnMappings
                If colMap.ExternalColumnName <> "<ignore>" Then
                    ' Setting the usage type first turns the virtual column into a real input
                    ' column, which the lookup by lineage ID on the next line needs; in the
                    ' reverse order that lookup would fail for a column not yet in use.
                    mDesignTimeComponent.SetUsageType(mMetaData.InputCollection(0).ID, mMetaData.InputCollection(0).GetVirtualInput, colMap.InputColumnID, DTSUsageType.UT_READONLY)
                    Dim customProperties As IDTSCustomPropertyCollection100 = mMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(colMap.InputColumnID).CustomPropertyCollection
                    ' The cache column name is stored on the input column itself, which is where
                    ' LoadCustomProperties reads it back on the next open.
                    SharedMethods.CreateCustomPropertyInCollection(customProperties, "CacheColumnName", "", colMap.ExternalColumnName, "", True, False).Value = colMap.ExternalColumnName
                Else
                    'If we are not mapping this column, let's set it to unused. 
                    mMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(colMap.InputColumnID)
                    ' Marking the column ignored removes it from the input columns, and any
                    ' CacheColumnName stored on it goes with it.
                    mDesignTimeComponent.SetUsageType(mMetaData.InputCollection(0).ID, mMetaData.InputCollection(0).GetVirtualInput, colMap.InputColumnID, DTSUsageType.UT_IGNORED)
                End If
            Next

            ' The Connections collection is indexed by the displayed name; the saved reference
            ' under "ConnectionManager" is what the Load handler reads through
            ' GetConnectionManagerID.
            SaveConnectionManager(mConnections(CacheConnectionManagerCombobox.SelectedItem.ToString), "ConnectionManager", mMetaData)

            ' Setting DialogResult on a modal form closes it; on any error above it is not set and
            ' the dialog stays open.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    Private Sub AdvancedCacheLookupTransformForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            mIsLoading = True
            ' Passing the saved connection ID preselects the stored connection; the handler's
            ' guard stops that selection from triggering an auto-map.
            LoadConnectionManagers("AdvancedLookupCache", CacheConnectionManagerCombobox, mConnections, GetConnectionManagerID("ConnectionManager", mMetaData), CREATE_CACHE_CONNECTION, False)

            ' The grid is rebuilt from saved column properties, not auto-mapped, so earlier
            ' choices survive reopening the editor.
            LoadCustomProperties()

            ' With no connection chosen, the cache column choices stay empty and only the grid of
            ' upstream columns is shown.
            If CacheConnectionManagerCombobox.SelectedItem.ToString <> SelectConnectionManager Then
                Dim cacheConnectionManager As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager = DirectCast(GetConnectionManagerByName(CacheConnectionManagerCombobox.SelectedItem.ToString, mConnections).InnerObject, ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
                LoadCacheComboBox(cacheConnectionManager.Columns)
            End If

            TaskNameLabel.Text = "Advanced Lookup Cache Transform"
            TaskDescriptionLabel.Text = "Configure the properties below to cache data from a source"
            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("AdvancedLookupCache"), System.Drawing.Image)
            ' Cleared here and in the Catch, so later user selections are handled even when
            ' loading fails partway.
            mIsLoading = False

        Catch ex As Exception
            mIsLoading = False
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Every upstream column gets exactly one row; a column in use shows its stored cache name, and
    ''' a column not in use or with no stored property shows "&lt;ignore&gt;".
    ''' </summary>
    Private Sub LoadCustomProperties()
        Dim columnMappings As New List(Of ExternalColumnMapping)
        'lets go through the "virtual" input columns (these are the ones we care about)
        For Each inputColumn As IDTSVirtualInputColumn100 In mMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection

            'Only columns that are in use carry a cache column mapping
            If inputColumn.UsageType <> DTSUsageType.UT_IGNORED Then
                ' The custom properties live on the real input column, not the virtual one, so the
                ' matching input column is fetched by lineage ID.
                Dim actualInputColumn As IDTSInputColumn100 = mMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(inputColumn.LineageID)
                Dim customCacheProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(actualInputColumn.CustomPropertyCollection, "CacheColumnName")

                If Not customCacheProp Is Nothing Then
                    Dim map As New ExternalColumnMapping()
                    map.InputColumnID = actualInputColumn.LineageID
                    map.InputColumnName = actualInputColumn.Name
                    map.ExternalColumnName = customCacheProp.Value.ToString
                    columnMappings.Add(map)
                Else
                    Dim map As New ExternalColumnMapping()
                    map.InputColumnID = actualInputColumn.LineageID
                    map.InputColumnName = actualInputColumn.Name
                    map.ExternalColumnName = "<ignore>"
                    columnMappings.Add(map)
                End If
            Else
                'Lets add this column and mark it ignored
                Dim map As New ExternalColumnMapping()
                ' Ignored columns have no input column, so the row is built from the virtual
                ' column's own lineage ID and name.
                map.InputColumnID = inputColumn.LineageID
                map.InputColumnName = inputColumn.Name
                map.ExternalColumnName = "<ignore>"
                columnMappings.Add(map)
            End If
        Next

        GridControl1.DataSource = columnMappings
    End Sub


    Private Sub CacheColumnsCombobox_BeforeShowMenu(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.BeforeShowMenuEventArgs) Handles CacheColumnsCombobox.BeforeShowMenu

    End Sub

    Private Sub CacheColumnsCombobox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CacheColumnsCombobox.Click

    End Sub

    Private Sub GridView1_FocusedColumnChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedColumnChangedEventArgs) Handles GridView1.FocusedColumnChanged

    End Sub

    Private Sub CacheColumnsCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CacheColumnsCombobox.SelectedIndexChanged

    End Sub

    Private Sub DestinationColumnsLookupEdit_QueryPopUp(ByVal sender As Object, ByVal e As CancelEventArgs) Handles DestinationColumnsLookupEdit.QueryPopUp

    End Sub


#End Region

    ''' <summary>
    ''' Editing reloads only the cache column choices; the grid rows keep their current mappings and
    ''' are not auto-mapped again.
    ''' </summary>
    Private Sub EditConnectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditConnectionButton.Click
        Try
            If CacheConnectionManagerCombobox.SelectedItem.ToString = SelectConnectionManager Then Exit Sub

            ' These arguments use the Boolean constructor instead of the upstream column list
            ' passed in when creating a connection.
            Dim uiArgs As New AdvancedLookupCacheConnectionManagerUIArgs(True)
            Dim cs As IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

            If Not cs Is Nothing Then
                ' EditConnection returns False when the user cancels, in which case the column
                ' choices are left unchanged.
                If cs.EditConnection(mConnections(CacheConnectionManagerCombobox.SelectedItem.ToString), uiArgs) Then
                    'Well, let's reload the list of columns
                    Dim lookupCm As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager = DirectCast(mConnections(CacheConnectionManagerCombobox.SelectedItem.ToString).InnerObject, ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
                    'reload
                    LoadCacheComboBox(lookupCm.Columns)

                End If

            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub
End Class
End Namespace
