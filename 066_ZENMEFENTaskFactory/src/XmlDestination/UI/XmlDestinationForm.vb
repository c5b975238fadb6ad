' Edits the settings of an Integration Services XML destination component and writes them back to
' its metadata. The constructor copies the component-level custom properties into the form
' controls, and the Load handler then builds a List(Of XmlDestinationRow) from the upstream
' virtual input and binds it to the grid. That bound list is the state every grid handler shares:
' the include checkboxes, the null-option popup and the up/down order buttons all change rows in
' it. The save button turns each row into a usage type and per-column custom properties, records
' every column's order as a small XML string, and stores the form settings. The preview tab writes
' three sample rows with XmlWriter from the same list and settings, so it shows unsaved edits.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.Text
Imports Alsing.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Data
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraGrid.Drawing
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports System.IO
Imports System.Xml


Namespace XmlDestination.UI
Public Class XmlDestinationForm

    Private VariableSelectionChanging As Integer = 0

    Private _SelectedConnections As Connections = Nothing
    Private _SelectedVariables As Variables = Nothing
    Private _MetaData As IDTSComponentMetaData100 = Nothing

    Private _Instance As CManagedComponentWrapper = Nothing
    Private _SelectedColumnsDataTable As DataTable = Nothing

    Private _ServiceProvider As IServiceProvider

    ''' <summary>
    ''' LoadExternalColumnMapping only does its work while this flag is False. The constructor sets
    ''' it True while it fills the lookups and combo boxes, then sets it back to False so the grid
    ''' can be built in Load.
    ''' </summary>
    Private _AllowSelectionEvents As Boolean = False

    Private _ExternalColumns As List(Of ExternalColumnMapping)

    Dim _wasPreviousOutputVariable As Boolean = False

    ''' <summary>
    ''' A check-edit repository item that the constructor creates and registers with the grid's
    ''' repository items.
    ''' </summary>
    Private _NullOptionFunctionCheckEdit As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit

    Const GENERATE_NEW_COLUMNS_VALUE As Integer = 9999

    Private GenericButtonClickResult As DialogResult

    ''' <summary>
    ''' Skin setup runs in its own Try whose failure is ignored, so a skin problem never stops the
    ''' form from opening. The loading indicator is shown before InitializeComponent and hidden in
    ''' the Finally, so it is dismissed even when reading the metadata fails.
    ''' </summary>
    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"

            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

        BaseForm.ShowLoading("DevExpress.XtraGrid", "")

        InitializeComponent()

        Try
            _SelectedConnections = connections
            _SelectedVariables = variables

            _MetaData = metaData

            _ServiceProvider = serviceProvider

            ' Loads only the XML syntax definition, with empty text. The preview tab fills in the
            ' text later on each visit.
            ControlsHelper.LoadSyntaxBox("", Me.SyntaxBoxControl1, "ZENMEFEN.TaskFactory.XML.syn", True, True)

            _AllowSelectionEvents = True

            ' Loads the managed component
            _Instance = metaData.Instantiate()

            ' Fills the grid's style lookup and the form's null-option and encoding lookups from
            ' their enums. Each lookup gets a prompt text for when nothing is chosen.
            Me.LoadComboBoxWithEnum(RepositoryItemLookUpEdit1, GetType(Enums.XmlDestinationColumnStyle), "Choose column style", "")
            BaseForm.LoadComboBoxWithEnum(Me.NullOptionLookupEdit, GetType(Enums.XmlDestinationNullOption), "Choose option")

            BaseForm.LoadComboBoxWithEnum(Me.OutputFormatEncodingLookupEdit, GetType(Enums.XmlDestinationOutputEncoding), "Choose encoding")

            ' Fills the connection combo box with the file connection managers. The create and
            ' select entries tested in OutputFileConnectionCombobox_SelectedIndexChanged and
            ' btnSave_Click are items of this list.
            LoadFileConnectionManagers(Me.OutputFileConnectionCombobox, _SelectedConnections, String.Empty, True)

            ' The two fixed entries go in first, at index 0 and index 1, ahead of the string
            ' variables. Index 0 is the placeholder that btnSave_Click rejects, and the handlers
            ' revert to it.
            Me.OutputFileConnectionVariablesComboBox.Properties.Items.Add(SelectNewVariable)
            Me.OutputFileConnectionVariablesComboBox.Properties.Items.Add(CreateNewVariable)
            LoadStringVariablesIntoComboBox(Me.OutputFileConnectionVariablesComboBox, String.Empty, _SelectedVariables)

            Me.OutputFileConnectionVariablesComboBox.SelectedIndex = 0

            ' The repository item is added by type name and cast to the concrete check-edit type.
            _NullOptionFunctionCheckEdit = DirectCast(GridControl1.RepositoryItems.Add("CheckEdit"), DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit)

            ' Back to False, so the Load handler's call to LoadExternalColumnMapping builds the
            ' grid.
            Me._AllowSelectionEvents = False

            ' Each property is read by name. A missing name throws and ends up in the error
            ' handler below, which leaves the remaining controls at their designer values.
            Dim customPropertyCollection As IDTSCustomPropertyCollection100 = _MetaData.CustomPropertyCollection

            'Populate general settings
            Me.OutputStoredInVariableCheckbox.Checked = Convert.ToBoolean(customPropertyCollection.Item("OutputPathStoredInVariable").Value)

            Me.RootDocumentElementNameTextbox.Text = customPropertyCollection.Item("DocumentElementName").Value.ToString

            Me.RootDocumentElementNamespaceTextbox.Text = customPropertyCollection.Item("DocumentElementNamespace").Value.ToString

            ' The stored value is cast straight into the encoding enum, so the lookup shows the
            ' saved choice.
            Me.OutputFormatEncodingLookupEdit.EditValue = CType(customPropertyCollection.Item("OutputEncoding").Value, Enums.XmlDestinationOutputEncoding)

            Me.RowElementNameTextbox.Text = customPropertyCollection.Item("ElementName").Value.ToString

            Me.RowElementNameSpaceTextbox.Text = customPropertyCollection.Item("ElementNamespace").Value.ToString


            Me.AddNewlineAfterEachRowCheckbox.Checked = Convert.ToBoolean(customPropertyCollection.Item("OutputElementNewline").Value)

            Me.AddNewNewLineAttributeCheckbox.Checked = Convert.ToBoolean(customPropertyCollection.Item("OutputAttributeNewline").Value)

            Me.IndentElementsCheckbox.Checked = Convert.ToBoolean(customPropertyCollection.Item("IndentElements").Value)

            Me.OutputXmlHeaderCheckbox.Checked = Convert.ToBoolean(customPropertyCollection.Item("OutputHeader").Value)

            Me.CleanCharactersCheckbox.Checked = Convert.ToBoolean(customPropertyCollection.Item("CleanCharacters").Value)
            ' In variable mode, OutputConnection holds a variable name. Otherwise the runtime
            ' connection named "ConnectionManager" holds a connection manager ID.
            If Me.OutputStoredInVariableCheckbox.Checked = True Then

                ' An empty stored name leaves the placeholder at index 0 selected.
                If Not String.IsNullOrEmpty(customPropertyCollection.Item("OutputConnection").Value.ToString()) Then
                    Me.OutputFileConnectionVariablesComboBox.SelectedItem = customPropertyCollection.Item("OutputConnection").Value
                End If

            Else

                ' The stored ID is resolved to a name through the package connections. An ID that
                ' no longer exists leaves the combo box at its default.
                Dim connectionID As String = _MetaData.RuntimeConnectionCollection.Item("ConnectionManager").ConnectionManagerID

                If _SelectedConnections.Contains(connectionID) = True Then
                    Me.OutputFileConnectionCombobox.SelectedItem = _SelectedConnections.Item(connectionID).Name

                End If

            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)

        Finally
            BaseForm.HideLoading()
        End Try

    End Sub

    ''' <summary>
    ''' Supplies a fixed help key. Values assigned to the property are ignored.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-xmldestination"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Only the variable combo box is toggled here. The connection combo box stays enabled in both
    ''' modes.
    ''' </summary>
    Private Sub OutputStoredInVariableCheckbox_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles OutputStoredInVariableCheckbox.CheckedChanged
        Me.OutputFileConnectionVariablesComboBox.Enabled = Me.OutputStoredInVariableCheckbox.Checked
    End Sub

    Private Sub NullOptionLookupEdit_EditValueChanged(sender As System.Object, e As System.EventArgs) Handles NullOptionLookupEdit.EditValueChanged


        ' The lookup's first column holds the enum value. The replacement textbox is editable only
        ' for Replace_Null_Value.
        If CInt(NullOptionLookupEdit.GetColumnValue(NullOptionLookupEdit.Properties.Columns.Item(0))) = Enums.XmlDestinationNullOption.Replace_Null_Value Then
            Me.ReplacementValueTextbox.Enabled = True

        Else
            Me.ReplacementValueTextbox.Enabled = False

        End If


    End Sub


    ''' <summary>
    ''' Rebuilds the grid's data source with one XmlDestinationRow per upstream virtual column, in
    ''' virtual input order. Included columns take their stored per-column properties. Ignored
    ''' columns get default values plus an order from the component's ColumnOrder property.
    ''' </summary>
    Private Sub LoadExternalColumnMapping()

        If _AllowSelectionEvents = False Then
            ' The old data source is cleared before rebuilding, so the grid never shows a
            ' half-built list.
            Me.GridControl1.DataSource = Nothing


            'Now load up the existing columns and their mappings in the grid            
            Dim input As IDTSInput100 = _MetaData.InputCollection.Item(0)
            Dim vInput As IDTSVirtualInput100 = input.GetVirtualInput()

            Dim ExternalColumnsList As New List(Of XmlDestinationRow)()
            For Each vColumn As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
                Dim row As New XmlDestinationRow()
                row.InputColumn = vColumn.Name
                ' A column counts as included when its usage type is anything other than ignored.
                ' This matches btnSave_Click, which sets included columns to read-only.
                row.IncludeInOutput = (vColumn.UsageType <> DTSUsageType.UT_IGNORED)
                row.LineageID = vColumn.LineageID

                ' Ignored columns keep Element as their style and no XmlName until they are
                ' included.
                row.Style = Enums.XmlDestinationColumnStyle.Element


                If vColumn.UsageType <> DTSUsageType.UT_IGNORED Then

                    ' Only included columns have an input column, so the lookup by lineage ID
                    ' happens in this branch alone.
                    Dim inputCol As IDTSInputColumn100 = input.InputColumnCollection.GetInputColumnByLineageID(vColumn.LineageID)

                    row.XmlName = inputCol.CustomPropertyCollection.Item("XmlName").Value.ToString


                    row.Style = CType(inputCol.CustomPropertyCollection.Item("Style").Value, Enums.XmlDestinationColumnStyle)
                    row.NullOption = CType(inputCol.CustomPropertyCollection.Item("NullOption").Value, Enums.XmlDestinationNullOption)
                    row.NullReplacementValue = inputCol.CustomPropertyCollection.Item("NullReplacementValue").Value.ToString

                    ' Included columns keep the order saved on their own OutputOrder property and
                    ' never consult ColumnOrder.
                    row.OutputOrder = Convert.ToInt32(inputCol.CustomPropertyCollection.Item("OutputOrder").Value)

                Else

                    ' The list under construction is passed in because the grid is not bound yet,
                    ' so GetMaxColumnOrderValue could not read it from the grid.
                    row.OutputOrder = GetOutputOrder(vColumn, ExternalColumnsList)


                End If

                ExternalColumnsList.Add(row)

            Next

            ' Binding the list makes it the shared data source read by every later grid handler,
            ' the preview and the save.
            Me.GridControl1.DataSource = ExternalColumnsList


        End If

    End Sub

    ''' <summary>
    ''' Looks up the column's saved order in the component's ColumnOrder XML, which btnSave_Click
    ''' writes with one row element per column. If there is no saved entry or no XML, the column is
    ''' placed after every row built so far.
    ''' </summary>
    Private Function GetOutputOrder(ByVal VirtualInputColumn As IDTSVirtualInputColumn100, ByVal CurrentDataSource As List(Of XmlDestinationRow)) As Integer
        Dim order As Integer

        Dim values As String = _MetaData.CustomPropertyCollection.Item("ColumnOrder").Value.ToString

        If Not String.IsNullOrEmpty(values) Then
            Dim XmlDoc As New System.Xml.XmlDocument()
            ' With no resolver, loading the stored XML does not fetch any external DTD or entity.
            XmlDoc.XmlResolver = Nothing
            XmlDoc.LoadXml(values)

            Dim xmlRow As System.Xml.XmlNode
            ' The XPath matches by lineage ID. For lineage ID 12 it selects a row with
            ' lineageid='12', and an entry such as order="3" gives 3.
            xmlRow = XmlDoc.SelectSingleNode("//rows/row[@lineageid='" & VirtualInputColumn.LineageID.ToString & "']")

            If xmlRow IsNot Nothing Then
                order = Convert.ToInt32(xmlRow.Attributes("order").Value)
            Else
                ' With rows already at orders 1 and 2, an unmatched column gets 3.
                order = GetMaxColumnOrderValue(CurrentDataSource) + 1
            End If

        Else
            order = GetMaxColumnOrderValue(CurrentDataSource) + 1

        End If

        Return order
    End Function

    ''' <summary>
    ''' Adds the five per-column properties with default values. btnSave_Click calls this right
    ''' after RemoveAll and then overwrites every value from the grid row, so the defaults here only
    ''' fill the gap between those steps.
    ''' </summary>
    Private Sub SetCustomProperties(ByVal column As IDTSInputColumn100)
        column.CustomPropertyCollection.[New]().Name = "XmlName"

        Dim styleProperty As IDTSCustomProperty100 = column.CustomPropertyCollection.[New]()
        styleProperty.Name = "Style"
        styleProperty.Value = Enums.XmlDestinationColumnStyle.Attribute

        ' Setting the type converter to the enum type lets property editors show the enum names
        ' for this value.
        styleProperty.TypeConverter = GetType(Enums.XmlDestinationColumnStyle).AssemblyQualifiedName

        Dim nullOption As IDTSCustomProperty100 = column.CustomPropertyCollection.[New]()
        nullOption.Name = "NullOption"
        nullOption.Value = Enums.XmlDestinationNullOption.Output_Empty
        nullOption.TypeConverter = GetType(Enums.XmlDestinationNullOption).AssemblyQualifiedName

        Dim replacementValueProperty As IDTSCustomProperty100 = column.CustomPropertyCollection.[New]()
        replacementValueProperty.Name = "NullReplacementValue"
        replacementValueProperty.Value = String.Empty

        Dim outputOrderProperty As IDTSCustomProperty100 = column.CustomPropertyCollection.[New]()
        outputOrderProperty.Name = "OutputOrder"
        ' This reads the bound grid list, not the metadata.
        outputOrderProperty.Value = GetMaxColumnOrderValue() + 1

    End Sub

    ''' <summary>
    ''' A change to the include checkbox in one cell is applied to every selected row, so a
    ''' multi-row selection can be toggled at once.
    ''' </summary>
    Private Sub IncludeInOutput_CheckedChanged(sender As Object, e As EventArgs) Handles RepositoryItemCheckEdit1.CheckStateChanged
        Try

            GridView1.BeginUpdate()

            Dim row As Int32() = Me.GridView1.GetSelectedRows()
            For i = 0 To row.Length - 1

                Dim rowHandle As Integer = row(i)
                Dim gridRow As XmlDestinationRow = DirectCast(Me.GridView1.GetRow(rowHandle), XmlDestinationRow)

                ' The sender is the in-place editor whose check state changed, and its new state
                ' decides the value for all selected rows.
                If Convert.ToBoolean(DirectCast(sender, CheckEdit).Checked) = True Then
                    gridRow.IncludeInOutput = True

                    ' Including a row resets its XML name to an encoded form of the column name.
                    ' For example, "First Name" becomes "First_x0020_Name", and any XmlName edited
                    ' earlier is replaced.
                    gridRow.XmlName = XmlConvert.EncodeLocalName(gridRow.InputColumn)

                Else

                    gridRow.IncludeInOutput = False

                End If

            Next

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)

        Finally
            ' EndUpdate sits in the Finally so the view is always unlocked after BeginUpdate, even
            ' when a row cast fails.
            GridView1.EndUpdate()
            GridView1.RefreshData()

        End Try

    End Sub

    ''' <summary>
    ''' Returns the largest OutputOrder in the given list, or in the bound grid list when none is
    ''' passed.
    ''' </summary>
    Private Function GetMaxColumnOrderValue(Optional CurrentDataSource As List(Of XmlDestinationRow) = Nothing) As Integer
        Try

            If CurrentDataSource Is Nothing Then
                CurrentDataSource = DirectCast(Me.GridControl1.DataSource, List(Of XmlDestinationRow))
            End If

            ' Starting from 0 means an empty list yields 0, so the first appended order is 1.
            Dim maxOrder As Integer = 0
            For Each row As XmlDestinationRow In CurrentDataSource
                If row.OutputOrder > maxOrder Then
                    maxOrder = row.OutputOrder
                End If

            Next

            Return maxOrder

        Catch ex As Exception
            ' Any failure, such as no list being bound yet, makes the result 0.
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Because the scan starts at 1, the result is never above 1. With orders 2, 3 and 4 it returns
    ''' 1, so no row equals the minimum, and the Up handler falls through to
    ''' GetPreviousColumnOrderValue.
    ''' </summary>
    Private Function GetMinimumColumnOrderValue() As Integer
        Try
            Dim CurrentDataSource As List(Of XmlDestinationRow) = DirectCast(Me.GridControl1.DataSource, List(Of XmlDestinationRow))

            Dim minOrder As Integer = 1

            For Each row As XmlDestinationRow In CurrentDataSource
                If row.OutputOrder < minOrder Then
                    minOrder = row.OutputOrder
                End If

            Next

            Return minOrder

        Catch ex As Exception
            Return 1

        End Try

    End Function

    ''' <summary>
    ''' Returns the row with the smallest OutputOrder above currentColumnOrderValue, or Nothing when
    ''' there is none. With orders 3 and 5 and a current value of 3, the row at 5 is returned. When
    ''' several rows share the matching value, the last one in list order wins.
    ''' </summary>
    Private Function GetNextonTheListColumnOrderValue(ByVal currentColumnOrderValue As Integer) As XmlDestinationRow

        Dim CurrentDataSource As List(Of XmlDestinationRow) = DirectCast(Me.GridControl1.DataSource, List(Of XmlDestinationRow))

        Dim selectedRow As XmlDestinationRow = Nothing

        Dim searchCriteria As Integer = Integer.MaxValue

        ' Every row is scanned whether or not it is included, so moving a column can swap its
        ' order with an excluded row.
        For Each row As XmlDestinationRow In CurrentDataSource
            If row.OutputOrder > currentColumnOrderValue Then
                If row.OutputOrder <= searchCriteria Then

                    searchCriteria = row.OutputOrder
                    selectedRow = row

                End If
            End If

        Next

        Return selectedRow

    End Function

    ''' <summary>
    ''' Mirror of GetNextonTheListColumnOrderValue. It matches the largest OutputOrder below
    ''' currentColumnOrderValue, the last match in list order wins, and otherwise it returns
    ''' Nothing.
    ''' </summary>
    Private Function GetPreviousColumnOrderValue(ByVal currentColumnOrderValue As Integer) As XmlDestinationRow

        Dim CurrentDataSource As List(Of XmlDestinationRow) = DirectCast(Me.GridControl1.DataSource, List(Of XmlDestinationRow))

        Dim selectedRow As XmlDestinationRow = Nothing

        Dim searchCriteria As Integer = Integer.MinValue

        For Each row As XmlDestinationRow In CurrentDataSource
            If row.OutputOrder < currentColumnOrderValue Then
                If row.OutputOrder >= searchCriteria Then

                    searchCriteria = row.OutputOrder
                    selectedRow = row
                End If

            End If

        Next

        Return selectedRow

    End Function

    ''' <summary>
    ''' Before the null-option popup opens, it is filled from the selected rows. Each selected row
    ''' overwrites the controls in turn, so the last selected row's values are the ones shown.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryPopUp(
        sender As Object,
        e As System.ComponentModel.CancelEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryPopUp

        'Load the null handling of the selected rows into the popup
        Dim selectedRow As Int32() = Me.GridView1.GetSelectedRows()
        For rowCount As Integer = 0 To selectedRow.Length - 1

            Dim rowHandle As Integer = selectedRow(rowCount)
            Dim gridRow As XmlDestinationRow = DirectCast(Me.GridView1.GetRow(rowHandle), XmlDestinationRow)

            NullOptionLookupEdit.EditValue = gridRow.NullOption
            ReplacementValueTextbox.Text = gridRow.NullReplacementValue
        Next

    End Sub

    ''' <summary>
    ''' CancelPopup closes the popup and discards its edit value. OwnerEdit is Nothing when no
    ''' editor owns the popup, so nothing happens in that case.
    ''' </summary>
    Private Sub CancelNullOptionPopup()
        If Me.PopupContainerControl1.OwnerEdit IsNot Nothing Then
            DirectCast(Me.PopupContainerControl1.OwnerEdit, DevExpress.XtraEditors.PopupContainerEdit).CancelPopup()
        End If
    End Sub

    ''' <summary>
    ''' ClosePopup closes the popup and accepts its edit value, unlike CancelPopup above.
    ''' </summary>
    Private Sub CloseNullOptionPopup()
        If Me.PopupContainerControl1.OwnerEdit IsNot Nothing Then
            DirectCast(Me.PopupContainerControl1.OwnerEdit, DevExpress.XtraEditors.PopupContainerEdit).ClosePopup()
        End If
    End Sub

    ''' <summary>
    ''' The popup values are copied to the rows before the popup closes. Exceptions from either step
    ''' are ignored.
    ''' </summary>
    Private Sub NullOkButton_Click(sender As Object, e As EventArgs) Handles NullOkButton.Click

        Try

            OnSaveAction()

            CloseNullOptionPopup()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub NullCancelButton_Click(sender As Object, e As EventArgs) Handles NullCancelButton.Click

        Try
            CancelNullOptionPopup()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies the popup's null option and replacement value to every selected grid row. The
    ''' replacement text is copied even when the option does not use it.
    ''' </summary>
    Public Sub OnSaveAction()


        Dim row As Int32() = Me.GridView1.GetSelectedRows()
        For i = 0 To row.Length - 1

            Dim rowHandle As Integer = row(i)
            Dim gridRow As XmlDestinationRow = DirectCast(Me.GridView1.GetRow(rowHandle), XmlDestinationRow)

            gridRow.NullOption = CType(NullOptionLookupEdit.EditValue, Enums.XmlDestinationNullOption)
            gridRow.NullReplacementValue = ReplacementValueTextbox.Text

        Next

        ' RefreshData redraws the popup cell text through QueryDisplayText.
        GridView1.RefreshData()

    End Sub

    ''' <summary>
    ''' Shows the enum description of the row's null option, instead of the raw value, in the popup
    ''' cell.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryDisplayText(sender As Object, e As DevExpress.XtraEditors.Controls.QueryDisplayTextEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryDisplayText
        Try
            If e.EditValue IsNot Nothing Then
                e.DisplayText = ZENMEFEN.TaskFactory.CommonMethods.GetEnumDescription(DirectCast(e.EditValue, System.Enum))
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Included rows are painted light green and all others white.
    ''' </summary>
    Private Sub GridView1_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        Dim view As DevExpress.XtraGrid.Views.Grid.GridView = DirectCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)

        ' Negative handles belong to special rows such as group rows, which have no
        ' XmlDestinationRow behind them.
        If e.RowHandle >= 0 Then
            Dim gridRow As XmlDestinationRow = DirectCast(view.GetRow(e.RowHandle), XmlDestinationRow)

            If gridRow.IncludeInOutput = True Then
                e.Appearance.BackColor = Color.LightGreen
            Else
                e.Appearance.BackColor = Color.White
            End If

        End If
    End Sub


    ''' <summary>
    ''' Checks that an output target is chosen, then writes each grid row to the input's usage types
    ''' and per-column properties. It then writes every form setting to the component-level
    ''' properties. Returning early on a missing target leaves the metadata unchanged and the form
    ''' open.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        Try
            ' Only the target for the active mode is checked. Variable mode does not require a
            ' connection manager, and connection mode does not require a variable.
            If Me.OutputStoredInVariableCheckbox.Checked = True Then
                If Me.OutputFileConnectionVariablesComboBox.SelectedItem.ToString = SelectNewVariable Then
                    Dim dgr As DialogResult = MessageHandler.ShowMessage("You must select a variable for the output file", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                End If
            Else
                If Me.OutputFileConnectionCombobox.SelectedItem.ToString = SelectConnectionManager Then
                    MessageHandler.ShowMessage("You must select a connection manager for the output file", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                End If
            End If


            Dim currentDataSource As List(Of XmlDestinationRow) = DirectCast(Me.GridControl1.DataSource, List(Of XmlDestinationRow))

            Dim input As IDTSInput100 = _MetaData.InputCollection.Item(0)
            Dim vInput As IDTSVirtualInput100 = input.GetVirtualInput()

            ' The order of every row is collected here, for example <rows><row lineageid="12"
            ' order="3"></row></rows>. GetOutputOrder reads it back when the form is reopened.
            Dim columnOrderBuilder As StringBuilder = New StringBuilder()
            columnOrderBuilder.Append("<rows>")

            For Each row As XmlDestinationRow In currentDataSource
                ' Each grid row is matched to its upstream column by lineage ID, so column renames
                ' upstream do not break the mapping.
                Dim virtualCol As IDTSVirtualInputColumn100 = vInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(row.LineageID)
                ' Setting the usage type to read-only is what creates the input column fetched on
                ' the next lines.
                If row.IncludeInOutput = True Then

                    'Set Usage Type
                    vInput.SetUsageType(virtualCol.LineageID, DTSUsageType.UT_READONLY)

                    Dim colInput As IDTSInputColumn100
                    colInput = input.InputColumnCollection.GetInputColumnByLineageID(virtualCol.LineageID)

                    ' Removing all properties and recreating them leaves each included column with
                    ' exactly the five named properties, whatever it held before.
                    colInput.CustomPropertyCollection.RemoveAll()
                    SetCustomProperties(colInput)

                    colInput.CustomPropertyCollection("XmlName").Value = row.XmlName


                    colInput.CustomPropertyCollection("Style").Value = row.Style
                    colInput.CustomPropertyCollection("NullOption").Value = row.NullOption
                    colInput.CustomPropertyCollection("NullReplacementValue").Value = row.NullReplacementValue
                    colInput.CustomPropertyCollection("OutputOrder").Value = row.OutputOrder

                Else
                    ' A failure while ignoring the column or clearing its properties is discarded,
                    ' so the loop goes on with the next row.
                    Try
                        Dim useType As Integer
                        useType = vInput.SetUsageType(virtualCol.LineageID, DTSUsageType.UT_IGNORED)

                        Dim colInput As IDTSInputColumn100
                        colInput = input.InputColumnCollection.GetInputColumnByLineageID(virtualCol.LineageID)

                        colInput.CustomPropertyCollection.RemoveAll()

                    Catch

                    End Try

                End If
                ' Ignored rows are written too, so their chosen order survives a reopen even
                ' though they have no OutputOrder property of their own.
                columnOrderBuilder.AppendFormat("<row lineageid=""" & row.LineageID & """ order=""" & row.OutputOrder & """></row>")

            Next

            columnOrderBuilder.Append("</rows>")

            ' On a modal form, setting the result closes the form once this handler returns, after
            ' the property writes below.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK


            _MetaData.CustomPropertyCollection.Item("DocumentElementName").Value = Me.RootDocumentElementNameTextbox.Text

            _MetaData.CustomPropertyCollection.Item("DocumentElementNamespace").Value = Me.RootDocumentElementNamespaceTextbox.Text

            _MetaData.CustomPropertyCollection.Item("ElementName").Value = Me.RowElementNameTextbox.Text

            _MetaData.CustomPropertyCollection.Item("ElementNamespace").Value = Me.RowElementNameSpaceTextbox.Text

            _MetaData.CustomPropertyCollection.Item("OutputPathStoredInVariable").Value = OutputStoredInVariableCheckbox.Checked
            _MetaData.CustomPropertyCollection.Item("OutputEncoding").Value = Me.OutputFormatEncodingLookupEdit.EditValue

            _MetaData.CustomPropertyCollection.Item("OutputElementNewline").Value = Me.AddNewlineAfterEachRowCheckbox.Checked
            _MetaData.CustomPropertyCollection.Item("OutputAttributeNewline").Value = Me.AddNewNewLineAttributeCheckbox.Checked

            _MetaData.CustomPropertyCollection.Item("IndentElements").Value = Me.IndentElementsCheckbox.Checked
            _MetaData.CustomPropertyCollection.Item("OutputHeader").Value = Me.OutputXmlHeaderCheckbox.Checked

            _MetaData.CustomPropertyCollection.Item("CleanCharacters").Value = Me.CleanCharactersCheckbox.Checked
            _MetaData.CustomPropertyCollection.Item("ColumnOrder").Value = columnOrderBuilder.ToString()

            ' The connection mapping is written whenever a real manager is selected, even when the
            ' output path comes from a variable.
            If Me.OutputFileConnectionCombobox.SelectedItem.ToString <> SelectConnectionManager Then
                Dim connectionID As String = _SelectedConnections.Item(Me.OutputFileConnectionCombobox.SelectedItem).ID


                'Create a mapping to the connectionmanager
                _MetaData.RuntimeConnectionCollection.Item("ConnectionManager").ConnectionManagerID = connectionID
            End If


            ' The variable name is stored only in variable mode. In connection mode
            ' OutputConnection keeps its previous value.
            If Me.OutputStoredInVariableCheckbox.Checked = True Then
                _MetaData.CustomPropertyCollection.Item("OutputConnection").Value = Me.OutputFileConnectionVariablesComboBox.SelectedItem.ToString
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)

        End Try

    End Sub


    ''' <summary>
    ''' Handles the create entries in the connection list. It asks the designer's connection service
    ''' to create a FILE or FLATFILE connection manager, then reloads the list with the new manager
    ''' selected.
    ''' </summary>
    Private Sub OutputFileConnectionCombobox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles OutputFileConnectionCombobox.SelectedIndexChanged
        Try

            Dim connectorToCreate As String = String.Empty


            ' The selection can become Nothing while the list is being reloaded, so that case
            ' returns at once.
            If OutputFileConnectionCombobox.SelectedItem Is Nothing Then

                Return

            Else

                ' Ordinary connection names match neither case and leave connectorToCreate empty,
                ' so no service call is made for them.
                Select Case OutputFileConnectionCombobox.SelectedItem.ToString
                    Case CreateLocalFileConnectionManager
                        connectorToCreate = "FILE"
                    Case CreateLocalFlatfileConnectionManager
                        connectorToCreate = "FLATFILE"

                End Select

            End If

            If connectorToCreate.Length > 0 Then
                Dim service As Design.IDtsConnectionService = TryCast(Me._ServiceProvider.GetService(GetType(Design.IDtsConnectionService)), Design.IDtsConnectionService)
                If service IsNot Nothing Then
                    ' The service returns the created managers, and only the first one is used.
                    Dim createdConnections As System.Collections.ArrayList = service.CreateConnection(connectorToCreate)
                    If createdConnections.Count > 0 Then
                        Dim cm As ConnectionManager = TryCast(createdConnections.Item(0), ConnectionManager)
                        If cm IsNot Nothing Then

                            ' Reloading the list changes the selection again. The new name is not
                            ' a create entry, so that nested event does nothing, and Return skips
                            ' the reset below.
                            LoadFileConnectionManagers(OutputFileConnectionCombobox, _SelectedConnections, cm.Name, True)

                            Return
                        End If
                    End If
                    ' If creation is cancelled or yields no connection manager, the selection
                    ' returns to the placeholder at index 0.
                    OutputFileConnectionCombobox.SelectedIndex = 0
                End If

            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)

        End Try
    End Sub

    ''' <summary>
    ''' Handles the create-variable entry. The user is prompted for a new String variable in the
    ''' User namespace, with a suggested name, and the list is reloaded with it selected.
    ''' </summary>
    Private Sub OutputFileConnectionVariablesComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles OutputFileConnectionVariablesComboBox.SelectedIndexChanged

        Try

            If OutputFileConnectionVariablesComboBox.SelectedItem Is Nothing Then

                Exit Sub
            Else

                If OutputFileConnectionVariablesComboBox.SelectedItem.ToString = CreateNewVariable Then
                    ' With a Nothing container, the variable service decides the scope of the new
                    ' variable.
                    Dim varService As Design.IDtsVariableService = TryCast(Me._ServiceProvider.GetService(GetType(Design.IDtsVariableService)), Design.IDtsVariableService)
                    Dim container As DtsContainer = Nothing
                    'Get variable that was created
                    Dim newVariable As Variable = varService.PromptAndCreateVariable(Me, container, "OutputFilePath", "User", GetType(System.String))
                    ' A cancelled prompt returns Nothing, and the selection goes back to the
                    ' placeholder so the create entry is not left selected.
                    If newVariable IsNot Nothing Then

                        LoadStringVariablesIntoComboBox(OutputFileConnectionVariablesComboBox, newVariable.Name, _SelectedVariables)
                    Else
                        OutputFileConnectionVariablesComboBox.SelectedIndex = 0
                    End If
                End If

            End If


        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)

        End Try

    End Sub

    ''' <summary>
    ''' Builds the grid once the form is shown. It needs an attached input because
    ''' LoadExternalColumnMapping and the preview both read input 0.
    ''' </summary>
    Private Sub XmlDestinationForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            If _MetaData.InputCollection.Count = 0 Then

                MessageHandler.ShowMessage("You must attach an input to this component", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                ' The form closes with Cancel, so the caller sees the dialog as not accepted and
                ' no metadata has been written.
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
                Return
            End If

            Me.TaskNameLabel.Text = "Xml Destination"
            Me.TaskDescriptionLabel.Text = "Configure the properties below to output data to Xml"
            Me.IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("XMLDestination_small"), System.Drawing.Image)

            ' The flag was reset to False in the constructor, so this call builds and binds the
            ' grid.
            LoadExternalColumnMapping()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)

        End Try
    End Sub

    ''' <summary>
    ''' The preview is generated again on each visit to its tab, so it always reflects the current
    ''' unsaved grid and settings.
    ''' </summary>
    Private Sub XtraTabControl1_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControl1.SelectedPageChanged
        Try
            If XtraTabControl1.SelectedTabPage Is PreviewTab Then
                ControlsHelper.LoadSyntaxBox(GeneratePreviewText(), Me.SyntaxBoxControl1, "",
                                             False, False)
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)

        End Try
    End Sub

    ''' <summary>
    ''' Comparison for List.Sort that orders rows by ascending OutputOrder. For example, rows at 4
    ''' and 2 are compared as 4 against 2, so the row at 2 comes first.
    ''' </summary>
    Private Shared Function OrderMyItems(ByVal first As XmlDestinationRow, ByVal second As XmlDestinationRow) As Integer
        Dim OutputOrder As Integer = first.OutputOrder
        Return OutputOrder.CompareTo(second.OutputOrder)
    End Function

    ''' <summary>
    ''' Writes three identical sample rows as XML into memory, using the current form settings and
    ''' grid rows, and returns the text. Any error shows a message and returns an empty string.
    ''' </summary>
    Private Function GeneratePreviewText() As String
        Try
            Dim dataSource As List(Of XmlDestinationRow) = DirectCast(Me.GridControl1.DataSource, List(Of XmlDestinationRow))

            ' Work on a copy of the list so that sorting it does not disturb the rows bound to the grid
            Dim listOfColumns As New List(Of XmlDestinationRow)(dataSource)

            Dim writerSettings As New System.Xml.XmlWriterSettings()
            writerSettings.NewLineChars = Environment.NewLine
            ' The two newline checkboxes map onto XmlWriterSettings here. NewLineOnAttributes has
            ' effect only when Indent is True.
            writerSettings.Indent = Me.IndentElementsCheckbox.Checked
            writerSettings.NewLineOnAttributes = Me.AddNewNewLineAttributeCheckbox.Checked

            ' The encoding controls both the declaration and the bytes written, and the text is
            ' decoded from those bytes below.
            writerSettings.Encoding = GetCurrentXmlOutputEncoding()

            writerSettings.OmitXmlDeclaration = Not OutputXmlHeaderCheckbox.Checked
            ' CloseOutput False keeps the memory stream open after writer.Close, so the text can
            ' be read back from it.
            writerSettings.CloseOutput = False

            Dim writerMemoryStream As New MemoryStream()
            Dim writer As XmlWriter = XmlWriter.Create(writerMemoryStream, writerSettings)

            writer.WriteStartDocument()
            writer.WriteStartElement(Me.RootDocumentElementNameTextbox.Text, Me.RootDocumentElementNamespaceTextbox.Text)
            ' Row newlines are written by hand only when indenting is off. When indenting is on,
            ' the writer breaks lines itself.
            If AddNewlineAfterEachRowCheckbox.Checked = True Then
                If IndentElementsCheckbox.Checked = False Then
                    writer.WriteString(vbCrLf)
                End If

            End If


            ' Runs 0 to 2, so the preview always shows three rows.
            For i As Integer = 0 To 2
                If Not String.IsNullOrEmpty(Me.RowElementNameSpaceTextbox.Text) Then
                    writer.WriteStartElement(Me.RowElementNameTextbox.Text, Me.RowElementNameSpaceTextbox.Text)

                Else
                    writer.WriteStartElement(Me.RowElementNameTextbox.Text)

                End If
                ' Sorting by OutputOrder makes the preview follow the order set with the up/down
                ' buttons.
                listOfColumns.Sort(AddressOf OrderMyItems)

                'Write out all attributes first before writing the columns
                For Each col As XmlDestinationRow In listOfColumns
                    If col.IncludeInOutput Then
                        ' XmlWriter needs a start tag's attributes before any child content, so
                        ' attribute-style columns are written in a first pass and elements in a
                        ' second.
                        If col.Style = Enums.XmlDestinationColumnStyle.Attribute Then
                            writer.WriteStartAttribute(col.XmlName)
                            writer.WriteValue(GetDummyData(col.InputColumn))
                            writer.WriteEndAttribute()
                        End If

                    End If


                Next

                For Each col As XmlDestinationRow In listOfColumns
                    If col.IncludeInOutput Then
                        If col.Style <> Enums.XmlDestinationColumnStyle.Attribute Then
                            ' Each element style writes the same sample value in a different way:
                            ' as escaped text, as a CDATA section, or raw inside an xmldata
                            ' element.
                            If col.Style = Enums.XmlDestinationColumnStyle.Element Then

                                writer.WriteStartElement(col.XmlName)
                                writer.WriteValue(GetDummyData(col.InputColumn))
                                writer.WriteEndElement()

                            ElseIf col.Style = Enums.XmlDestinationColumnStyle.Element_With_CData Then
                                writer.WriteStartElement(col.XmlName)
                                writer.WriteCData(GetDummyData(col.InputColumn))
                                writer.WriteEndElement()

                            ElseIf col.Style = Enums.XmlDestinationColumnStyle.Element_With_XMLData Then
                                writer.WriteStartElement(col.XmlName)
                                ' WriteRaw writes its text without escaping, so the sample value
                                ' appears verbatim inside the xmldata wrapper.
                                writer.WriteRaw("<xmldata>" & GetDummyData(col.InputColumn) & "</xmldata>")
                                writer.WriteEndElement()
                            End If

                        End If

                    End If
                Next

                writer.WriteEndElement()
                If AddNewlineAfterEachRowCheckbox.Checked = True Then
                    If IndentElementsCheckbox.Checked = False Then
                        writer.WriteString(vbCrLf)
                    End If
                End If
            Next

            writer.WriteEndElement()

            writer.WriteEndDocument()


            ' Closing the writer flushes everything buffered into the stream before it is rewound.
            writer.Close()

            writerMemoryStream.Position = 0  ' Reset the stream


            ' StreamReader detects a byte order mark at the start of the stream, so text written
            ' as UTF-16 or UTF-32 is decoded correctly.
            Dim reader As New StreamReader(writerMemoryStream)
            Dim previewText As String = reader.ReadToEnd()
            writerMemoryStream.Close()

            Return previewText

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Returns a sample value for a column based on its upstream data type, looked up by column
    ''' name. Unlisted types, and any failed lookup, give "Test".
    ''' </summary>
    Private Function GetDummyData(ByVal columnName As String) As String

        Dim _dummyData As String = Nothing

        Dim _VirtualInput As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInput100 = _MetaData.InputCollection.Item(0).GetVirtualInput()

        Try

            Select Case _VirtualInput.VirtualInputColumnCollection.Item(columnName).DataType


                ' Every integer width gets the same sample "100".
                Case Wrapper.DataType.DT_I2, Wrapper.DataType.DT_I4, Wrapper.DataType.DT_I1, _
                Wrapper.DataType.DT_I8

                    _dummyData = "100"

                Case Wrapper.DataType.DT_BOOL
                    _dummyData = "0"

                Case Wrapper.DataType.DT_IMAGE

                    ' Binary image data is shown as base64 text. The four bytes of "test" encode
                    ' to "dGVzdA==".
                    _dummyData = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("test"))


                Case Wrapper.DataType.DT_TEXT, Wrapper.DataType.DT_NTEXT

                    _dummyData = "Test"


                Case Wrapper.DataType.DT_DBTIMESTAMP

                    ' Timestamps use the current time, and GUIDs are new each time, so these
                    ' sample values change on every visit to the preview.
                    _dummyData = DateTime.Now.ToString


                Case Wrapper.DataType.DT_GUID
                    _dummyData = Guid.NewGuid().ToString

                Case Else
                    _dummyData = "Test"

            End Select

        Catch ex As Exception
            ' The error is shown once per failed value, so a bad column name can raise the message
            ' for every sample row.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)

            _dummyData = "Test"
        End Try


        Return _dummyData

    End Function

    ''' <summary>
    ''' Maps the encoding chosen in the lookup to a .NET Encoding. Anything not listed, including no
    ''' choice, falls back to UTF-8.
    ''' </summary>
    Private Function GetCurrentXmlOutputEncoding() As System.Text.Encoding

        Dim xmlEncoding As System.Text.Encoding

        Select Case CType(Me.OutputFormatEncodingLookupEdit.EditValue, Enums.XmlDestinationOutputEncoding)
            Case Enums.XmlDestinationOutputEncoding.Unicode
                xmlEncoding = System.Text.Encoding.Unicode


            Case Enums.XmlDestinationOutputEncoding.ASCII
                xmlEncoding = System.Text.Encoding.ASCII


            Case Enums.XmlDestinationOutputEncoding.UTF32
                xmlEncoding = System.Text.Encoding.UTF32


            Case Enums.XmlDestinationOutputEncoding.UTF8
                xmlEncoding = System.Text.Encoding.UTF8


            Case Else
                xmlEncoding = System.Text.Encoding.UTF8


        End Select

        Return xmlEncoding

    End Function

    ''' <summary>
    ''' Moves the first selected row up or down by swapping its OutputOrder with the nearest row
    ''' above or below. The grid then refreshes to show the swapped values.
    ''' </summary>
    Private Sub OutputOrderButtons_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemButtonEdit1.ButtonClick
        Try

            ' Only the first selected row moves. With no selection, indexing the empty array
            ' throws, and the catch below shows the message.
            Dim seletedRowHandle As Integer = Me.GridView1.GetSelectedRows()(0)
            Dim gridRow As XmlDestinationRow = DirectCast(Me.GridView1.GetRow(seletedRowHandle), XmlDestinationRow)


            If e.Button.Tag.ToString = "Up" Then

                Dim currentOutputOrderValue As Integer = gridRow.OutputOrder

                ' The row cannot move up when it already holds the minimum. See
                ' GetMinimumColumnOrderValue for why rows starting above 1 are not caught here.
                If currentOutputOrderValue = GetMinimumColumnOrderValue() Then
                    Return

                End If

                ' With rows at 2 and 5 and this row at 5, the row at 2 is found. This row becomes
                ' 2 and the other becomes 5.
                Dim previousRow As XmlDestinationRow = GetPreviousColumnOrderValue(currentOutputOrderValue)

                If previousRow IsNot Nothing Then
                    gridRow.OutputOrder = previousRow.OutputOrder
                    previousRow.OutputOrder = currentOutputOrderValue

                End If

            Else

                Dim currentOutputOrderValue As Integer = gridRow.OutputOrder

                ' The row cannot move down when it already holds the largest order.
                If currentOutputOrderValue = GetMaxColumnOrderValue() Then
                    Return

                End If

                ' Duplicate orders are never swapped with each other, because the search takes
                ' only values strictly above the current one.
                Dim nextRow As XmlDestinationRow = GetNextonTheListColumnOrderValue(currentOutputOrderValue)

                If nextRow IsNot Nothing Then
                    gridRow.OutputOrder = nextRow.OutputOrder
                    nextRow.OutputOrder = currentOutputOrderValue

                End If

            End If

            Me.GridView1.RefreshData()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)


        End Try


    End Sub

    ''' <summary>
    ''' Draws a select-all checkbox in the header of the first visible column, on top of the default
    ''' header painting.
    ''' </summary>
    Private Sub GridView1_CustomDrawColumnHeader(sender As Object, e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs) Handles GridView1.CustomDrawColumnHeader
        Try

            If e.Column IsNot Nothing Then

                If e.Column.VisibleIndex = 0 Then

                    ' The box sits 3 pixels in from the header's top-left corner and is 12 by 12.
                    ' GridView1_MouseUp tests the same rectangle.
                    Dim chBounds As New Rectangle(e.Bounds.Left + 3, e.Bounds.Top + 3, 12, 12)

                    Dim args As DevExpress.XtraGrid.Drawing.GridColumnInfoArgs = e.Info
                    ' A caption starting within 30 pixels of the left edge is shifted 15 pixels
                    ' right, so it does not overlap the checkbox.
                    If args.CaptionRect.Left < 30 Then
                        args.CaptionRect = New Rectangle(New Point(args.CaptionRect.Left + 15, args.CaptionRect.Top), args.CaptionRect.Size)
                    End If

                    ' The default header is painted first, and the checkbox is drawn over it.
                    e.Painter.DrawObject(args)

                    DrawCheckBox(e.Graphics, RepositoryItemCheckEdit1, chBounds, CheckBoxAppearState(GridView1))

                    ' Marking the event handled stops the grid from painting the header again over
                    ' the checkbox.
                    e.Handled = True

                End If

            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message)


        End Try


    End Sub

    ''' <summary>
    ''' True only when the list is not empty and every row is included. With 3 of 4 rows included it
    ''' returns False, and with no rows it returns False.
    ''' </summary>
    Private Function CheckBoxAppearState(ByVal view As GridView) As Boolean

        Dim allVisibleItemsChecked As Boolean
        Dim source As List(Of XmlDestinationRow) = DirectCast(Me.GridControl1.DataSource, List(Of XmlDestinationRow))

        Dim selectedColumn As List(Of XmlDestinationRow) = source.FindAll(Function(x) x.IncludeInOutput = True)
        If selectedColumn.Count > 0 Then
            If selectedColumn.Count = source.Count Then
                allVisibleItemsChecked = True
            Else
                allVisibleItemsChecked = False

            End If
        Else
            allVisibleItemsChecked = False

        End If


        Return allVisibleItemsChecked

    End Function

    ''' <summary>
    ''' A click inside the header checkbox area toggles all rows. When every row is included, all
    ''' are excluded; otherwise all are included.
    ''' </summary>
    Private Sub GridView1_MouseUp(sender As Object, e As MouseEventArgs) Handles GridView1.MouseUp

        Dim ptClick As New Point(e.X, e.Y)

        Dim hit As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = GridView1.CalcHitInfo(ptClick)
        ' Only clicks on a column header are handled, not clicks on cells.
        If hit.Column IsNot Nothing AndAlso hit.HitTest = DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitTest.Column Then
            Dim view As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo = CType(hit.Column.View.GetViewInfo(), DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo)
            Dim ci As GridColumnInfoArgs = view.ColumnsInfo(hit.Column)

            If ci IsNot Nothing Then

                ' This rectangle is built the same way as the one drawn in
                ' GridView1_CustomDrawColumnHeader, so the clickable area matches the painted box.
                Dim chBounds As Rectangle = New Rectangle(ci.Bounds.Left + 3, ci.Bounds.Top + 3, 12, 12)
                If chBounds.Contains(ptClick) Then
                    If CheckBoxAppearState(GridView1) = True Then
                        ModifyRowCheckBoxState(False)
                    Else
                        ModifyRowCheckBoxState(True)

                    End If

                    GridView1.RefreshData()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets IncludeInOutput on every row. Each row left included gets a new encoded XmlName and a
    ''' new order at the end of the list.
    ''' </summary>
    Private Sub ModifyRowCheckBoxState(includeRows As Boolean)

        Dim source As List(Of XmlDestinationRow) = DirectCast(Me.GridControl1.DataSource, List(Of XmlDestinationRow))
        For Each row As XmlDestinationRow In source
            If row.IncludeInOutput <> includeRows Then
                row.IncludeInOutput = includeRows
            End If

            If row.IncludeInOutput = True Then
                row.XmlName = XmlConvert.EncodeLocalName(row.InputColumn)

                ' Setting the order to 0 first keeps the row's old value out of the maximum. Rows
                ' at 1, 2 and 3 become 4, 5 and 6 in list order.
                row.OutputOrder = 0

                row.OutputOrder = GetMaxColumnOrderValue() + 1

            End If

        Next

    End Sub

    ''' <summary>
    ''' Newline-on-attributes is available only while indenting is on, and newline-after-row only
    ''' while it is off, matching how GeneratePreviewText uses them.
    ''' </summary>
    Private Sub IndentElementsCheckbox_CheckedChanged(sender As Object, e As EventArgs) Handles IndentElementsCheckbox.CheckedChanged
        Me.AddNewNewLineAttributeCheckbox.Enabled = Me.IndentElementsCheckbox.Checked

        Me.AddNewlineAfterEachRowCheckbox.Enabled = Not Me.IndentElementsCheckbox.Checked

        ' Turning indenting off also clears newline-on-attributes, so a value hidden behind a
        ' disabled checkbox is not saved.
        If Me.IndentElementsCheckbox.Checked = False Then
            Me.AddNewNewLineAttributeCheckbox.Checked = False

        End If
    End Sub


End Class
End Namespace
