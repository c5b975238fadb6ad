' Provides the design-time editor for a data-flow source that reads SharePoint list items, and
' keeps its controls in step with the component's metadata. On load, the saved custom properties
' and output columns fill the controls, with _isLoadingForm holding back the change handlers so
' that nothing calls the server. Choosing a list or a view, or toggling hidden columns, goes
' through RefreshColumnsFromSharepoint: it saves the properties, has the design-time instance
' rebuild its external columns, and then rebuilds the column grid and the filter columns. Preview
' and Save both validate first; Save then writes the properties, the connection and the output
' columns before returning DialogResult.OK. One connection object is cached in _mStaticConnection
' until a different connection manager is chosen.
#Region "Imports"
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports System.Xml
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Container
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Drawing
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.SharepointConnectionManager
Imports ZENMEFEN.TaskFactory.SharePointConnection
Imports System.Collections.Generic

#End Region

Namespace SharepointSource.UI


    Public Class SharepointSourceForm

#Region "Enums"

        ''' <summary>
        ''' The values follow the item order of StepsListbox, because
        ''' StepsListbox_SelectedIndexChanged casts the selected index straight to this enum: index
        ''' 0 shows Columns and index 1 shows Filter.
        ''' </summary>
        Private Enum StepsEnum
            Columns
            Filter
        End Enum

#End Region

#Region "Members"
        ''' <summary>
        ''' Package variables, used to substitute variable references in the advanced CAML text and
        ''' in the extra query options before a preview query is sent.
        ''' </summary>
        ReadOnly _variables As Variables
        ''' <summary>
        ''' Connection created on first use by GetConnection and reused by every later list, view
        ''' and data call. ConnectionComboBox_SelectedIndexChanged sets it to Nothing so that the
        ''' next call connects with the newly chosen manager.
        ''' </summary>
        Private _mStaticConnection As ZENMEFEN.TaskFactory.SharePointConnection

        ''' <summary>
        ''' The connections at design time
        ''' </summary>
        ReadOnly _mConnections As Connections = Nothing

        ''' <summary>
        ''' The meta data for this task
        ''' </summary>
        ReadOnly _mMetaData As IDTSComponentMetaData100 = Nothing

        ''' <summary>
        ''' The dataflow task design time instance
        ''' </summary>
        ReadOnly _mDesignTimeComponent As CManagedComponentWrapper = Nothing

        ''' <summary>
        ''' The service provider
        ''' </summary>
        ReadOnly _mServiceProvider As IServiceProvider

        ''' <summary>
        ''' True while Form1_Load fills the controls, so that handlers reacting to combo and
        ''' checkbox changes neither call the server nor prompt the user while saved values are
        ''' being restored.
        ''' </summary>
        Private _isLoadingForm As Boolean = False

        ''' <summary>
        ''' Maps each view key to its display name for the selected list. LoadViews fills it, or
        ''' GetViewID does when it is still empty. Names can repeat, so a name lookup returns the
        ''' first matching key.
        ''' </summary>
        Private _mViews As Dictionary(Of String, String)
        ''' <summary>
        ''' Set when the saved list was added to the combo as its only item during load, so that the
        ''' first click on the combo fetches the full set of lists from the server.
        ''' </summary>
        Private _mShouldRefreshLists As Boolean = False
        ''' <summary>
        ''' Grid data source with one row for each external metadata column. IncludeInOutput decides
        ''' which output columns SaveOutputColumns creates or removes, which fields appear in the
        ''' filter, and which FieldRefs a preview requests.
        ''' </summary>
        Private _mOutputRows As List(Of OutputRow)
        ''' <summary>
        ''' Repository check editor, used only to paint the check-all box in the header of the first
        ''' visible grid column.
        ''' </summary>
        Private _mCheckEdit As RepositoryItemCheckEdit
        ''' <summary>
        ''' Sentinel entry in the connection combo. Choosing it opens the connection creation dialog
        ''' instead of being saved as a connection name.
        ''' </summary>
        Private Const CreateSharepointConnection As String = "<Create New Sharepoint Connection...>"
#End Region
#Region "Properties"

        ''' <summary>
        ''' Help topic key for this form; any value assigned to it is ignored.
        ''' </summary>
        Protected Overrides Property HelpLinkURL() As String
            Get
                Return "taskfactory-help-sharepointsource"
            End Get
            Set(ByVal value As String)

            End Set
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' The skin setup sits in its own Try with an empty Catch, so a failure there does not stop
        ''' the form from being built. If Instantiate throws, the error is shown and
        ''' _mDesignTimeComponent stays Nothing.
        ''' </summary>
        Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
            _variables = variables
            Try
                DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
                DevExpress.Skins.SkinManager.EnableFormSkins()
                DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
            Catch ex As Exception

            End Try
            InitializeComponent()

            ' The design-time instance created here is what RefreshColumnsFromSharepoint uses to
            ' reinitialize metadata against the server.
            Try
                _mConnections = connections
                _mMetaData = metaData
                _mServiceProvider = serviceProvider

                ' Create a design-time instance of the Dataflow task
                _mDesignTimeComponent = _mMetaData.Instantiate()

            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            End Try
        End Sub

#End Region

#Region "Form Events"

        ''' <summary>
        ''' Connections load before the custom properties so that the connection combo already holds
        ''' a selection when lists or views are requested. The whole body runs with _isLoadingForm
        ''' set, so control changes made here do not trigger server refreshes.
        ''' </summary>
        Private Sub Form1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            Try
                _isLoadingForm = True
                ' The ID returned for the component's current SharePointTF connection is passed in
                ' so that the matching manager can be preselected in the combo.
                LoadConnectionManagers("SharePointTF", ConnectionComboBox, _mConnections, GetConnectionManagerID("SharePointTF", _mMetaData), CreateSharepointConnection, False)
                LoadCustomProperties()
                TaskNameLabel.Text = "Sharepoint Source"
                TaskDescriptionLabel.Text = "Configure the properties below to retrieve data from a sharepoint server"
                IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("sharepoint_source_small"), Image)

                ' ColumnsPanel is given exactly the bounds of FilterPanel, so the two steps share
                ' one area and ShowStep only needs to switch their visibility.
                ColumnsPanel.Left = FilterPanel.Left
                ColumnsPanel.Top = FilterPanel.Top
                ColumnsPanel.Width = FilterPanel.Width
                ColumnsPanel.Height = FilterPanel.Height

                ' Selecting index 0 opens the form on the Columns step.
                StepsListbox.SelectedIndex = 0
                _mCheckEdit = DirectCast(GridControl1.RepositoryItems.Add("CheckEdit"), RepositoryItemCheckEdit)

                _isLoadingForm = False
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

        ''' <summary>
        ''' For the column at visible index 0, the header is painted by the default painter and then
        ''' a 12x12 check box is drawn 3 px in from its top-left corner, checked when every row is
        ''' included. A caption that starts within 30 px of the left edge is moved 15 px to the
        ''' right so that it clears the box; a caption starting at x=20 is drawn from x=35. Setting
        ''' e.Handled stops the grid from painting the header a second time.
        ''' </summary>
        Private Sub GridView1_CustomDrawColumnHeader(ByVal sender As Object, ByVal e As ColumnHeaderCustomDrawEventArgs) Handles GridView1.CustomDrawColumnHeader
            Try
                If e.Column IsNot Nothing AndAlso e.Column.VisibleIndex = 0 Then
                    Dim rect As New Rectangle(e.Bounds.Left + 3, e.Bounds.Top + 3, 12, 12)

                    Dim captionRect As Rectangle = e.Info.CaptionRect
                    Dim captionRect_ As Rectangle = e.Info.CaptionRect
                    ' Correct rendering of the column caption
                    If captionRect.Left < 30 Then captionRect_ = New Rectangle(New Point(captionRect.Left + 15, captionRect.Top), captionRect.Size)

                    Dim info As GridColumnInfoArgs = e.Info
                    info.CaptionRect = captionRect_

                    e.Painter.DrawObject(info)
                    DrawCheckBox(e.Graphics, _mCheckEdit, rect, IsAllSelected(GridView1))
                    e.Handled = True
                End If
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub
        ''' <summary>
        ''' Clicks on a column header are tested against the same 12x12 rectangle, offset 3 px, that
        ''' CustomDrawColumnHeader paints. These offsets must stay in step with the drawing code, or
        ''' the clickable area and the visible box no longer match.
        ''' </summary>
        Private Sub GridView1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles GridView1.MouseUp
            If GridControl1.DataSource Is Nothing Then
                Return
            End If
            Dim p As New Point(e.X, e.Y)
            Dim hi As GridHitInfo = GridView1.CalcHitInfo(p)
            If hi.Column IsNot Nothing AndAlso hi.HitTest = GridHitTest.Column Then
                Dim vi As GridViewInfo = DirectCast(hi.Column.View.GetViewInfo(), GridViewInfo)
                Dim info As GridColumnInfoArgs = vi.ColumnsInfo(hi.Column)
                If info IsNot Nothing Then
                    'Invoke the Check All command if the check box has been clicked
                    Dim rect As New Rectangle(info.Bounds.Left + 3, info.Bounds.Top + 3, 12, 12)
                    If rect.Contains(p) Then
                        ' When every row is already checked, a click clears them all; when none or
                        ' only some are checked, it checks them all. RefreshData then repaints the
                        ' cells and the header box.
                        If IsAllSelected(GridView1) Then
                            CheckOrUncheckRows(False)
                        Else
                            CheckOrUncheckRows(True)
                        End If
                        GridView1.RefreshData()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The grid's data source is the _mOutputRows list set by LoadOutputRows, so changing
        ''' IncludeInOutput here directly changes what SaveOutputColumns, GetViewFields and
        ''' AddFilterColumns will see.
        ''' </summary>
        Private Sub CheckOrUncheckRows(ByVal shouldCheck As Boolean)
            Dim rows As List(Of OutputRow) = DirectCast(GridControl1.DataSource, List(Of OutputRow))
            For Each item In rows
                If Not item.IncludeInOutput = shouldCheck Then
                    item.IncludeInOutput = shouldCheck
                End If
            Next
        End Sub
        ''' <summary>
        ''' Returns True only when the list has rows and all of them are included: with 5 rows, 5
        ''' checked gives True and 4 gives False. An empty or missing data source gives False, so
        ''' the header box shows unchecked.
        ''' </summary>
        Private Function IsAllSelected(ByVal grid As GridView) As Boolean
            Dim result As Boolean = False
            If GridControl1.DataSource Is Nothing Then
                Return result
            End If
            Dim rows = DirectCast(GridControl1.DataSource, List(Of OutputRow))
            Dim all = From item As OutputRow In rows Where item.IncludeInOutput
            If all.Count > 0 AndAlso all.Count = rows.Count Then
                result = True
            Else
                result = False
            End If
            Return result
        End Function
        ''' <summary>
        ''' Restores every control from the component's custom properties. The saved list and view
        ''' are added to their combos as single items, so they show without a server call; the full
        ''' set of lists is fetched later when the list combo is clicked. The filter control is
        ''' enabled only when a list was saved.
        ''' </summary>
        Private Sub LoadCustomProperties()
            Dim loadFilterColumns = False
            ' SaveProperties stores the criteria as the CriteriaOperator's string form, and Parse
            ' turns it back into a criteria tree for the filter control.
            If Not String.IsNullOrEmpty(_mMetaData.CustomPropertyCollection("FilterCriteria").Value.ToString()) Then
                FilterControl1.FilterCriteria = CriteriaOperator.Parse(_mMetaData.CustomPropertyCollection("FilterCriteria").Value.ToString())
            End If
            If _mMetaData.CustomPropertyCollection("InputList").Value.ToString().Length > 0 Then
                ListsComboBox.Properties.Items.Add(_mMetaData.CustomPropertyCollection("InputList").Value)
                ListsComboBox.SelectedIndex = 0
                _mShouldRefreshLists = True
                loadFilterColumns = True
                StepsListbox.Enabled = True
            End If
            If _mMetaData.CustomPropertyCollection("InputView").Value.ToString().Length > 0 Then
                ViewsComboBox.Properties.Items.Add(_mMetaData.CustomPropertyCollection("InputView").Value)
                ViewsComboBox.SelectedIndex = 0
            End If
            ' The rows must exist before AddFilterColumns runs, because it only offers columns
            ' whose row is included.
            LoadOutputRows()
            ' These flags are stored as Booleans by SaveProperties and converted back here.
            IncludeSubfoldersCheckbox.Checked = Convert.ToBoolean(_mMetaData.CustomPropertyCollection("IsRecursive").Value)
            IncludeHiddenColumnsCheckbox.Checked = Convert.ToBoolean(_mMetaData.CustomPropertyCollection(Constants.IncludeHidden).Value)
            RemoveIdsFromResultsCheckbox.Checked = Convert.ToBoolean(_mMetaData.CustomPropertyCollection("RemoveIDsFromResults").Value)
            DownloadAttachmentsCheckbox.Checked = Convert.ToBoolean(_mMetaData.CustomPropertyCollection("Download Attachments").Value)
            UseAdvancedCamlEditor.Checked = Convert.ToBoolean(_mMetaData.CustomPropertyCollection("Use Advanced Query").Value)
            DownloadsDirectoryTextbox.Text = _mMetaData.CustomPropertyCollection("Download Attachments Directory").Value.ToString()
            FilterControl1.Enabled = loadFilterColumns
            ' Both editors are loaded with the same XML syntax definition, one holding the full
            ' query text and one holding the extra QueryOptions fragment.
            ZENMEFEN.TaskFactory.ControlsHelper.LoadSyntaxBox(_mMetaData.CustomPropertyCollection("InputQuery").Value.ToString(), CamlSyntaxEditor, "ZENMEFEN.TaskFactory.XML.syn", True, True)
            ZENMEFEN.TaskFactory.ControlsHelper.LoadSyntaxBox(_mMetaData.CustomPropertyCollection("Extra Query Options").Value.ToString(), QueryOptionsCamlSyntaxEditor, "ZENMEFEN.TaskFactory.XML.syn", True, True)
            If loadFilterColumns Then
                AddFilterColumns(False)
            End If
        End Sub

        ''' <summary>
        ''' Brings the output column collection in line with the grid checks. External columns are
        ''' indexed by IdentificationString, and the IDs of external columns that already have a
        ''' linked output column are collected. A checked row without a linked column gets a new
        ''' output column copying the external column's name, description and type; an unchecked row
        ''' with a linked column has that column removed. Rows without a matching external column
        ''' are skipped, and any exception is reported as information.
        ''' </summary>
        Private Sub SaveOutputColumns()
            Try
                Dim columns = New Dictionary(Of String, IDTSExternalMetadataColumn100)()
                For Each column As IDTSExternalMetadataColumn100 In _mMetaData.OutputCollection(0).ExternalMetadataColumnCollection
                    columns.Add(column.IdentificationString, column)
                Next
                Dim FieldIds = New List(Of Int32)()
                For Each column As IDTSOutputColumn100 In _mMetaData.OutputCollection(0).OutputColumnCollection
                    If column.ExternalMetadataColumnID > 0 Then
                        FieldIds.Add(column.ExternalMetadataColumnID)
                    End If
                Next
                For Each row In _mOutputRows
                    Dim oRow = row
                    ' FirstOrDefault over the dictionary returns a default KeyValuePair whose
                    ' Value is Nothing when no key matches, so the Value checks below stand in for
                    ' a null check.
                    Dim column1 = (From column In columns Where column.Key = oRow.IdentificationString Select column).FirstOrDefault()
                    If row.IncludeInOutput Then
                        If column1.Value IsNot Nothing Then
                            If Not FieldIds.Contains(column1.Value.ID) Then
                                ' The new output column is tied to its source through
                                ' ExternalMetadataColumnID, the same link that LoadOutputRows
                                ' reads to decide which rows start checked. Errors and truncations
                                ' are set to fail the component.
                                Dim columnNew = _mMetaData.OutputCollection(0).OutputColumnCollection.[New]()
                                columnNew.Name = column1.Value.Name
                                columnNew.Description = column1.Value.Description
                                columnNew.SetDataTypeProperties(column1.Value.DataType, column1.Value.Length, column1.Value.Precision, column1.Value.Scale, column1.Value.CodePage)
                                columnNew.ExternalMetadataColumnID = column1.Value.ID
                                columnNew.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
                                columnNew.TruncationRowDisposition = DTSRowDisposition.RD_FailComponent
                                columnNew.ErrorOrTruncationOperation = "SharepointSource"
                            End If
                        End If
                    Else
                        If column1.Value IsNot Nothing Then
                            If FieldIds.Contains(column1.Value.ID) Then
                                ' The output column to remove is found through its link to the
                                ' external column, since output column IDs differ from external
                                ' column IDs.
                                Dim outputColumn = (From item As IDTSOutputColumn100 In _mMetaData.OutputCollection(0).OutputColumnCollection
                                    Where item.ExternalMetadataColumnID = column1.Value.ID).FirstOrDefault()
                                If outputColumn IsNot Nothing Then
                                    _mMetaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(outputColumn.ID)
                                End If
                            End If
                        End If
                    End If
                Next

            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Does nothing when no criteria are set; otherwise it clears the criteria and redraws the
        ''' filter control.
        ''' </summary>
        Private Sub RemoveFilters()
            If FilterControl1.FilterCriteria Is Nothing Then
                Return
            End If
            FilterControl1.FilterCriteria = Nothing
            FilterControl1.Refresh()
        End Sub

        ''' <summary>
        ''' SaveProperties runs first so that the list, view and hidden-column choices are in the
        ''' metadata before ReinitializeMetaData rebuilds the external columns from them.
        ''' Connections are released in a Finally even when reinitialization fails. The rows are
        ''' then rebuilt from the new metadata, so checkbox changes not yet saved are replaced by
        ''' what the metadata holds. SaveProperties needs a selected list, and a missing one ends up
        ''' in the information message.
        ''' </summary>
        Private Sub RefreshColumnsFromSharepoint()
            Try
                ShowLoading("", "Refreshing Columns...")
                SaveProperties()
                _mDesignTimeComponent.AcquireConnections(Nothing)
                Try
                    _mDesignTimeComponent.ReinitializeMetaData()
                Finally
                    _mDesignTimeComponent.ReleaseConnections()
                End Try
                StepsListbox.Enabled = True
                LoadOutputRows(True)
                AddFilterColumns()
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Finally
                BaseForm.HideLoading()
            End Try
        End Sub
        ''' <summary>
        ''' The view selection is cleared before the refresh so that SaveProperties writes an empty
        ''' InputView and the columns come from the whole list. Views for the new list are loaded
        ''' afterwards.
        ''' </summary>
        Private Sub ListsComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListsComboBox.SelectedIndexChanged
            Try
                If _isLoadingForm Then
                    Return
                End If
                ViewsComboBox.SelectedItem = Nothing
                RefreshColumnsFromSharepoint()
                LoadViews()
            Catch ex As Exception
                MessageHandler.ShowErrorMessageSimple(ex.Message, False, "Error", Nothing)
            End Try
        End Sub
        ''' <summary>
        ''' Rebuilds the filter columns from the external columns whose grid row is included. Date
        ''' types get a date editor typed DateTime, and integer, decimal and numeric types get a
        ''' spin editor typed Int32. Every other type is typed String and gets a combo when the
        ''' column has a non-empty Choices property, or a plain text editor when it does not. The
        ''' current criteria are kept in a local variable and put back after the column set is
        ''' replaced.
        ''' </summary>
        Private Sub AddFilterColumns(Optional ByVal refreshFromServer As Boolean = True)

            CType(FilterControl1.FilterColumns, CollectionBase).Clear()

            Dim filters As New FilterColumnCollection()
            Dim originalCriteria = FilterControl1.FilterCriteria
            For Each outputColumn As IDTSExternalMetadataColumn100 In _mMetaData.OutputCollection(0).ExternalMetadataColumnCollection
                Dim columnHolder = outputColumn
                Dim row As OutputRow = (From item In _mOutputRows Where item.IdentificationString = columnHolder.IdentificationString).FirstOrDefault()
                If row IsNot Nothing AndAlso row.IncludeInOutput Then
                    Dim editorItem As RepositoryItem
                    Dim columnType As Type
                    Select Case outputColumn.DataType
                        Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP
                            editorItem = New RepositoryItemDateEdit()
                            columnType = GetType(DateTime)
                        Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I2, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DECIMAL, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I1, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC
                            editorItem = New RepositoryItemSpinEdit()
                            columnType = GetType(Int32)
                        Case Else
                            ' The Choices property can hold several top-level XML elements, so it
                            ' is wrapped in a Root element to form a single parseable document.
                            Dim choices As String = SharedMethods.GetCustomPropertyValueInCollection(outputColumn.CustomPropertyCollection, "Choices", "").ToString()
                            If Not String.IsNullOrEmpty(choices) Then
                                Dim comboItem As New RepositoryItemComboBox()
                                AddItemsToRepositoryComboBox(comboItem, "<Root>" & choices & "</Root>")
                                editorItem = comboItem
                            Else
                                editorItem = New RepositoryItemTextEdit()
                            End If
                            columnType = GetType(String)
                    End Select

                    ' Both the field name and the caption are the output column name, so criteria
                    ' operands refer to output column names, which GetFieldType and
                    ' GetFieldApiName then look up in the external column collection.
                    filters.Add(New UnboundFilterColumn(outputColumn.Name, outputColumn.Name, columnType, editorItem, DevExpress.Data.Filtering.Helpers.FilterColumnClauseClass.String))
                End If
            Next

            filters.Sort()
            FilterControl1.SetFilterColumnsCollection(filters)
            FilterControl1.RefreshNodes()
            FilterControl1.Refresh()
            FilterControl1.Update()
            ' The criteria are reassigned only if some existed before, so an empty filter stays
            ' empty after the rebuild.
            If originalCriteria IsNot Nothing Then
                FilterControl1.FilterCriteria = originalCriteria
            End If
        End Sub
        ''' <summary>
        ''' Adds the inner text of each CHOICE element found under a CHOICES element in the
        ''' SharePoint SOAP namespace, at any depth. Elements outside that namespace do not match
        ''' and add nothing.
        ''' </summary>
        Private Sub AddItemsToRepositoryComboBox(ByVal comboBox As RepositoryItemComboBox, ByVal elements As String)
            Dim doc As New XmlDocument()
            doc.LoadXml(elements)
            Dim ns As New XmlNamespaceManager(doc.NameTable)
            ns.AddNamespace("ls", "http://schemas.microsoft.com/sharepoint/soap/")
            Dim nodes As XmlNodeList = doc.SelectNodes("//ls:CHOICES/ls:CHOICE", ns)
            For Each node As XmlNode In nodes
                comboBox.Items.Add(node.InnerText)
            Next
        End Sub
        ''' <summary>
        ''' Returns the external column's Description, which LoadOutputRows copies into
        ''' OutputRow.Description and GetViewFields sends as the FieldRef name. When the lookup
        ''' throws, for example because no column has that name, the given name is returned
        ''' unchanged.
        ''' </summary>
        Private Function GetFieldApiName(ByVal fieldName As String) As String
            Try
                Return _mMetaData.OutputCollection(0).ExternalMetadataColumnCollection(fieldName).Description
            Catch
            End Try
            Return fieldName
        End Function
        ''' <summary>
        ''' Reads the column's FieldType custom property. A missing property gives "Text", and so
        ''' does any exception while finding the column.
        ''' </summary>
        Private Function GetFieldType(ByVal fieldName As String) As String
            Try
                Return SharedMethods.GetCustomPropertyValueInCollection(_mMetaData.OutputCollection(0).ExternalMetadataColumnCollection(fieldName).CustomPropertyCollection, "FieldType", "Text").ToString()
            Catch
            End Try
            Return "Text"
        End Function
        ''' <summary>
        ''' Returns an empty string when the value is acceptable, otherwise one message line for
        ''' each problem. Text with Equal is not checked, while other Text operators need a value
        ''' that is non-empty once % signs are removed, so Like "%" fails. Integer values must parse
        ''' as Integer. Date and DateTime reject Like and must parse as a date, so one clause can
        ''' add two lines. Any other type needs a non-empty value once % signs are removed.
        ''' </summary>
        Private Function ValidateFilterValue(ByVal field As OperandProperty, ByVal criteria As OperandValue, ByVal compareOperator As BinaryOperatorType) As String
            Dim result As String = ""
            Select Case GetFieldType(field.PropertyName)
                Case "Text"
                    If compareOperator <> BinaryOperatorType.Equal Then
                        Dim value = criteria.Value
                        If value Is Nothing OrElse String.IsNullOrEmpty(CleanWildcards(value.ToString())) Then
                            result &= String.Format("Filter for column '{0}' is missing criteria", field.PropertyName) & Environment.NewLine
                        End If
                    End If
                Case "Integer"
                    Dim value = criteria.Value
                    Dim intValue As Integer = 0
                    If value Is Nothing OrElse Not Integer.TryParse(value.ToString(), intValue) Then
                        result &= String.Format("Filter for column '{0}' is not valid. Expecting an integer value.", field.PropertyName) & Environment.NewLine
                    End If
                Case "Date", "DateTime"
                    If compareOperator = BinaryOperatorType.Like Then
                        result &= String.Format("Filter for column '{0}' is not valid. Cannot use 'Begins With' or 'Contains'.", field.PropertyName) & Environment.NewLine
                    End If
                    Dim value = criteria.Value
                    Dim dateValue As DateTime
                    If value Is Nothing OrElse Not DateTime.TryParse(value.ToString(), dateValue) Then
                        result &= String.Format("Filter for column '{0}' is not valid. Expecting a date value.", field.PropertyName) & Environment.NewLine
                    End If
                Case Else
                    Dim value = criteria.Value
                    If value Is Nothing OrElse String.IsNullOrEmpty(CleanWildcards(value.ToString())) Then
                        result &= String.Format("Filter for column '{0}' is missing criteria", field.PropertyName) & Environment.NewLine
                    End If
            End Select
            Return result
        End Function
        ''' <summary>
        ''' Only "DATETIME", compared without regard to case, is reformatted; every other type name
        ''' returns the text unchanged. In the custom format the T and Z are copied as literal
        ''' characters, so the value keeps its own clock time with Z appended. Convert.ToDateTime
        ''' throws when the text is not a date.
        ''' </summary>
        Private Function GetDataForType(ByVal data As String, ByVal typeName As String) As String
            Select Case typeName.ToUpper()
                Case "DATETIME"
                    Return Convert.ToDateTime(data).ToString("yyyy-MM-ddTHH:mm:ssZ")
                Case Else
                    Return data
            End Select
        End Function
        ''' <summary>
        ''' Removes every % sign, the wildcard that Like criteria from the filter control carry, so
        ''' that only the real search text remains.
        ''' </summary>
        Private Function CleanWildcards(ByVal value As String) As String
            Return value.Replace("%", "")
        End Function
        ''' <summary>
        ''' Maps a comparison operator to its CAML element name. For Like, "abc%" becomes BeginsWith
        ''' because it has no leading % but contains one, and "%abc%" becomes Contains. A pattern
        ''' such as "%abc" matches neither expression and falls through to "eq", as does any
        ''' operator not listed.
        ''' </summary>
        Private Function GetCamlCompareOperatorForBinary(ByVal compareOperator As BinaryOperatorType, ByVal criteria As String) As String
            Select Case compareOperator
                Case BinaryOperatorType.Equal
                    Return "Eq"
                Case BinaryOperatorType.Greater
                    Return "Gt"
                Case BinaryOperatorType.GreaterOrEqual
                    Return "Geq"
                Case BinaryOperatorType.Less
                    Return "Lt"
                Case BinaryOperatorType.LessOrEqual
                    Return "Leq"
                Case BinaryOperatorType.NotEqual
                    Return "Neq"
                Case BinaryOperatorType.Like
                    ' The lookahead rejects a leading %, and the pattern then needs a % somewhere
                    ' later; "a%b" also counts as BeginsWith.
                    Dim re As New Regex("^(?!%)(.*)%")
                    If re.IsMatch(criteria) Then
                        Return "BeginsWith"
                    End If
                    re = New Regex("^%(.*)%$")
                    If re.IsMatch(criteria) Then
                        Return "Contains"
                    End If
            End Select
            Return "eq"
        End Function

        ''' <summary>
        ''' Loads the views of the selected list when none are cached, then returns the key of the
        ''' first view whose name equals viewName. It returns an empty string when no view matches,
        ''' and a preview with an empty view ID is sent without a view.
        ''' </summary>
        Private Function GetViewID(ByVal viewName As String) As String
            If _mViews Is Nothing Then
                _mViews = GetConnection().GetListViews(ListsComboBox.SelectedItem.ToString())
            End If
            For Each view As KeyValuePair(Of String, String) In _mViews
                If view.Value = viewName Then
                    Return view.Key
                End If
            Next
            Return String.Empty
        End Function

        ''' <summary>
        ''' Checks run in order: a connection must be chosen (offline mode throws and is shown as a
        ''' message), then a list must be selected, then the filters must validate. The query is the
        ''' advanced CAML with variables replaced, or the converted filter wrapped in Query and
        ''' Where, or an empty Query when there is no filter. At most 10 items are requested.
        ''' </summary>
        Private Sub PreviewDataButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewDataButton.Click
            Try
                Try
                    If GetSelectedConnectionManager() Is Nothing Then
                        MessageHandler.ShowMessage("Please choose a connection", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        Return
                    End If
                Catch ex As Exception
                    MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return
                End Try
                If ListsComboBox.SelectedItem Is Nothing Then
                    MessageHandler.ShowMessage("Select a list before previewing data", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return
                End If

                Dim validationResult As String = ValidateFilters(FilterControl1.FilterCriteria)
                If Not String.IsNullOrEmpty(validationResult) Then
                    MessageHandler.ShowMessage(validationResult, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return
                End If

                ' "<Query/>" is the fallback when the advanced editor is off and the filter
                ' converts to nothing, so GetQuery always receives well-formed XML in that case.
                Dim caml As String = "<Query/>"
                If UseAdvancedCamlEditor.Checked Then
                    caml = SharedMethods.ReplaceVariablesInSql(CamlSyntaxEditor.Document.Text, _variables, False)
                Else
                    Dim filterQuery As String = ConvertFilterToCaml(FilterControl1.FilterCriteria)
                    If filterQuery.Length > 0 Then
                        caml = String.Format("<Query><Where>{0}</Where></Query>", filterQuery)
                    End If
                End If
                Dim ViewID As String = String.Empty
                If ViewsComboBox.SelectedItem IsNot Nothing Then
                    ViewID = GetViewID(ViewsComboBox.SelectedItem.ToString())
                End If
                Dim fields As XmlElement = GetViewFields()
                ' The row limit is passed as the string "10", so the preview shows at most ten
                ' items whatever the view's own limit.
                Dim xmlResultNode As XmlNode = GetConnection().GetListData(ListsComboBox.SelectedItem.ToString(), ViewID, GetQuery(caml), fields, "10", GetQueryOptions(IncludeSubfoldersCheckbox.Checked, IncludeHiddenColumnsCheckbox.Checked), String.Empty)
                Dim ns As New XmlNamespaceManager(xmlResultNode.OwnerDocument.NameTable)
                ns.AddNamespace("rs", "urn:schemas-microsoft-com:rowset")
                ' The items sit under the rs:data element, so that element alone is read into a
                ' DataSet.
                Dim rNode As XmlElement = DirectCast(xmlResultNode.SelectSingleNode("rs:data", ns), XmlElement)
                'Replace any hex columns with actual column names.
                Dim xmlString As String = ConvertHexNameToNormalColumns(rNode.OuterXml)
                Dim sr As StringReader
                If RemoveIdsFromResultsCheckbox.Checked Then
                    ' Removes lookup prefixes of the form number or letters followed by ";#"
                    ' anywhere in the text, so "3;#Smith" becomes "Smith".
                    Dim re As New Regex("[0-9]+;#|[a-zA-Z]+;#")
                    sr = New StringReader(re.Replace(xmlString, ""))
                Else
                    sr = New StringReader(xmlString)
                End If
                Dim ds As New DataSet()
                ' XmlReadMode.Auto infers the tables from the rs:data fragment, and the code below
                ' treats the second inferred table as the item rows.
                ds.ReadXml(sr, XmlReadMode.Auto)
                sr.Close()

                If ds.Tables.Count > 1 Then
                    ' Each column drops its "ows_" prefix unless another column already has that
                    ' name, and is then renamed from the SharePoint field name held in Description
                    ' to the output column name. For example, "ows_Title" becomes "Title" and then
                    ' takes the name of the row whose Description is "Title".
                    For Each columnTemp As DataColumn In ds.Tables(1).Columns
                        Dim column = columnTemp
                        If Not ds.Tables(1).Columns.Contains(column.ColumnName.Replace("ows_", "")) Then
                            column.ColumnName = column.ColumnName.Replace("ows_", "")
                        End If
                        Dim row As OutputRow = (From x In _mOutputRows Where x.Description = column.ColumnName).FirstOrDefault()
                        If row IsNot Nothing Then
                            column.ColumnName = row.Name
                        End If
                    Next
                    'This is ugly, but works to ensure the OutputRows match the columns because they could no longer be aligned
                    For Each node As XmlNode In fields.ChildNodes
                        Dim descriptiveColumnName = node.Attributes(0).Value
                        Dim row As OutputRow = (From x In _mOutputRows Where x.Description = descriptiveColumnName).FirstOrDefault()
                        If row IsNot Nothing Then
                            descriptiveColumnName = row.Name
                        End If
                        If ds.Tables(1).Columns(descriptiveColumnName) Is Nothing Then
                            ds.Tables(1).Columns.Add(descriptiveColumnName)
                        End If
                    Next
                    Dim preview As New SharepointPreviewRows(ds.Tables(1))
                    preview.ShowDialog()
                Else
                    MessageHandler.ShowMessage("No results returned", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                End If
            Catch ex As Exception
                MessageHandler.ShowErrorMessageSimple(ex.Message, False, "Error", Nothing)
            End Try
        End Sub
        ''' <summary>
        ''' Replaces XML name escapes of the form _xHHHH_ with the character they encode when that
        ''' character is a letter or digit, so "_x0041_" becomes "A". Escapes for other characters
        ''' are left unchanged. The replacement runs over the whole XML text, values included, and a
        ''' hex value above FFFF makes Convert.ToChar throw, which the preview's handler reports.
        ''' </summary>
        Private Function ConvertHexNameToNormalColumns(ByVal xml As String) As String
            Dim xmlEncodingName As String = "_x([0-9A-F]+)_"
            Dim re As New Regex(xmlEncodingName, RegexOptions.IgnoreCase)
            Dim matches As MatchCollection = re.Matches(xml)
            If matches.Count = 0 Then
                Return xml
            End If

            For Each m As Match In matches
                Dim character As Char = Convert.ToChar(Int32.Parse(m.Groups(1).Captures(0).Value, NumberStyles.HexNumber))
                'Make sure is a-z or 0-9
                If (Char.IsLetterOrDigit(character)) Then
                    xml = xml.Replace(m.Value, character.ToString())
                End If
            Next
            Return xml
        End Function
        ''' <summary>
        ''' Builds a ViewFields element with one FieldRef for each included row, named by the row's
        ''' Description, the SharePoint field name. With no rows included the element is empty.
        ''' </summary>
        Private Function GetViewFields() As XmlElement
            Dim fieldsXML As New StringBuilder(100)

            ' user specified fields
            For Each row As OutputRow In _mOutputRows
                If row.IncludeInOutput Then
                    fieldsXML.AppendFormat("<FieldRef Name=""{0}"" />", row.Description)
                End If
            Next
            Dim viewFieldsXml As String = String.Format("<ViewFields>{0}</ViewFields>", fieldsXML.ToString())
            Dim doc As New XmlDocument()
            doc.LoadXml(viewFieldsXml)
            Return doc.DocumentElement
        End Function

        ''' <summary>
        ''' Fills the template as follows: {0} is "Recursive" or empty for the view scope, {1} is
        ''' "TRUE" or "FALSE" from includeHidden, and {2} is the extra options text with variables
        ''' replaced, inserted as raw markup. That text must therefore be well-formed XML, or
        ''' LoadXml throws and the preview reports the error.
        ''' </summary>
        Private Function GetQueryOptions(ByVal isRecursive As Boolean, Optional ByVal includeHidden As Boolean = False) As XmlElement
            Dim options As String = String.Format("<QueryOptions><IncludeMandatoryColumns>{1}</IncludeMandatoryColumns><IncludeAttachmentUrls>TRUE</IncludeAttachmentUrls><Paging ListItemCollectionPositionNext=""""/><ViewAttributes Scope=""{0}""></ViewAttributes>{2}</QueryOptions>", IIf(isRecursive, "Recursive", ""), includeHidden.ToString().ToUpper(), SharedMethods.ReplaceVariablesInSql(QueryOptionsCamlSyntaxEditor.Document.Text, _variables, False))
            Dim doc As New XmlDocument()
            doc.LoadXml(options)
            Return doc.DocumentElement
        End Function

        ''' <summary>
        ''' Parses the CAML into an element for the list data call; malformed advanced text throws
        ''' an XmlException here, which reaches the preview's error message.
        ''' </summary>
        Private Function GetQuery(ByVal filterCriteria As String) As XmlElement
            Dim doc As New XmlDocument()
            doc.LoadXml(filterCriteria)
            Return doc.DocumentElement
        End Function

        ''' <summary>
        ''' Items are gathered in a first pass and removed in a second, because removing them inside
        ''' the For Each over the same collection would break its enumeration. The column menu and
        ''' the clause menu are both pruned with ShouldItemBeExcludedFromClauseMenu.
        ''' </summary>
        Private Sub FilterControl1_ShowFilterControlMenu(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Filtering.ShowFilterControlMenuEventArgs) Handles FilterControl1.ShowFilterControlMenu
            Try
                If e.MenuType = FilterControlMenuType.Column Then
                    Dim customTextClauses As New List(Of DXMenuItem)()
                    ' This algorithm removes items from the standard menu.
                    For Each item As DXMenuItem In (CType(e.Menu, DXSubMenuItem)).Items
                        If ShouldItemBeExcludedFromClauseMenu(item) Then
                            customTextClauses.Add(item)
                        End If
                    Next
                    For Each delitem As DXMenuItem In customTextClauses
                        DirectCast(e.Menu, DXSubMenuItem).Items.Remove(delitem)
                    Next
                End If
                If e.MenuType = FilterControlMenuType.Clause Then
                    Dim customTextClauses As New List(Of DXMenuItem)()
                    ' This algorithm removes items from the standard menu.
                    For Each item As DXMenuItem In (CType(e.Menu, DXSubMenuItem)).Items
                        ' The blank clauses are relabeled and their Tag is changed to IsNull and
                        ' IsNotNull, so that choosing them builds null checks instead of the
                        ' default blank-value clauses.
                        If item.Caption = "Is blank" Then
                            item.Caption = "Is null"
                            item.Tag = DevExpress.Data.Filtering.Helpers.ClauseType.IsNull
                        End If
                        If item.Caption = "Is not blank" Then
                            item.Caption = "Is not null"
                            item.Tag = DevExpress.Data.Filtering.Helpers.ClauseType.IsNotNull
                        End If
                        If ShouldItemBeExcludedFromClauseMenu(item) Then
                            customTextClauses.Add(item)
                        End If
                    Next
                    For Each delitem As DXMenuItem In customTextClauses
                        DirectCast(e.Menu, DXSubMenuItem).Items.Remove(delitem)
                    Next
                End If
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.ToString(), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End Try
        End Sub
        ''' <summary>
        ''' Hides clauses by exact caption match. The list covers ranges, negated text matches, Ends
        ''' with, Like, lists of values, and the Not And and Not Or groups.
        ''' </summary>
        Private Function ShouldItemBeExcludedFromClauseMenu(ByVal item As DXMenuItem) As Boolean
            Dim badItems As String() = New String() {"Is between", "Is not between", "Does not contain", "Ends with", "Is like", "Is not like", "Is any of", "Is none of", "Not And", "Not Or"}
            For Each badItem As String In badItems
                If badItem = item.Caption Then
                    Return True
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Choosing the sentinel entry opens the connection service's create dialog for
        ''' SharePointTF. A created manager is saved to the component and the combo is reloaded with
        ''' it selected; a cancelled dialog resets the combo to index 0. Any other real selection is
        ''' saved as the component's connection. After that, the list and view combos and the cached
        ''' connection are cleared so that the next server call uses the new manager.
        ''' </summary>
        Private Sub ConnectionComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectionComboBox.SelectedIndexChanged
            Try
                If ConnectionComboBox.SelectedItem IsNot Nothing Then

                    If ConnectionComboBox.SelectedItem.ToString() = CreateSharepointConnection Then
                        ' Display the connection manager picker
                        Dim dtsDialog As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(Me._mServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)

                        If dtsDialog IsNot Nothing Then
                            Dim connectionCreated As ArrayList = dtsDialog.CreateConnection("SharePointTF")

                            ' Make sure a selection was made prior to closing the dialog box
                            If connectionCreated IsNot Nothing AndAlso connectionCreated.Count > 0 Then
                                'Set the connection
                                Dim connMgr As ConnectionManager = TryCast(connectionCreated(0), ConnectionManager)
                                SaveConnectionManager(connMgr, "SharePointTF", _mMetaData)
                                LoadConnectionManagers("SharePointTF", ConnectionComboBox, _mConnections, connMgr.ID, CreateSharepointConnection, False)
                                Return
                            Else
                                ' A new destination connection was not created, so reset the selected item in the drop-down list
                                ConnectionComboBox.SelectedIndex = 0
                                Return
                            End If
                        End If
                    End If
                    ' The SelectConnectionManager placeholder is never saved as a connection.
                    If Not ConnectionComboBox.SelectedItem.ToString() = SelectConnectionManager Then
                        SaveConnectionManager(GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString(), _mConnections), "SharePointTF", _mMetaData)
                    End If
                End If
                ListsComboBox.Properties.Items.Clear()
                ListsComboBox.SelectedItem = Nothing
                ViewsComboBox.Properties.Items.Clear()
                ViewsComboBox.SelectedItem = Nothing
                _mStaticConnection = Nothing
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing when the component has no SharePointTF connection. When the package is
        ''' in offline mode it throws, and callers turn that exception into a message before
        ''' returning.
        ''' </summary>
        Private Function GetSelectedConnectionManager() As ConnectionManager
            Dim connectionManager As ConnectionManager = GetConnectionManagerFromRuntimeConnection("SharePointTF", _mMetaData)
            If connectionManager IsNot Nothing Then
                If IsPackageInOfflineMode(connectionManager) Then
                    Throw New Exception("Package is in offline mode. Cannot create a connection to the sharepoint server.")
                End If
            End If
            Return connectionManager
        End Function


        ''' <summary>
        ''' Acquires and connects once through the selected manager's inner SharePoint connection
        ''' manager, then returns the same object until the connection combo changes. Without a
        ''' selected manager it throws "Please select a connection manager".
        ''' </summary>
        Private Function GetConnection() As ZENMEFEN.TaskFactory.SharePointConnection

            If _mStaticConnection Is Nothing Then
                If GetSelectedConnectionManager() Is Nothing Then
                    Throw New Exception("Please select a connection manager")
                End If
                _mStaticConnection = DirectCast(DirectCast(GetSelectedConnectionManager().InnerObject, ZENMEFEN.TaskFactory.SharepointConnectionManager.SharepointConnectionManager).AcquireConnection(Nothing), ZENMEFEN.TaskFactory.SharePointConnection)
                _mStaticConnection.Connect()
            End If

            Return _mStaticConnection
        End Function

        ''' <summary>
        ''' Refills the list combo from the server and enables the filter control. A failure is
        ''' shown as an error and the combo stays empty, because the items were cleared before the
        ''' fetch.
        ''' </summary>
        Private Sub LoadLists()
            ShowLoading(String.Empty, "Loading Sharepoint Lists...")
            Try
                FilterControl1.Enabled = True
                ListsComboBox.Properties.Items.Clear()
                Dim lists As List(Of String) = GetConnection().GetLists()
                For Each myList As String In lists
                    ListsComboBox.Properties.Items.Add(myList)
                Next
            Catch ex As Exception
                MessageHandler.ShowErrorMessage("Could not load lists: " & ex.Message, "Error", Nothing, False)
            Finally
                BaseForm.HideLoading()
            End Try
        End Sub

        ''' <summary>
        ''' Does nothing when no list is selected. Every view is cached in _mViews, but blank-named
        ''' views are left out of the combo. Views with the same name each appear, and GetViewID
        ''' later resolves a name to the first matching key. The selection is cleared afterwards.
        ''' </summary>
        Private Sub LoadViews()
            If ListsComboBox.SelectedIndex >= 0 Then
                ViewsComboBox.Properties.Items.Clear()
                'Two or more views of the same list can have the same view name.
                Dim views As Dictionary(Of String, String) = GetConnection().GetListViews(ListsComboBox.SelectedItem.ToString())
                _mViews = views
                For Each view As KeyValuePair(Of String, String) In views
                    If Not view.Value.Trim() = String.Empty Then
                        ViewsComboBox.Properties.Items.Add(view.Value)
                    End If
                Next
                ViewsComboBox.SelectedIndex = -1
            End If
        End Sub
        ''' <summary>
        ''' Rebuilds the rows only when forced or when none exist yet. A row starts checked when
        ''' some output column links to its external column's ID: external columns A (ID 5) and B
        ''' (ID 6) with one output column linked to 5 give A checked and B unchecked. Every rebuild
        ''' replaces the grid's data source, so earlier in-memory checks are dropped.
        ''' </summary>
        Private Sub LoadOutputRows(Optional forceRefresh As Boolean = False)
            If forceRefresh OrElse _mOutputRows Is Nothing Then
                _mOutputRows = New List(Of OutputRow)()
                Dim FieldIds = New List(Of Int32)()
                For Each column As IDTSOutputColumn100 In _mMetaData.OutputCollection(0).OutputColumnCollection
                    If column.ExternalMetadataColumnID > 0 Then
                        FieldIds.Add(column.ExternalMetadataColumnID)
                    End If
                Next
                For Each column As IDTSExternalMetadataColumn100 In _mMetaData.OutputCollection(0).ExternalMetadataColumnCollection
                    Dim row = New OutputRow()
                    row.Name = column.Name
                    row.IdentificationString = column.IdentificationString
                    row.DataType = column.DataType
                    row.IncludeInOutput = FieldIds.Contains(column.ID)
                    row.Description = column.Description
                    _mOutputRows.Add(row)
                Next
                GridControl1.DataSource = _mOutputRows
            End If
        End Sub
        Private Sub StepsListbox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles StepsListbox.SelectedIndexChanged
            ShowStep(CType(StepsListbox.SelectedIndex, StepsEnum))
        End Sub
        ''' <summary>
        ''' Entering the Filter step rebuilds the filter columns, so they match the columns
        ''' currently checked in the grid. The advanced CAML panel is shown over the filter only
        ''' while its checkbox is on.
        ''' </summary>
        Private Sub ShowStep(currentStep As StepsEnum)
            If currentStep = StepsEnum.Columns Then
                ColumnsPanel.Visible = True
                FilterPanel.Visible = False
                AdvancedCamlPanelControl.Visible = False
            Else
                AddFilterColumns()
                FilterPanel.Visible = True
                ColumnsPanel.Visible = False
                AdvancedCamlPanelControl.Visible = UseAdvancedCamlEditor.Checked
            End If

        End Sub
        ''' <summary>
        ''' Validation runs in order: connection, list, filters, and then, when attachments are
        ''' downloaded, a directory and an included row named exactly "ID". After that the
        ''' properties are written, the connection is saved by looking up the combo's display name
        ''' in the connections collection, and the output columns are synchronized. DialogResult OK
        ''' closes the form.
        ''' </summary>
        Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
            Try
                If ConnectionComboBox.SelectedItem.ToString() = SelectConnectionManager Then
                    MessageHandler.ShowMessage("Please select a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return
                End If
                If ListsComboBox.SelectedItem Is Nothing Then
                    MessageHandler.ShowMessage("Please select a list", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return
                End If

                If FilterControl1.FilterCriteria IsNot Nothing Then
                    Dim validationResult As String = ValidateFilters(FilterControl1.FilterCriteria)
                    If Not String.IsNullOrEmpty(validationResult) Then
                        MessageHandler.ShowMessage(validationResult, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        Return
                    End If
                End If

                If DownloadAttachmentsCheckbox.Checked Then
                    If String.IsNullOrEmpty(DownloadsDirectoryTextbox.Text.Trim()) Then
                        MessageHandler.ShowMessage("Please choose a directory to download attachments to.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        Return
                    End If
                    Dim idCol = (From item In _mOutputRows Where item.Name = "ID" AndAlso item.IncludeInOutput).FirstOrDefault()
                    If idCol Is Nothing Then
                        MessageHandler.ShowMessage("The option of 'Download Attachments' is selected which requires the 'ID' column to be included in the output.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        Return
                    End If
                End If
                SaveProperties()
                SaveConnectionManager(_mConnections(ConnectionComboBox.SelectedItem.ToString()), "SharePointTF", _mMetaData)
                SaveOutputColumns()

                DialogResult = DialogResult.OK
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try

        End Sub
        ''' <summary>
        ''' Writes every control's value to the component's custom properties and requires a
        ''' selected list. The view ID is looked up only when the package is not offline, and any
        ''' failure is ignored, so InputViewID keeps its earlier value. The filter is stored both as
        ''' criteria text, which LoadCustomProperties parses back, and as CAML. The advanced CAML is
        ''' stored without variable replacement.
        ''' </summary>
        Private Sub SaveProperties()
            _mMetaData.CustomPropertyCollection("InputList").Value = ListsComboBox.SelectedItem.ToString()
            If ViewsComboBox.SelectedItem IsNot Nothing Then
                _mMetaData.CustomPropertyCollection("InputView").Value = ViewsComboBox.SelectedItem.ToString()
                Try
                    If Not IsPackageInOfflineMode(GetSelectedConnectionManager()) Then
                        _mMetaData.CustomPropertyCollection("InputViewID").Value = GetViewID(ViewsComboBox.SelectedItem.ToString())
                    End If
                Catch
                End Try
            Else
                _mMetaData.CustomPropertyCollection("InputView").Value = String.Empty
            End If
            If FilterControl1.FilterCriteria IsNot Nothing Then
                _mMetaData.CustomPropertyCollection("FilterCriteria").Value = FilterControl1.FilterCriteria.ToString()
            Else
                _mMetaData.CustomPropertyCollection("FilterCriteria").Value = String.Empty
            End If
            ' Save the user interface options
            _mMetaData.CustomPropertyCollection("IsRecursive").Value = IncludeSubfoldersCheckbox.Checked
            _mMetaData.CustomPropertyCollection(Constants.IncludeHidden).Value = IncludeHiddenColumnsCheckbox.Checked
            _mMetaData.CustomPropertyCollection("RemoveIDsFromResults").Value = RemoveIdsFromResultsCheckbox.Checked
            Dim fullQuery As String = "<Query/>"
            If Not UseAdvancedCamlEditor.Checked Then
                Dim filterQuery As String = ConvertFilterToCaml(FilterControl1.FilterCriteria)
                If filterQuery.Length > 0 Then
                    fullQuery = String.Format("<Query><Where>{0}</Where></Query>", filterQuery)
                End If
            Else
                fullQuery = CamlSyntaxEditor.Document.Text
            End If
            _mMetaData.CustomPropertyCollection("InputQuery").Value = fullQuery
            _mMetaData.CustomPropertyCollection("Use Advanced Query").Value = UseAdvancedCamlEditor.Checked
            _mMetaData.CustomPropertyCollection("Extra Query Options").Value = QueryOptionsCamlSyntaxEditor.Document.Text

            _mMetaData.CustomPropertyCollection("Download Attachments").Value = DownloadAttachmentsCheckbox.Checked
            ' The directory is written only while downloads are on, so turning them off keeps the
            ' previously stored directory.
            If DownloadAttachmentsCheckbox.Checked Then
                _mMetaData.CustomPropertyCollection("Download Attachments Directory").Value = DownloadsDirectoryTextbox.Text
            End If
        End Sub

        ''' <summary>
        ''' A connection must be chosen first. Lists are fetched when the combo holds at most one
        ''' item, which is the saved list placed there at load, or when _mShouldRefreshLists is set.
        ''' The saved list is then selected again among the fetched items and the popup is opened.
        ''' </summary>
        Private Sub ListsComboBox_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ListsComboBox.Click
            If Not _isLoadingForm Then
                Try
                    ' If they do not have a connection selected, show a message.
                    If GetSelectedConnectionManager() Is Nothing Then
                        MessageHandler.ShowMessage("Please choose a connection", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        Return
                    End If
                Catch ex As Exception
                    MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return
                End Try

                Try
                    If ListsComboBox.Properties.Items.Count <= 1 OrElse _mShouldRefreshLists Then
                        _mShouldRefreshLists = False
                        LoadLists()
                        If Not String.IsNullOrEmpty(_mMetaData.CustomPropertyCollection("InputList").Value.ToString()) Then
                            ListsComboBox.SelectedItem = _mMetaData.CustomPropertyCollection("InputList").Value.ToString()
                        End If
                        ListsComboBox.ShowPopup()
                    End If
                Catch ex As Exception
                    MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Only a non-empty view selection triggers a refresh, so the clearing done by
        ''' ListsComboBox_SelectedIndexChanged does not fetch columns a second time.
        ''' </summary>
        Private Sub ViewsComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewsComboBox.SelectedIndexChanged
            If Not _isLoadingForm Then
                Try
                    If ViewsComboBox.SelectedItem IsNot Nothing Then
                        RefreshColumnsFromSharepoint()
                    End If
                Catch ex As Exception
                    MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' A connection and a list must be chosen first. Views are fetched when the combo holds at
        ''' most one item, the saved view is selected again, and the popup opens. HideLoading also
        ''' runs in Finally, so the loading indicator closes even when LoadViews throws.
        ''' </summary>
        Private Sub ViewsComboBox_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ViewsComboBox.Click
            Try
                ' If they do not have a connection selected, show a message.
                If GetSelectedConnectionManager() Is Nothing Then
                    MessageHandler.ShowMessage("Please choose a connection", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return
                End If
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return
            End Try

            ' The list field is required.
            If ListsComboBox.SelectedItem Is Nothing Then
                MessageHandler.ShowMessage("Please select a list", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return
            End If

            Try
                ' If items aren't already there, then load the list.
                If ViewsComboBox.Properties.Items.Count <= 1 Then
                    ShowLoading("Loading Sharepoint Views...", "")
                    LoadViews()
                    HideLoading()
                End If
                If Not String.IsNullOrEmpty(_mMetaData.CustomPropertyCollection("InputView").Value.ToString()) Then
                    ViewsComboBox.SelectedItem = _mMetaData.CustomPropertyCollection("InputView").Value.ToString()
                End If
                ViewsComboBox.ShowPopup()
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            Finally
                HideLoading()
            End Try
        End Sub
        Private Sub FilterControl1_FilterChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.FilterChangedEventArgs) Handles FilterControl1.FilterChanged
        End Sub
        ''' <summary>
        ''' Runs before the list value changes. When filters exist, the user is asked to confirm:
        ''' answering No cancels the change and keeps the current list, and answering Yes clears the
        ''' filters, since they refer to the old list's columns.
        ''' </summary>
        Private Sub ListsComboBox_EditValueChanging(ByVal sender As Object, ByVal e As ChangingEventArgs) Handles ListsComboBox.EditValueChanging
            If Not _isLoadingForm Then
                If FilterControl1.FilterCriteria IsNot Nothing Then
                    If MessageHandler.ShowMessage("Changing the list will remove filters. Do you want to continue?", "Are you sure?", MessageBoxButtons.YesNo, MessageBoxIcon.Information, Nothing) = Windows.Forms.DialogResult.No Then
                        e.Cancel = True
                    Else
                        RemoveFilters()
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' SaveProperties inside the refresh stores the new IncludeHidden value before the metadata
        ''' is reinitialized, so the columns returned reflect the checkbox.
        ''' </summary>
        Private Sub IncludeHiddenColumnsCheckbox_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles IncludeHiddenColumnsCheckbox.CheckedChanged
            If Not _isLoadingForm Then
                Try
                    RefreshColumnsFromSharepoint()
                Catch ex As Exception
                    MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' If getting the connection manager throws, as in offline mode, the message is shown and
        ''' the checkbox is forced back to unchecked.
        ''' </summary>
        Private Sub IncludeHiddenColumnsCheckbox_Click(sender As System.Object, e As System.EventArgs) Handles IncludeHiddenColumnsCheckbox.Click
            Try
                GetSelectedConnectionManager()
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                IncludeHiddenColumnsCheckbox.Checked = False
            End Try
        End Sub
        ''' <summary>
        ''' The directory box and its label are usable only while attachment downloads are on.
        ''' </summary>
        Private Sub DownloadAttachmentsCheckbox_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles DownloadAttachmentsCheckbox.CheckedChanged
            DownloadsDirectoryTextbox.Enabled = DownloadAttachmentsCheckbox.Checked
            DownloadFilesLabel.Enabled = DownloadAttachmentsCheckbox.Checked
        End Sub

        ''' <summary>
        ''' Cancelling the folder dialog leaves the current directory text as it is.
        ''' </summary>
        Private Sub DownloadsDirectoryTextbox_ButtonPressed(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DownloadsDirectoryTextbox.ButtonPressed
            Try
                Dim folderDialog As New FolderBrowserDialog()
                folderDialog.Description = "Attachments Directory"
                If folderDialog.ShowDialog() = DialogResult.OK Then
                    DownloadsDirectoryTextbox.Text = folderDialog.SelectedPath
                End If
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub
        ''' <summary>
        ''' The advanced panel covers FilterPanel minus the checkbox height and 10 px, so the
        ''' checkbox stays visible; with a 400 px panel and a 20 px checkbox the editor is 370 px
        ''' tall. The editor is seeded from the current filter only while empty, so typed CAML is
        ''' never overwritten. The seeded text is the bare condition that the non-advanced path
        ''' wraps in Query and Where.
        ''' </summary>
        Private Sub UseAdvancedCamlEditor_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles UseAdvancedCamlEditor.CheckedChanged
            AdvancedCamlPanelControl.Visible = UseAdvancedCamlEditor.Checked
            AdvancedCamlPanelControl.Left = FilterPanel.Left
            AdvancedCamlPanelControl.Top = FilterPanel.Top
            AdvancedCamlPanelControl.Width = FilterPanel.Width
            AdvancedCamlPanelControl.Height = FilterPanel.Height - (UseAdvancedCamlEditor.Height + 10)
            If String.IsNullOrEmpty(CamlSyntaxEditor.Document.Text) Then
                CamlSyntaxEditor.Document.Text = ConvertFilterToCaml(FilterControl1.FilterCriteria)
            End If
        End Sub


#End Region

    End Class
End Namespace
