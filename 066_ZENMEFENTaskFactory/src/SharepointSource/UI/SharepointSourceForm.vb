' Edits the design-time settings of a SharePoint source data flow component. On load it reads the
' component's custom properties into the controls, then lets the user pick a connection manager,
' list, view, output columns and a filter, and writes everything back on save. Lists and views are
' fetched only when their combo boxes are clicked, through one cached SharePoint connection that
' is dropped whenever the connection manager changes. Changing the list, the view or the
' hidden-columns option reinitializes the component metadata, rebuilds the outputRows grid from
' the external columns and then rebuilds the filter editor's columns from the rows marked for
' output. The loading flag holds back those refreshes while the form fills its own controls.
Imports ZENMEFEN.TaskFactory.SharepointConnectionManager
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports ZENMEFEN.TaskFactory.ControlsHelper
Imports System.Text.RegularExpressions
Imports System.Xml

Namespace SharepointSource.UI
''' <summary>
''' Shown as a modal dialog. DialogResult becomes OK only in SaveButton_Click, after every check has
''' passed and the properties and output columns have been written.
''' </summary>
Public Class SharepointSourceForm : Inherits BaseForm


#Region "Member Variables"
    ''' <summary>
    ''' Package variables, substituted into the advanced CAML text and the extra query options when
    ''' the preview query is built.
    ''' </summary>
    Private ReadOnly _Variables As Variables
    ''' <summary>
    ''' Cached connection created on first use by GetsharepointconnectionCreated. It is set back to
    ''' Nothing when the connection combo changes, so the next server call connects through the
    ''' newly chosen manager.
    ''' </summary>
    Private spConnection As SharePointConnection
    ''' <summary>
    ''' Package connection collection. It fills ConnectionComboBox and is indexed by the selected
    ''' display name when saving.
    ''' </summary>
    Private ReadOnly _Connections As Connections = Nothing
    ''' <summary>
    ''' Component metadata. Every setting lives in its CustomPropertyCollection, and output 0 holds
    ''' both the external metadata columns and the output columns that this form keeps in sync.
    ''' </summary>
    Private ReadOnly _MetaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Design-time wrapper from Instantiate. RefreshColumnList uses it to acquire connections,
    ''' reinitialize metadata and release connections. It stays Nothing if instantiation failed in
    ''' the constructor.
    ''' </summary>
    Private ReadOnly componentUI As CManagedComponentWrapper = Nothing
    Private ReadOnly _ServiceProvider As IServiceProvider ' used to create connection manager
    ''' <summary>
    ''' True only while the Load handler runs. The list, view and hidden-columns handlers check it,
    ''' so setting controls from saved properties does not trigger server calls or column refreshes.
    ''' </summary>
    Private loading As Boolean = False
    ''' <summary>
    ''' Maps view ID (key) to view name (value) from the last GetListViews call. LoadListViews
    ''' replaces it for each list; GetViewIDByName fetches it only when it is still Nothing.
    ''' </summary>
    Private getViewsDictionary As Dictionary(Of String, String)
    ''' <summary>
    ''' Set when the saved list name was preloaded as the only combo item. The next click on the
    ''' list combo then loads the real lists from the server and clears the flag.
    ''' </summary>
    Private _lastListSelected As Boolean = False
    ''' <summary>
    ''' Grid data source, with one row per external metadata column. Each row's IncludeInOutput
    ''' decides which output columns exist, which columns the filter editor offers and which fields
    ''' the preview requests.
    ''' </summary>
    Private outputRows As List(Of OutputRow)
    ''' <summary>
    ''' Repository check editor used only to paint the select-all checkbox in the first grid column
    ''' header.
    ''' </summary>
    Private CheckboxEdit As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    ''' <summary>
    ''' Sentinel entry in the connection combo. Selecting it opens the connection-creation service
    ''' instead of choosing an existing manager.
    ''' </summary>
    Const SelectSharepointConnectionManager As String = "<Create New Sharepoint Connection...>"

    ''' <summary>
    ''' Mirrors the positions in StepsListbox. Index 0 shows the columns page, and SetListboxEvent
    ''' treats every other index as the filter page.
    ''' </summary>
    Private Enum ListboxItemClicked As Integer
        clickedColumns = 0
        clickedFilter = 1
    End Enum

#End Region

#Region "Public Properties, Events, Methods"
    ''' <summary>
    ''' Applies the skin first, then builds the designer controls, then stores the inputs. If
    ''' Instantiate throws, the error is shown but the form is still built, with componentUI left as
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
        _Variables = variables
        Try
            ' Skinning failures are swallowed, so a look-and-feel problem never stops the editor
            ' from opening.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try
        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        Try
            ' store the connection collection and data flow component metadata
            _Connections = connections
            _MetaData = metaData
            _ServiceProvider = serviceProvider
            ' instantiate the source component UI to get access to useful methods
            componentUI = _MetaData.Instantiate
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try

    End Sub

    ''' <summary>
    ''' Fixed help key. The setter discards any assigned value.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-sharepointsource"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

#End Region

#Region "Form Load"

    ''' <summary>
    ''' Connection managers are loaded before LoadOptions, so the component's current manager is
    ''' already selected when the saved list and view are shown. Nothing here contacts the
    ''' SharePoint server.
    ''' </summary>
    Private Sub SharepointSourceForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            loading = True
            ' The component's current SharePoint connection manager ID picks the entry to
            ' preselect. The create-new sentinel is passed so it is offered as a choice.
            LoadConnectionManagers("SharePointTF", Me.ConnectionComboBox, _Connections, Me.GetConnectionManagerID("SharePointTF", _MetaData), SelectSharepointConnectionManager, False)
            LoadOptions()
            TaskNameLabel.Text = "Sharepoint Source"
            TaskDescriptionLabel.Text = "Configure the properties below to retrieve data from a sharepoint server"
            IconPictureBox.Image = My.Resources.sharepoint_source_small

            'line up filter panels
            ColumnsPanel.Left = FilterPanel.Left
            ColumnsPanel.Top = FilterPanel.Top
            ColumnsPanel.Width = FilterPanel.Width
            ColumnsPanel.Height = FilterPanel.Height

            ' Setting the index raises SelectedIndexChanged, which shows the columns panel first.
            StepsListbox.SelectedIndex = 0 'set to first item in the list

            'get checkbox edit for user defined columns grid
            CheckboxEdit = GridControl1.RepositoryItems.Add("CheckEdit")

            loading = False
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
    ''' <summary>
    ''' Takes over painting only for the first visible column. It draws the normal header, then a
    ''' 12-pixel checkbox 3 pixels in from the header's top-left corner, checked when every row is
    ''' included. Setting Handled stops the default header from being drawn over it.
    ''' </summary>
    Private Sub GridView1_CustomDrawColumnHeader(sender As Object, e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs) Handles GridView1.CustomDrawColumnHeader
        Try

            If Not (e.Column Is Nothing) Then
                'Add header checkbox to first column of grid
                If e.Column.VisibleIndex = 0 Then
                    ' These offsets must match the rectangle hit-tested in GridView1_MouseUp, or
                    ' clicks would miss the drawn box.
                    Dim checkRectangle = New Rectangle(e.Bounds.Left + 3, e.Bounds.Top + 3, 12, 12)
                    Dim capInfo = e.Info

                    ' Moves the caption clear of the checkbox. For example, a caption starting at
                    ' 5 moves to 20, past the box that covers 3 to 15.
                    If (capInfo.CaptionRect.Left < 30) Then
                        capInfo.CaptionRect = New Rectangle(New Point(capInfo.CaptionRect.Left + 15, capInfo.CaptionRect.Top), capInfo.CaptionRect.Size)
                    End If

                    e.Painter.DrawObject(capInfo)
                    DrawCheckBox(e.Graphics, CheckboxEdit, checkRectangle, HeaderCheckEditSelected(GridView1))
                    e.Handled = True
                End If
            End If


        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
    ''' <summary>
    ''' Turns a mouse-up on a column header into a select-all toggle when the point lies in the
    ''' checkbox square computed from that header's bounds. Hits on cells or empty grid space are
    ''' ignored, as are clicks when no data is bound.
    ''' </summary>
    Private Sub GridView1_MouseUp(sender As Object, e As MouseEventArgs) Handles GridView1.MouseUp
        If Not (GridControl1.DataSource Is Nothing) Then
            Dim pt As New Point(e.X, e.Y)
            Dim hi As GridHitInfo = GridView1.CalcHitInfo(pt)


            If Not (hi.Column Is Nothing) Then
                If hi.HitTest = GridHitTest.Column Then
                    Dim vi As GridViewInfo = CType(DirectCast(hi.Column.View, DevExpress.XtraGrid.Views.Base.BaseView).GetViewInfo(), GridViewInfo)
                    Dim ci As DevExpress.XtraGrid.Drawing.GridColumnInfoArgs = vi.ColumnsInfo(hi.Column)

                    ' A column without header layout info has no drawn box to hit.
                    If (ci Is Nothing) Then Return

                    Dim chkRect As New Rectangle(ci.Bounds.Left + 3, ci.Bounds.Top + 3, 12, 12)

                    ' When all rows are checked, a click unchecks them all. When none or only some
                    ' are checked, it checks them all.
                    If chkRect.Contains(pt) Then
                        If HeaderCheckEditSelected(GridView1) Then
                            UpdateGridCheckBoxes(False)
                        Else
                            UpdateGridCheckBoxes(True)
                        End If
                        ' Reloads the rows so the cells and the header checkbox repaint with the
                        ' new values.
                        GridView1.RefreshData()
                    End If

                End If
            End If
        End If
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Writes the value into every row of the bound list. That list is the same outputRows
    ''' instance, so UpdateOutput, FilterData and CreateViewFields see the change. The caller has to
    ''' make sure a data source is bound.
    ''' </summary>
    Private Sub UpdateGridCheckBoxes(value As Boolean)
        Dim gridViewResults As List(Of OutputRow) = CType(GridControl1.DataSource, List(Of OutputRow))

        For Each row As OutputRow In gridViewResults
            If (row.IncludeInOutput <> value) Then
                row.IncludeInOutput = value
            End If
        Next
    End Sub
    ''' <summary>
    ''' True only when the list is non-empty and every row is included. For example, 5 of 5 checked
    ''' gives True, 4 of 5 gives False, and an empty list gives False because the count is 0.
    ''' </summary>
    Private Function HeaderCheckEditSelected(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView) As Boolean
        If (GridControl1.DataSource Is Nothing) Then Return (False)
        Dim gridViewResults As List(Of OutputRow) = CType(GridControl1.DataSource, List(Of OutputRow))
        Dim selectedRows As Integer = (From d As OutputRow In gridViewResults Where d.IncludeInOutput Select d).Count()
        If selectedRows > 0 Then
            If selectedRows = gridViewResults.Count() Then
                Return True
            End If
        End If

        Return (False)
    End Function

    ''' <summary>
    ''' Copies the saved custom properties into the controls. The saved list and view are added as
    ''' single combo items so they show without a server call; the full lists are loaded later by
    ''' the Click handlers. The filter is enabled and given columns only when a list is saved.
    ''' </summary>
    Private Sub LoadOptions()
        Dim isValidFilter As Boolean = False
        ' The criteria were stored with ToString in SetProperties, so CriteriaOperator.Parse turns
        ' them back into an operator tree.
        If Not String.IsNullOrEmpty(_MetaData.CustomPropertyCollection("FilterCriteria").Value.ToString) Then
            FilterControl1.FilterCriteria = DevExpress.Data.Filtering.CriteriaOperator.Parse(_MetaData.CustomPropertyCollection("FilterCriteria").Value.ToString)
        End If

        If _MetaData.CustomPropertyCollection("InputList").Value.ToString.Length > 0 Then
            ListsComboBox.Properties.Items.Add(_MetaData.CustomPropertyCollection("InputList").Value)
            ListsComboBox.SelectedIndex = 0
            _lastListSelected = True
            isValidFilter = True
            StepsListbox.Enabled = True
        End If

        If _MetaData.CustomPropertyCollection("InputView").Value.ToString.Length > 0 Then
            ViewsComboBox.Properties.Items.Add(_MetaData.CustomPropertyCollection("InputView").Value)
            ViewsComboBox.SelectedIndex = 0
        End If

        'Get output columns and their include in results properties
        LoadOutputRows(False)

        IncludeSubfoldersCheckbox.Checked = Convert.ToBoolean(_MetaData.CustomPropertyCollection("IsRecursive").Value)
        IncludeHiddenColumnsCheckbox.Checked = Convert.ToBoolean(_MetaData.CustomPropertyCollection(Constants.IncludeHidden).Value)
        RemoveIdsFromResultsCheckbox.Checked = Convert.ToBoolean(_MetaData.CustomPropertyCollection("RemoveIDsFromResults").Value)

        DownloadAttachmentsCheckbox.Checked = Convert.ToBoolean(_MetaData.CustomPropertyCollection("Download Attachments").Value)
        UseAdvancedCamlEditor.Checked = Convert.ToBoolean(_MetaData.CustomPropertyCollection("Use Advanced Query").Value)
        DownloadsDirectoryTextbox.Text = _MetaData.CustomPropertyCollection("Download Attachments Directory").Value.ToString

        FilterControl1.Enabled = isValidFilter

        ' Both CAML editors get the same XML syntax definition. The stored text is loaded as it
        ' is, without variable substitution.
        ControlsHelper.LoadSyntaxBox(_MetaData.CustomPropertyCollection("InputQuery").Value.ToString,
                                     CamlSyntaxEditor, "ZENMEFEN.TaskFactory.XML.syn", True, True)

        ControlsHelper.LoadSyntaxBox(_MetaData.CustomPropertyCollection("Extra Query Options").Value.ToString,
                                        QueryOptionsCamlSyntaxEditor, "ZENMEFEN.TaskFactory.XML.syn", True, True)

        ' Runs after LoadOutputRows because FilterData queries outputRows and fails if it is
        ' Nothing.
        If isValidFilter Then
            FilterData(False)
        End If
    End Sub

    ''' <summary>
    ''' Reconciles output 0's columns with the grid. A checked row with no linked output column gets
    ''' a new one copied from its external column. An unchecked row whose external column is linked
    ''' has that output column removed. Errors are shown only as information and are not rethrown,
    ''' so the save that calls this still closes the dialog.
    ''' </summary>
    Private Sub UpdateOutput()
        Dim ColumnMapping As Dictionary(Of String, Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100)
        Dim outputColumns As List(Of Integer)

        Try
            'Build a dictionary list of the source columns with their ID as the key
            ColumnMapping = New Dictionary(Of String, IDTSExternalMetadataColumn100)()
            ' Keyed by identification string. A duplicate key makes Add throw, which ends the
            ' whole sync through the Catch.
            For Each columnInfo As IDTSExternalMetadataColumn100 In Me._MetaData.OutputCollection(0).ExternalMetadataColumnCollection
                ColumnMapping.Add(columnInfo.IdentificationString, columnInfo)
            Next

            'get list of columns ids that exist in the output currently
            outputColumns = New List(Of Integer)()
            For Each existingColumn As IDTSOutputColumn100 In Me._MetaData.OutputCollection(0).OutputColumnCollection
                ' Output columns with ID 0 are not tied to an external column. They never enter
                ' this set and are never removed here.
                If existingColumn.ExternalMetadataColumnID > 0 Then
                    outputColumns.Add(existingColumn.ExternalMetadataColumnID)
                End If
            Next

            For Each row As OutputRow In outputRows
                Dim singleOutputRow As OutputRow = row
                ' When no key matches, FirstOrDefault returns the default pair, whose Value is
                ' Nothing, so the row is skipped in both branches.
                Dim sourceColumnMetadataExists = ColumnMapping.Where(Function(c As KeyValuePair(Of String, IDTSExternalMetadataColumn100)) c.Key = singleOutputRow.IdentificationString)
                Dim sourceColumnMetadata = sourceColumnMetadataExists.Select(Function(c) c).FirstOrDefault()
                Dim _df As IDTSExternalMetadataColumn100 = sourceColumnMetadata.Value


                'if the user selected to include this column build the output
                If row.IncludeInOutput() = True Then
                    If Not _df Is Nothing Then
                        If Not outputColumns.Contains(_df.ID) Then
                            Dim oo As IDTSOutputColumn100 = _MetaData.OutputCollection(0).OutputColumnCollection.[New]()
                            oo.Name = _df.Name
                            oo.Description = _df.Description
                            ' Copies type, length, precision, scale and code page so the output
                            ' column matches its external column exactly.
                            oo.SetDataTypeProperties(_df.DataType, _df.Length, _df.Precision, _df.Scale, _df.CodePage)
                            oo.ExternalMetadataColumnID = _df.ID
                            oo.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
                            oo.TruncationRowDisposition = DTSRowDisposition.RD_FailComponent
                            oo.ErrorOrTruncationOperation = "SharepointSource"
                        End If
                    End If
                Else 'user does not want this column to be in the output. If present, remove
                    If Not _df Is Nothing Then
                        If outputColumns.Contains(_df.ID) Then
                            'output column is not selected but exists as an output column
                            Dim col As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100 = (From columns As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100 In _MetaData.OutputCollection(0).OutputColumnCollection
                                                                                                       Where columns.ExternalMetadataColumnID = _df.ID).FirstOrDefault()
                            If Not col Is Nothing Then
                                _MetaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(col.ID)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK,
                                                                            MessageBoxIcon.Information, Nothing)
        End Try

    End Sub
    ''' <summary>
    ''' Does nothing when there are no criteria; otherwise it clears them and redraws the editor.
    ''' </summary>
    Private Sub ClearFilter()
        If Not FilterControl1.FilterCriteria Is Nothing Then
            FilterControl1.FilterCriteria = Nothing
            FilterControl1.Refresh()
        End If
    End Sub

#End Region

#Region "List Combobox"

    ''' <summary>
    ''' SetProperties runs first so the component reinitializes against the current list, view and
    ''' hidden-column choice. SetProperties needs a selected list, otherwise the exception is shown
    ''' as a message. Connections are released in the inner Finally even if reinitializing fails.
    ''' After that the rows are rebuilt from the new external columns and the filter columns from
    ''' the new rows.
    ''' </summary>
    Private Sub RefreshColumnList()
        Try
            BaseForm.ShowLoading("", "Refreshing Columns...")
            SetProperties()
            ' call the Sharepoint source component to let it refresh its output to match the external data
            Me.componentUI.AcquireConnections(Nothing)
            Try
                Me.componentUI.ReinitializeMetaData()
            Finally
                Me.componentUI.ReleaseConnections()
            End Try
            StepsListbox.Enabled = True
            LoadOutputRows(True)
            FilterData(True)
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK,
                                                                            MessageBoxIcon.Information, Nothing)
        Finally
            BaseForm.HideLoading()
        End Try
    End Sub

    ''' <summary>
    ''' Clears the view before refreshing, so SetProperties writes an empty InputView and the
    ''' columns come from the whole list. The new list's views are loaded only after the columns.
    ''' </summary>
    Private Sub ListsComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListsComboBox.SelectedIndexChanged
        Try
            If loading = True Then
                Exit Sub
            End If
            ViewsComboBox.SelectedItem = Nothing
            RefreshColumnList()
            LoadListViews()
        Catch ex As Exception
            MessageHandler.ShowErrorMessageSimple(ex.Message, False, "Error", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds only when asked to or on first use; otherwise the grid keeps the user's unsaved
    ''' check marks. A row is checked when some output column links to its external column. For
    ''' example, with external IDs 10, 11 and 12 and one output column linked to 11, only the row
    ''' for 11 is checked.
    ''' </summary>
    Private Sub LoadOutputRows(Optional ByVal refresh As Boolean = False)
        Dim includedColumns As List(Of Integer) = Nothing
        If (refresh = True OrElse outputRows Is Nothing) Then
            outputRows = New List(Of OutputRow)()
            'Get list of output columns, if any, that already exist.
            includedColumns = New List(Of Integer)()
            For Each existingColumn As IDTSOutputColumn100 In Me._MetaData.OutputCollection(0).OutputColumnCollection
                If existingColumn.ExternalMetadataColumnID > 0 Then
                    includedColumns.Add(existingColumn.ExternalMetadataColumnID)
                End If
            Next

            For Each externalColumn As IDTSExternalMetadataColumn100 In Me._MetaData.OutputCollection(0).ExternalMetadataColumnCollection
                Dim row As New OutputRow
                row.Name = externalColumn.Name
                row.IdentificationString = externalColumn.IdentificationString
                row.DataType = externalColumn.DataType
                row.IncludeInOutput = includedColumns.Contains(externalColumn.ID)
                row.Description = externalColumn.Description
                outputRows.Add(row)
            Next
            ' Binding a new list drops any check marks the user had made in the previous rows.
            GridControl1.DataSource = outputRows
        End If
    End Sub
#End Region

#Region "Listbox Change"

    ''' <summary>
    ''' A SelectedIndex of -1 also casts to a value that is not clickedColumns, so it shows the
    ''' filter page.
    ''' </summary>
    Private Sub StepsListbox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StepsListbox.SelectedIndexChanged
        SetListboxEvent(CType(StepsListbox.SelectedIndex, ListboxItemClicked))
    End Sub
    Private Sub SetListboxEvent(ByVal clickedItem As ListboxItemClicked)
        If clickedItem = ListboxItemClicked.clickedColumns Then
            ColumnsPanel.Visible = True
            FilterPanel.Visible = False
            AdvancedCamlPanelControl.Visible = False
        Else
            ' Rebuilds the filter columns on every visit so they follow the current column check
            ' marks, then shows the advanced CAML panel only when that option is checked.
            FilterData(True)
            FilterPanel.Visible = True
            ColumnsPanel.Visible = False
            AdvancedCamlPanelControl.Visible = UseAdvancedCamlEditor.Checked
        End If

    End Sub


#End Region

#Region "OK Button"
    ''' <summary>
    ''' Checks the connection, then the list, then the filter text through ValidateFilter, then the
    ''' attachment settings. Each failure shows a message and leaves the dialog open. Only after all
    ''' of them pass does it write the properties, store the chosen connection manager and sync the
    ''' output columns.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Try

            If ConnectionComboBox.SelectedItem.ToString = SelectConnectionManager Then
                MessageHandler.ShowMessage("Please select a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If
            If ListsComboBox.SelectedItem Is Nothing Then
                Dim result As DialogResult = MessageHandler.ShowMessage("Please select a list", "Information",
                                                                        MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If Not FilterControl1.FilterCriteria Is Nothing Then
                Dim validation As String = ValidateFilter(FilterControl1.FilterCriteria)
                If Not String.IsNullOrEmpty(validation) Then
                    MessageHandler.ShowMessage(validation, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                End If
            End If

            'Downloading attachments requires a directory and the ID column in the output
            If DownloadAttachmentsCheckbox.Checked = True Then
                If String.IsNullOrEmpty(DownloadsDirectoryTextbox.Text.Trim()) Then
                    MessageHandler.ShowMessage("Please choose a directory to download attachments to.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                End If
                ' Looks for a row named exactly "ID" (by Name, not Description) that is checked
                ' for output.
                If (From d As OutputRow In outputRows Where d.Name = "ID" AndAlso d.IncludeInOutput).FirstOrDefault Is Nothing Then
                    MessageHandler.ShowMessage("The option of 'Download Attachments' is selected which requires the 'ID' column to be included in the output.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                End If
            End If

            SetProperties()

            ' The collection is indexed by the combo's display text, so the entry must be a real
            ' connection manager name.
            SaveConnectionManager(_Connections(ConnectionComboBox.SelectedItem.ToString), "SharePointTF", _MetaData)

            UpdateOutput()

            Me.DialogResult = DialogResult.OK

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try


    End Sub
    ''' <summary>
    ''' Writes the controls into the component's custom properties. It needs a selected list,
    ''' because ToString is called on it. RefreshColumnList also calls it before reinitializing the
    ''' metadata.
    ''' </summary>
    Private Sub SetProperties()
        ' update component properties with the values
        ' saved by the UI
        Me._MetaData.CustomPropertyCollection("InputList").Value = ListsComboBox.SelectedItem.ToString
        If Not ViewsComboBox.SelectedItem Is Nothing Then
            Me._MetaData.CustomPropertyCollection("InputView").Value = ViewsComboBox.SelectedItem.ToString
            Try
                ' The view ID is looked up only when online. GetSharePointConnectionManager throws
                ' in offline mode, and the empty Catch absorbs that and any lookup failure,
                ' leaving InputViewID unchanged.
                If IsPackageInOfflineMode(Me.GetSharePointConnectionManager()) = False Then
                    Me._MetaData.CustomPropertyCollection("InputViewID").Value = Me.GetViewIDByName(ViewsComboBox.SelectedItem.ToString)
                End If
            Catch

            End Try

        Else
            ' Only InputView is cleared here; InputViewID keeps whatever value it last had.
            Me._MetaData.CustomPropertyCollection("InputView").Value = String.Empty
        End If

        'Build filter criteria
        If Not FilterControl1.FilterCriteria Is Nothing Then
            ' Stored as text so LoadOptions can parse it back into the filter editor.
            Me._MetaData.CustomPropertyCollection("FilterCriteria").Value = FilterControl1.FilterCriteria.ToString
        Else
            Me._MetaData.CustomPropertyCollection("FilterCriteria").Value = String.Empty
        End If

        'set is recursive check property
        Me._MetaData.CustomPropertyCollection("IsRecursive").Value = IncludeSubfoldersCheckbox.Checked

        'set include hidden columns property
        Me._MetaData.CustomPropertyCollection(Constants.IncludeHidden).Value = IncludeHiddenColumnsCheckbox.Checked

        'Set remove ids property
        Me._MetaData.CustomPropertyCollection("RemoveIDsFromResults").Value = RemoveIdsFromResultsCheckbox.Checked

        'Keep the resulting query just in case it can be viewed at executable time. 
        Dim xmlFilter As String = "<Query/>"
        ' In simple mode a non-empty clause W becomes <Query><Where>W</Where></Query>, and an
        ' empty one keeps <Query/>. In advanced mode the editor text is stored raw, with variables
        ' still unreplaced.
        If UseAdvancedCamlEditor.Checked = False Then
            Dim whereClause As String = CreateSharepointSourceWhere(FilterControl1.FilterCriteria)
            If whereClause.Length > 0 Then
                xmlFilter = String.Format("<Query><Where>{0}</Where></Query>", whereClause)

            End If
        Else
            xmlFilter = CamlSyntaxEditor.Document.Text
        End If

        Me._MetaData.CustomPropertyCollection("InputQuery").Value = xmlFilter
        _MetaData.CustomPropertyCollection("Use Advanced Query").Value = UseAdvancedCamlEditor.Checked
        _MetaData.CustomPropertyCollection("Extra Query Options").Value = QueryOptionsCamlSyntaxEditor.Document.Text

        'Set download attachments property/setting to default directory
        Me._MetaData.CustomPropertyCollection("Download Attachments").Value = DownloadAttachmentsCheckbox.Checked
        ' The directory is written only while downloads are on, so unchecking keeps the last
        ' stored directory.
        If DownloadAttachmentsCheckbox.Checked = True Then
            _MetaData.CustomPropertyCollection("Download Attachments Directory").Value = DownloadsDirectoryTextbox.Text
        End If
    End Sub
#End Region

#Region "Lists Combobox"
    ''' <summary>
    ''' Loads the real lists from the server only while the combo has at most one item, such as the
    ''' preloaded saved list, or after a preload. Later clicks just use the normal dropdown. A
    ''' missing manager stops here with a prompt, and offline mode surfaces as the caught exception.
    ''' </summary>
    Private Sub ListsComboBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListsComboBox.Click
        Try
            If loading = False Then
                If Me.GetSharePointConnectionManager Is Nothing Then
                    Dim result As DialogResult = MessageHandler.ShowMessage("Please choose a connection", "Information",
                                                                            MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                End If

                If ListsComboBox.Properties.Items.Count <= 1 OrElse _lastListSelected = True Then
                    _lastListSelected = False
                    'Load the lists on the sharepoint server
                    LoadLists()

                    If Not [String].IsNullOrEmpty(_MetaData.CustomPropertyCollection("InputList").Value.ToString()) Then
                        ' Reselects the saved list among the freshly loaded names before opening
                        ' the popup.
                        ListsComboBox.SelectedItem = _MetaData.CustomPropertyCollection("InputList").Value.ToString()
                    End If
                    ListsComboBox.ShowPopup()
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information",
                                                                    MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the component's SharePoint connection manager, or Nothing when none is assigned. It
    ''' throws when the package is offline, which is why callers wrap it in Try and show the
    ''' message.
    ''' </summary>
    Private Function GetSharePointConnectionManager() As ConnectionManager
        Dim connMgr As ConnectionManager = Me.GetConnectionManagerFromRuntimeConnection("SharePointTF", _MetaData)
        If Not connMgr Is Nothing Then
            If IsPackageInOfflineMode(connMgr) = True Then
                Throw New Exception("Package is in offline mode. Cannot create a connection to the sharepoint server.")
            End If
        End If
        Return connMgr
    End Function

    ''' <summary>
    ''' Creates the connection once and then reuses it until the connection combo resets
    ''' spConnection. It throws when no manager is assigned, or in offline mode through
    ''' GetSharePointConnectionManager. The Boolean result of Connect is not checked.
    ''' </summary>
    Private Function GetsharepointconnectionCreated() As SharePointConnection
        If spConnection Is Nothing Then
            If GetSharePointConnectionManager() Is Nothing Then
                Throw New Exception("Please select a connection manager")
            End If
            spConnection = CType(DirectCast(GetSharePointConnectionManager.InnerObject, SharepointConnectionManager.SharepointConnectionManager).AcquireConnection(Nothing), SharePointConnection)
            Dim dummy As Boolean = spConnection.Connect()
        End If
        Return spConnection
    End Function

    'Get all the lists present on the sharepoint server
    Private Sub LoadLists()
        ' Clearing the items first keeps repeated loads from adding duplicate names. Any failure
        ' is shown as a message, and the loading overlay is always hidden.
        BaseForm.ShowLoading(String.Empty, "Loading Sharepoint Lists...")
        Try
            FilterControl1.Enabled = True
            ListsComboBox.Properties.Items.Clear()
            Dim lists As List(Of String) = Me.GetsharepointconnectionCreated.GetLists()
            For Each listName As String In lists
                ListsComboBox.Properties.Items.Add(listName)
            Next
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("Could not load lists: " + ex.Message, "Error", Nothing, False)
        Finally
            BaseForm.HideLoading()
        End Try
    End Sub

#End Region

#Region "Views Combobox"
    ''' <summary>
    ''' Runs only when a list is selected. It replaces both the view items and getViewsDictionary,
    ''' so GetViewIDByName resolves names against the current list. The selection is reset to none,
    ''' so the user has to choose a view again.
    ''' </summary>
    Private Sub LoadListViews()
        If Not ListsComboBox.SelectedIndex < 0 Then
            ViewsComboBox.Properties.Items.Clear()
            getViewsDictionary = GetsharepointconnectionCreated.GetListViews(ListsComboBox.SelectedItem.ToString)
            For Each view As KeyValuePair(Of String, String) In getViewsDictionary
                If Not view.Value.Trim() = String.Empty Then ' if the view is not the default
                    ViewsComboBox.Properties.Items.Add(view.Value)
                End If
            Next

            'Clear the selected value
            ViewsComboBox.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Refreshes columns only when a view is actually chosen; clearing the selection to none
    ''' triggers nothing.
    ''' </summary>
    Private Sub ViewsComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewsComboBox.SelectedIndexChanged
        If loading = False Then
            Try
                If Not ViewsComboBox.SelectedItem Is Nothing Then
                    RefreshColumnList()
                End If
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information",
                                           MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Three guards run in order: a connection manager, no offline exception, and a selected list.
    ''' Views are fetched only while the combo holds at most one item, then the saved view is
    ''' reselected and the popup opened. The Finally hides the overlay even if loading the views
    ''' failed.
    ''' </summary>
    Private Sub ViewsComboBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewsComboBox.Click
        Try
            If Me.GetSharePointConnectionManager Is Nothing Then
                Dim result As DialogResult = MessageHandler.ShowMessage("Please choose a connection", "Information",
                                                                        MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information",
                                                                    MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End Try

        If ListsComboBox.SelectedItem Is Nothing Then
            MessageHandler.ShowMessage("Please select a list", "Information",
                                       MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End If

        Try
            If ViewsComboBox.Properties.Items.Count <= 1 Then
                BaseForm.ShowLoading("Loading Sharepoint Views...", "")
                LoadListViews()
                BaseForm.HideLoading()
            End If
            If Not [String].IsNullOrEmpty(_MetaData.CustomPropertyCollection("InputView").Value.ToString()) Then
                ViewsComboBox.SelectedItem = _MetaData.CustomPropertyCollection("InputView").Value.ToString()
            End If

            ViewsComboBox.ShowPopup()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        Finally
            BaseForm.HideLoading()
        End Try
    End Sub


#End Region

#Region "Filter"


    Private Sub FilterControl1_FilterChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.FilterChangedEventArgs) Handles FilterControl1.FilterChanged

    End Sub

    ''' <summary>
    ''' Runs before the list value changes. With filters present the user is asked first. No sets
    ''' Cancel, keeping both the old list and the filter. Yes clears the filter before the change
    ''' goes ahead. No prompt appears while the form is loading.
    ''' </summary>
    Private Sub ListsComboBox_EditValueChanging(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ChangingEventArgs) Handles ListsComboBox.EditValueChanging
        If loading = False Then
            If Not FilterControl1.FilterCriteria Is Nothing Then
                Dim result As DialogResult = MessageHandler.ShowMessage("Changing the list will remove filters. Do you want to continue?", "Are you sure?",
                                            MessageBoxButtons.YesNo, MessageBoxIcon.Information, Nothing)
                If result = Windows.Forms.DialogResult.No Then
                    e.Cancel = True
                    Exit Sub
                End If
                ClearFilter()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Offers in the filter editor only the external columns whose grid row is checked. Date and
    ''' time types get a date editor typed DateTime, and integer types get a spin editor typed
    ''' Int32. Every other type is a String, edited with a combo box when the column has a Choices
    ''' property, otherwise with a text box. Needs outputRows to be populated.
    ''' </summary>
    Private Sub FilterData(Optional ByVal loadAll As Boolean = True)
        Dim filterControlValue As String = String.Empty
        Dim outputColB As New DevExpress.XtraEditors.Filtering.FilterColumnCollection()
        FilterControl1.FilterColumns.Clear()

        ' Captured before the column collection is replaced and assigned back afterwards, so the
        ' user's criteria survive the rebuild.
        Dim prevFilter As DevExpress.Data.Filtering.CriteriaOperator = FilterControl1.FilterCriteria

        For Each outputColInfo As IDTSExternalMetadataColumn100 In Me._MetaData.OutputCollection(0).ExternalMetadataColumnCollection

            'Get list of qualified output columns
            Dim singleOutputColInfo = outputColInfo
            Dim _df As OutputRow = (From A As OutputRow In outputRows
                                    Where (A.IncludeInOutput) AndAlso (A.IdentificationString = singleOutputColInfo.IdentificationString)).FirstOrDefault()
            If Not _df Is Nothing Then
                ' only add the columns that are mapped
                If (_df.IncludeInOutput) Then
                Dim outputType As Type
                Dim colRepositoryItem As DevExpress.XtraEditors.Repository.RepositoryItem
                Select Case outputColInfo.DataType
                    Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE,
                        Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE
                        colRepositoryItem = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
                        outputType = GetType(DateTime)
                    Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I1, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I2, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8
                        colRepositoryItem = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
                        outputType = GetType(Int32)
                    Case Else
                        ' Wrapping in Root turns a Choices value with several sibling elements
                        ' into one well-formed document. Malformed XML makes LoadXml throw out of
                        ' this method.
                        Dim choices As String = CStr(SharedMethods.GetCustomPropertyValueInCollection(outputColInfo.CustomPropertyCollection, "Choices", ""))
                        If Not String.IsNullOrEmpty(choices) Then
                            Dim _ri As New DevExpress.XtraEditors.Repository.RepositoryItemComboBox
                            LoadComboFromXml(_ri, "<Root>" + choices + "</Root>")
                            colRepositoryItem = _ri
                        Else
                            colRepositoryItem = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
                        End If
                        outputType = GetType(String)
                End Select
                ' The column's Name serves as both field name and caption, so criteria refer to
                ' columns by Name.
                Dim outputField As DevExpress.XtraEditors.Filtering.UnboundFilterColumn = New DevExpress.XtraEditors.Filtering.UnboundFilterColumn(outputColInfo.Name, outputColInfo.Name, outputType, colRepositoryItem, DevExpress.Data.Filtering.Helpers.FilterColumnClauseClass.[String])
                outputColB.Add(outputField)
                End If
            End If

        Next
        outputColB.Sort()

        'Set the column collection for the filter
        FilterControl1.SetFilterColumnsCollection(outputColB)
        FilterControl1.RefreshNodes()
        FilterControl1.Refresh()
        FilterControl1.Update()

        If Not prevFilter Is Nothing Then
            FilterControl1.FilterCriteria = prevFilter
        End If


    End Sub

    ''' <summary>
    ''' Adds the inner text of each CHOICE element found under a CHOICES element, anywhere in the
    ''' document, within the namespace bound to the ls prefix. Elements outside that namespace are
    ''' not matched. For example, CHOICES holding CHOICE elements Red and Blue yields the two items
    ''' Red and Blue.
    ''' </summary>
    Private Sub LoadComboFromXml(ByVal _ri As DevExpress.XtraEditors.Repository.RepositoryItemComboBox, ByVal s As String)
        Dim doc As New XmlDocument()
        doc.LoadXml(s)
        Dim nsMgr As New XmlNamespaceManager(doc.NameTable)
        nsMgr.AddNamespace("ls", "http://schemas.microsoft.com/sharepoint/soap/")
        Dim nodes As XmlNodeList = doc.SelectNodes("//ls:CHOICES/ls:CHOICE", nsMgr)
        For Each node As XmlNode In nodes
            _ri.Items.Add(node.InnerText)
        Next
    End Sub

    ''' <summary>
    ''' Looks the column up by the given string. Any lookup failure returns the input string itself
    ''' as the description.
    ''' </summary>
    Private Function GetFieldDescriptionFromIdentifactionString(ByVal identifactionString As String) As String
        Try
            Return _MetaData.OutputCollection(0).ExternalMetadataColumnCollection.Item(identifactionString).Description
        Catch
        End Try
        Return identifactionString
    End Function
    ''' <summary>
    ''' Reads the column's FieldType custom property, defaulting to "Text". A failed lookup also
    ''' yields "Text".
    ''' </summary>
    Private Function GetFieldTypeFromIdentifactionString(ByVal identifactionString As String) As String
        Try
            Return CStr(SharedMethods.GetCustomPropertyValueInCollection(_MetaData.OutputCollection(0).ExternalMetadataColumnCollection.Item(identifactionString).CustomPropertyCollection, "FieldType", "Text"))
        Catch
        End Try
        Return "Text"
    End Function


#Region "Filter Validation"
    ''' <summary>
    ''' Returns one line per problem found, or an empty string when the clause is valid. The field
    ''' type comes from the clause's property name. Text clauses other than Equal need a value that
    ''' is non-empty once percent signs are removed, so Like with "%%" fails. Integer clauses must
    ''' parse. Date clauses reject Like and must parse, so they can return two lines.
    ''' </summary>
    Private Function ValidateFilterCriteria(ByVal clause As DevExpress.Data.Filtering.OperandProperty,
                            ByVal value As DevExpress.Data.Filtering.OperandValue,
                            ByVal operatorType As DevExpress.Data.Filtering.BinaryOperatorType) As String
        Dim returnValue As String = ""

        'Get the field type for this clause
        'This way additional filter validation can be done
        Dim fieldType As String = GetFieldTypeFromIdentifactionString(clause.PropertyName)
        Select Case fieldType
            Case "Text"
                If operatorType <> DevExpress.Data.Filtering.BinaryOperatorType.Equal Then
                    If value.Value Is Nothing OrElse String.IsNullOrEmpty(RemovePercentagesFromLikeClause(value.Value.ToString())) Then
                        returnValue = returnValue + [String].Format("Filter for column '{0}' is missing criteria", clause.PropertyName) + Environment.NewLine
                    End If
                End If
            Case "Integer"
                Dim i As Integer
                If value.Value Is Nothing OrElse Not Integer.TryParse(value.Value.ToString(), i) Then
                    returnValue = returnValue + [String].Format("Filter for column '{0}' is not valid. Expecting an integer value.", clause.PropertyName) + Environment.NewLine
                End If
            Case "Date", "DateTime"
                If operatorType = DevExpress.Data.Filtering.BinaryOperatorType.[Like] Then
                    returnValue = returnValue + [String].Format("Filter for column '{0}' is not valid. Cannot use 'Begins With' or 'Contains'.", clause.PropertyName) + Environment.NewLine
                End If

                Dim d As Date
                If value.Value Is Nothing OrElse Not Date.TryParse(value.Value.ToString(), d) Then
                    returnValue = returnValue + [String].Format("Filter for column '{0}' is not valid. Expecting a date value.", clause.PropertyName) + Environment.NewLine
                End If
            Case Else
                If value.Value Is Nothing OrElse String.IsNullOrEmpty(RemovePercentagesFromLikeClause(value.Value.ToString())) Then
                    returnValue = returnValue + [String].Format("Filter for column '{0}' is missing criteria", clause.PropertyName) + Environment.NewLine
                End If
        End Select

        Return returnValue
    End Function
    ''' <summary>
    ''' Only a type of DATETIME, in any letter case, is reformatted through Convert.ToDateTime with
    ''' the fixed pattern; every other value is returned unchanged.
    ''' </summary>
    Private Function getValue(ByVal value As String, ByVal dataType As String) As String
        Select Case dataType.ToUpper()
            Case "DATETIME"
                Return Convert.ToDateTime(value).ToString("yyyy-MM-ddTHH:mm:ssZ")
            Case Else
        End Select
        Return value
    End Function
    ''' <summary>
    ''' Strips every percent sign, so a Like value made only of wildcards counts as empty.
    ''' </summary>
    Private Function RemovePercentagesFromLikeClause(ByVal value As String) As String
        Return value.Replace("%", "")
    End Function

    ''' <summary>
    ''' Maps filter operators to CAML operator names. For Like, a value that does not start with a
    ''' percent sign but contains one later gives BeginsWith, for example "abc%". A value wrapped in
    ''' percent signs, such as "%abc%", gives Contains. Anything else, including "%abc", falls
    ''' through to the final return.
    ''' </summary>
    Private Function CreateSharepointSourceOperator(ByVal operatorType As DevExpress.Data.Filtering.BinaryOperatorType, ByVal value As String) As String
        Select Case operatorType
            Case DevExpress.Data.Filtering.BinaryOperatorType.[Like]
                Dim BeginsWith As New Regex("^(?!%)(.*)%")
                Dim Contains As New Regex("^%(.*)%$")
                If (BeginsWith.IsMatch(value)) Then
                    Return "BeginsWith"
                End If
                If (Contains.IsMatch(value)) Then
                    Return "Contains"
                End If
            Case DevExpress.Data.Filtering.BinaryOperatorType.Equal
                Return "Eq"
            Case DevExpress.Data.Filtering.BinaryOperatorType.Greater
                Return "Gt"
            Case DevExpress.Data.Filtering.BinaryOperatorType.GreaterOrEqual
                Return "Geq"
            Case DevExpress.Data.Filtering.BinaryOperatorType.Less
                Return "Lt"
            Case DevExpress.Data.Filtering.BinaryOperatorType.LessOrEqual
                Return "Leq"
            Case DevExpress.Data.Filtering.BinaryOperatorType.NotEqual
                Return "Neq"
            Case Else
        End Select
        Return "eq"
    End Function

    ''' <summary>
    ''' Uses the cached views, fetching them only when none are cached, and returns the ID of the
    ''' first view whose name matches exactly. An unknown name returns an empty string.
    ''' </summary>
    Private Function GetViewIDByName(ByVal viewName As String) As String
        If getViewsDictionary Is Nothing Then
            getViewsDictionary = Me.GetsharepointconnectionCreated.GetListViews(ListsComboBox.SelectedItem.ToString)
        End If

        For Each view As KeyValuePair(Of String, String) In getViewsDictionary
            If view.Value = viewName Then
                Return view.Key
            End If
        Next
        Return String.Empty
    End Function

#End Region


#End Region

#Region "Preview Data Button"


    ' retrieve the list data from the server and show the preview form
    Private Sub PreviewDataButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewDataButton.Click
        ' A missing manager and the offline exception both stop the preview with a message before
        ' anything is sent to the server.
        Try
            If Me.GetSharePointConnectionManager Is Nothing Then
                Dim result As DialogResult = MessageHandler.ShowMessage("Please choose a connection", "Information",
                                                                       MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If
        Catch ex As Exception
            Dim result As DialogResult = MessageHandler.ShowMessage(ex.Message, "Information",
                                                                    MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End Try

        If ListsComboBox.SelectedItem Is Nothing Then
            MessageHandler.ShowMessage("Select a list before previewing data", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End If
        Try

            ' convert the xml to a data set so we can
            ' easily load the values into the grid
            ' That step also validates the xml, an exception is thrown
            ' if the xml is not valid
            Dim sFilter As String = "<Query/>"

            ' The filter editor's criteria are validated even when the advanced CAML editor
            ' supplies the query.
            Dim validation As String = ValidateFilter(FilterControl1.FilterCriteria)
            If Not String.IsNullOrEmpty(validation) Then
                MessageHandler.ShowMessage(validation, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            If UseAdvancedCamlEditor.Checked Then
                ' Variables are replaced only for the preview; SetProperties stores the advanced
                ' text unreplaced.
                sFilter = SharedMethods.ReplaceVariablesInSql(CamlSyntaxEditor.Document.Text, _Variables, False)
            Else
                Dim whereClause As String = CreateSharepointSourceWhere(FilterControl1.FilterCriteria)
                If whereClause.Length > 0 Then
                    sFilter = String.Format("<Query><Where>{0}</Where></Query>", whereClause)
                End If
            End If

            Dim viewId As String = String.Empty
            If Not ViewsComboBox.SelectedItem Is Nothing Then
                viewId = Me.GetViewIDByName(ViewsComboBox.SelectedItem.ToString)
            End If

            Dim viewFields As XmlElement = CreateViewFields()
            ' Asks for at most 10 rows, restricted to the checked fields and using the same query
            ' options the component will use.
            Dim listData As XmlNode = Me.GetsharepointconnectionCreated.GetListData(ListsComboBox.SelectedItem.ToString, viewId,
                                                                 CreateQueryXmlElement(sFilter),
                                                                 viewFields, "10", CreateQueryOptionsElement(IncludeSubfoldersCheckbox.Checked, IncludeHiddenColumnsCheckbox.Checked), String.Empty)

            Dim mgr As New XmlNamespaceManager(listData.OwnerDocument.NameTable)
            mgr.AddNamespace("rs", "urn:schemas-microsoft-com:rowset")

            ' If the response has no rs:data element, DirectCast gives Nothing, and reading
            ' OuterXml throws into the error message below.
            Dim data As XmlElement = DirectCast(listData.SelectSingleNode("rs:data", mgr), XmlElement)
            Dim ds As New DataSet()

            'Convert encoded characters such as '_x0030_' back to '0'
            Dim dsvalues As String = ReplaceHexWithChar(data.OuterXml)

            Dim stringReader As IO.StringReader
            ' Removes lookup prefixes such as "3;#" or "float;#" across the whole XML, so "3;#Red"
            ' becomes "Red".
            If RemoveIdsFromResultsCheckbox.Checked = True Then
                Dim rgx As New Regex("[0-9]+;#|[a-zA-Z]+;#")
                stringReader = New IO.StringReader(rgx.Replace(dsvalues, ""))
            Else
                stringReader = New IO.StringReader(dsvalues)
            End If

            ' The row elements end up as the second inferred table. When only one table is
            ' inferred, no rows came back.
            ds.ReadXml(stringReader, XmlReadMode.Auto)
            stringReader.Close()

            If ds.Tables.Count > 1 Then

                For Each col As DataColumn In ds.Tables(1).Columns
                    Dim checkName As DataColumn = col
                    ' Drops the "ows_" prefix only when the shortened name is not already a
                    ' column, because a duplicate column name would throw. The rename also changes
                    ' checkName, since it is the same column, so the shortened name is then
                    ' matched against row Descriptions and replaced with the row's Name.
                    If Not ds.Tables(1).Columns.Contains(col.ColumnName.Replace("ows_", "")) Then
                        col.ColumnName = col.ColumnName.Replace("ows_", "")
                    End If
                    Dim fdf As OutputRow = (From c As OutputRow In outputRows
                                           Where c.Description = checkName.ColumnName).FirstOrDefault()
                    If Not fdf Is Nothing Then
                        col.ColumnName = fdf.Name
                    End If
                Next

                For Each node As XmlNode In viewFields.ChildNodes
                    ' CreateViewFields gives each FieldRef a single Name attribute holding the
                    ' row's Description. That value is mapped back to the row's Name so it matches
                    ' the renamed preview columns.
                    Dim nodeName As String = node.Attributes(0).Value

                    Dim v As OutputRow = (From c As OutputRow In outputRows
                                           Where c.Description = nodeName).FirstOrDefault()
                    If Not v Is Nothing Then
                        nodeName = v.Name
                    End If

                    'Add any columns to the preview grid if needed.
                    'IF
                    '  column is not present in the data set retrieved but selected in the grid
                    'THEN
                    '  add that column. This case can happen if a new column is added to the view of the list and the same column is in the grid
                    If ds.Tables(1).Columns(nodeName) Is Nothing Then
                        ds.Tables(1).Columns.Add(nodeName)
                    End If
                Next

                ' Shows the row table in a modal preview; the dialog result is not used.
                Dim previewer As New SharepointPreviewRows(ds.Tables(1))
                Dim result As DialogResult = previewer.ShowDialog()
            Else
                MessageHandler.ShowMessage("No results returned", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessageSimple(ex.Message, False, "Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Turns XML name escapes back into characters. The code is read as hexadecimal. For example
    ''' "_x0030_" is 0x30, which becomes '0', and "_x004A_" becomes 'J'. Codes that decode to
    ''' something other than a letter or digit are left encoded, so "_x0020_" (a space) stays as is.
    ''' </summary>
    Private Function ReplaceHexWithChar(ByVal s As String) As String
        ' Each matched code is replaced everywhere it occurs through String.Replace, and hex
        ' digits match in either case. A code above FFFF makes Convert.ToChar throw, which the
        ' preview shows as its error message.
        Dim pattern As String = "_x([0-9A-F]+)_"
        Dim regEx As New Regex(pattern, RegexOptions.IgnoreCase)
        Dim matches As MatchCollection = regEx.Matches(s)
        If matches.Count = 0 Then
            Return s
        Else
            For Each m As Match In matches
                Dim uni As Char = Convert.ToChar([Int32].Parse(m.Groups(1).Captures(0).Value, Globalization.NumberStyles.HexNumber))
                If Char.IsLetterOrDigit(uni) Then
                    s = s.Replace(m.Value, uni.ToString)
                End If
            Next
            Return s
        End If
    End Function

    ''' <summary>
    ''' Emits one FieldRef per checked row, using the row's Description as the field name. For
    ''' example, two checked rows give ViewFields with two FieldRef elements, and none gives an
    ''' empty ViewFields element.
    ''' </summary>
    Private Function CreateViewFields() As XmlElement
        Dim viewFieldBuilder As New System.Text.StringBuilder(100)
        For Each row As OutputRow In outputRows
            If (row.IncludeInOutput = True) Then
                Dim outputColName As String = row.Description
                viewFieldBuilder.AppendFormat("<FieldRef Name=""{0}"" />", outputColName)
            End If
        Next

        ' bracket fields with ViewFields
        Dim fields As String = [String].Format("<ViewFields>{0}</ViewFields>", viewFieldBuilder.ToString())
        Dim tempXmlDoc As New XmlDocument()
        tempXmlDoc.LoadXml(fields)
        Return tempXmlDoc.DocumentElement
    End Function

    ''' <summary>
    ''' The scope is Recursive or empty. IncludeMandatoryColumns gets includeHidden upper-cased, for
    ''' example TRUE. Attachment URLs are always requested and the paging position is empty. The
    ''' extra query options, with variables replaced, are appended inside QueryOptions, so they must
    ''' form well-formed sibling elements or LoadXml throws.
    ''' </summary>
    Private Function CreateQueryOptionsElement(ByVal isRecursive As Boolean, Optional ByVal includeHidden As Boolean = False) As XmlElement

        Dim sFields As String = [String].Format("<QueryOptions><IncludeMandatoryColumns>{1}</IncludeMandatoryColumns><IncludeAttachmentUrls>TRUE</IncludeAttachmentUrls><Paging ListItemCollectionPositionNext=""""/><ViewAttributes Scope=""{0}""></ViewAttributes>{2}</QueryOptions>", IIf(isRecursive, "Recursive", ""), includeHidden.ToString().ToUpper(),
                                     SharedMethods.ReplaceVariablesInSql(QueryOptionsCamlSyntaxEditor.Document.Text, _Variables, False))

        Dim tempXmlDoc As New XmlDocument()
        tempXmlDoc.LoadXml(sFields)
        Return tempXmlDoc.DocumentElement
    End Function

    ''' <summary>
    ''' With no resolver, parsing the query text does not fetch any external resources it refers to.
    ''' Malformed query text throws from LoadXml.
    ''' </summary>
    Private Function CreateQueryXmlElement(ByVal query As String) As XmlElement
        Dim tempXmlDoc As New XmlDocument()
        tempXmlDoc.XmlResolver = Nothing
        tempXmlDoc.LoadXml(query)
        Return tempXmlDoc.DocumentElement
    End Function
#End Region

#Region "User Defined Columns"

    ''' <summary>
    ''' Group menus lose their blocked items, such as Not And and Not Or. Clause menus have "Is
    ''' blank" and "Is not blank" turned into null checks and lose their blocked operators. Items
    ''' are collected first and removed afterwards because a collection cannot change while it is
    ''' being enumerated.
    ''' </summary>
    Private Sub FilterControl1_ShowFilterControlMenu(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Filtering.ShowFilterControlMenuEventArgs) Handles FilterControl1.ShowFilterControlMenu
        Try
            If (e.MenuType = DevExpress.XtraEditors.Filtering.FilterControlMenuType.Group) Then
                Dim subMenuItems As New List(Of DevExpress.Utils.Menu.DXMenuItem)()
                For Each dxMenuItem As DevExpress.Utils.Menu.DXMenuItem In CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items
                    If FilterControlSubmenuIsBlocked(dxMenuItem) Then
                        subMenuItems.Add(dxMenuItem)
                    End If
                Next

                For Each dxMenuItem As DevExpress.Utils.Menu.DXMenuItem In subMenuItems
                    CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items.Remove(dxMenuItem)
                Next
            End If
            If (e.MenuType = DevExpress.XtraEditors.Filtering.FilterControlMenuType.Clause) Then
                Dim subMenuItems As New List(Of DevExpress.Utils.Menu.DXMenuItem)()
                For Each dxMenuItem As DevExpress.Utils.Menu.DXMenuItem In CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items
                    ' Changing the Tag as well as the caption makes choosing the item produce an
                    ' IsNull clause rather than a blank test.
                    If (dxMenuItem.Caption = "Is blank") Then
                        dxMenuItem.Caption = "Is null"
                        dxMenuItem.Tag = DevExpress.Data.Filtering.Helpers.ClauseType.IsNull
                    End If
                    If (dxMenuItem.Caption = "Is not blank") Then
                        dxMenuItem.Caption = "Is not null"
                        dxMenuItem.Tag = DevExpress.Data.Filtering.Helpers.ClauseType.IsNotNull
                    End If
                    If FilterControlSubmenuIsBlocked(dxMenuItem) Then
                        subMenuItems.Add(dxMenuItem)
                    End If
                Next

                For Each dxMenuItem As DevExpress.Utils.Menu.DXMenuItem In subMenuItems
                    CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items.Remove(dxMenuItem)
                Next
            End If

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.ToString(), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Compares the displayed caption exactly, including letter case, against the fixed list; a
    ''' caption worded differently is not blocked.
    ''' </summary>
    Private Function FilterControlSubmenuIsBlocked(ByVal menuItem As DevExpress.Utils.Menu.DXMenuItem) As Boolean
        Dim blockedList = New String() {"Is between", "Is not between", "Does not contain", "Ends with", "Is like", "Is not like", "Is any of", "Is none of", "Not And", "Not Or"}
        For i As Integer = 0 To blockedList.Length - 1
            If blockedList(i) = menuItem.Caption Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region

#Region "Connection Combobox"

    ''' <summary>
    ''' Choosing the sentinel asks the connection service to create a SharePoint manager. The first
    ''' new manager is stored on the component and the combo is reloaded with it selected; a
    ''' cancelled dialog falls back to index 0. Choosing an existing name stores that manager. In
    ''' both non-create paths the list and view items are cleared and the cached connection is
    ''' dropped.
    ''' </summary>
    Private Sub ConnectionComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectionComboBox.SelectedIndexChanged
        'Setup component connection manager
        Try
            If Not ConnectionComboBox.SelectedItem Is Nothing Then
                If ConnectionComboBox.SelectedItem.ToString = SelectSharepointConnectionManager Then
                    Dim uiService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(_ServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)

                    If uiService IsNot Nothing Then
                        Dim newConnections As ArrayList = uiService.CreateConnection("SharePointTF")
                        If newConnections IsNot Nothing Then
                            If newConnections.Count() > 0 Then
                                Dim newConnectionManager As ConnectionManager = TryCast(newConnections(0), ConnectionManager)
                                SaveConnectionManager(newConnectionManager, "SharePointTF", _MetaData)
                                LoadConnectionManagers("SharePointTF", Me.ConnectionComboBox, Me._Connections, newConnectionManager.ID, SelectSharepointConnectionManager, False)
                                Exit Sub
                            End If
                        End If
                        ' Setting the index raises this handler again for whatever entry sits
                        ' first.
                        ConnectionComboBox.SelectedIndex = 0
                        Exit Sub
                    End If

                End If
                If Not ConnectionComboBox.SelectedItem.ToString = SelectConnectionManager Then
                    'Set the connection manager to the one selected by the user
                    Me.SaveConnectionManager(Me.GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString, _Connections), "SharePointTF", _MetaData)
                End If
            End If
            ' Emptying both combos makes their Click handlers fetch lists and views again through
            ' the newly chosen manager.
            ListsComboBox.Properties.Items.Clear()
            ListsComboBox.SelectedItem = Nothing

            ViewsComboBox.Properties.Items.Clear()
            ViewsComboBox.SelectedItem = Nothing

            'Set service connection back to nothing to require a new connection to be made for 
            'the new connection manager selected
            spConnection = Nothing
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

#End Region

#Region "Include Hidden Columns"

    ''' <summary>
    ''' SetProperties writes the hidden-columns choice before ReinitializeMetaData, so toggling it
    ''' changes the set of external columns and rebuilds the grid and filter.
    ''' </summary>
    Private Sub IncludeHiddenColumnsCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncludeHiddenColumnsCheckbox.CheckedChanged
        If loading = False Then
            Try
                RefreshColumnList()
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information",
                                           MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Probes the connection manager only for its offline exception. When it throws, the message is
    ''' shown and the box is unchecked again.
    ''' </summary>
    Private Sub IncludeHiddenColumnsCheckbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncludeHiddenColumnsCheckbox.Click
        Try
            Dim f As ConnectionManager = GetSharePointConnectionManager()
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            IncludeHiddenColumnsCheckbox.Checked = False
        End Try
    End Sub

#End Region

#Region "Download Attachments Checkbox"

    ''' <summary>
    ''' The directory box and its label are usable only while downloads are on. This also runs when
    ''' LoadOptions sets the saved value.
    ''' </summary>
    Private Sub DownloadAttachmentsCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownloadAttachmentsCheckbox.CheckedChanged
        DownloadsDirectoryTextbox.Enabled = DownloadAttachmentsCheckbox.Checked
        DownloadFilesLabel.Enabled = DownloadAttachmentsCheckbox.Checked
    End Sub
    ''' <summary>
    ''' A cancelled folder dialog leaves the current text unchanged.
    ''' </summary>
    Private Sub DownloadsDirectoryTextbox_ButtonPressed(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DownloadsDirectoryTextbox.ButtonPressed
        Try
            Dim fbd As New FolderBrowserDialog()
            fbd.Description = "Attachments Directory"
            Dim result As DialogResult = fbd.ShowDialog()

            If result = Windows.Forms.DialogResult.OK Then
                DownloadsDirectoryTextbox.Text = fbd.SelectedPath
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

#End Region

#Region "Advanced Caml Editor"

    ''' <summary>
    ''' Lays the advanced panel over the filter panel, with its height reduced by the checkbox
    ''' height plus 10 pixels. For example, a 300-pixel filter panel and a 20-pixel checkbox give
    ''' 270. An empty editor is seeded with the bare where clause built from the current filter
    ''' criteria.
    ''' </summary>
    Private Sub UseAdvancedCamlEditor_CheckedChanged(sender As Object, e As EventArgs) Handles UseAdvancedCamlEditor.CheckedChanged
        AdvancedCamlPanelControl.Visible = UseAdvancedCamlEditor.Checked
        AdvancedCamlPanelControl.Left = FilterPanel.Left
        AdvancedCamlPanelControl.Top = FilterPanel.Top
        AdvancedCamlPanelControl.Width = FilterPanel.Width
        AdvancedCamlPanelControl.Height = FilterPanel.Height - (UseAdvancedCamlEditor.Height + 10)

        If String.IsNullOrEmpty(CamlSyntaxEditor.Document.Text) Then
            CamlSyntaxEditor.Document.Text = CreateSharepointSourceWhere(FilterControl1.FilterCriteria)
        End If

    End Sub


#End Region
End Class
End Namespace
