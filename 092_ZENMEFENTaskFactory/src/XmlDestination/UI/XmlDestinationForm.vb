' Provides the design-time editor for an SSIS pipeline component that writes its input rows out as
' XML. The constructor fills the option controls and output-target selectors from the component's
' custom properties. The Load event then builds one grid row per virtual input column of the first
' input. The ordering, check-all, null-option popup, preview and save code all read and change
' that same bound List(Of XmlDestinationRow) in place. btnSave_Click writes the list back as input
' columns with per-column custom properties, plus a ColumnOrder XML string, so even excluded
' columns keep their place between editor sessions. The preview tab renders three sample rows
' through an XmlWriter using the chosen formatting.
Imports ZENMEFEN.TaskFactory.UI.ControlsHelper
Imports Microsoft.DataWarehouse.Interfaces
Imports System.Xml
Imports System.IO
Imports ZENMEFEN.TaskFactory.UI
Imports ZENMEFEN.TaskFactory.Component
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Design

Namespace XmlDestination.UI
Public Class XmlDestinationForm
    Inherits MappedColumnsBaseForm

#Region "Fields"
    Private mCurrentFieldCount As Integer = 0
    Private mConnections As Microsoft.SqlServer.Dts.Runtime.Connections = Nothing
    Private mVariables As Microsoft.SqlServer.Dts.Runtime.Variables = Nothing
    Private mMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 = Nothing
    Private mDesignTimeComponent As Microsoft.SqlServer.Dts.Pipeline.Wrapper.CManagedComponentWrapper = Nothing
    Private mDestinationMetaDataTable As DataTable = Nothing
    Private mServiceProvider As IServiceProvider
    ''' <summary>
    ''' True only while the constructor fills its controls (set before the enum loads, cleared
    ''' before the metadata values are read); LoadInputColumns does nothing while it is set.
    ''' </summary>
    Private isLoadingForm As Boolean = False
    Private mMappings As List(Of ExternalColumnMapping)
    Private isLoadingDropdown As Boolean = False
    ''' <summary>
    ''' Repository check editor created in the constructor; it is used only to paint the select-all
    ''' box in the first column header.
    ''' </summary>
    Private checkEdit As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Private Const DEFAULT_ORDER As Integer = 9999
    Private PopupDlgResult As DialogResult
#End Region

    ''' <summary>
    ''' Returns a fixed help key; the setter discards any value, so the key cannot be changed from
    ''' outside.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-xmldestination"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

#Region "Constructor"
    Public Sub New(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)

        ' This call is required by the Windows Form Designer.

        Try
            ' Skin setup sits in an empty Catch so that a skinning failure does not stop the
            ' editor from opening.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()

        Catch ex As Exception

        End Try
        ' The loading indicator is shown before InitializeComponent and hidden in the Finally
        ' block below, so it closes even when reading the metadata throws.
        ShowLoading("DevExpress.XtraGrid", "")
        InitializeComponent()

        Try

            mConnections = connections
            mVariables = variables
            mMetaData = metaData
            mServiceProvider = serviceProvider


            LoadSyntaxBox("", Me.SyntaxBoxControl1, "ZENMEFEN.TaskFactory.XML.syn", True, True)
            ' Guards LoadInputColumns while the lookups are filled, since filling them can raise
            ' change events.
            isLoadingForm = True
            mDesignTimeComponent = mMetaData.Instantiate
            Me.LoadComboBoxWithEnum(Me.RepositoryItemLookUpEdit1, GetType(Enums.XmlDestinationColumnStyle), "Choose column style", "")
            BaseForm.LoadComboBoxWithEnum(Me.NullOptionLookupEdit, GetType(Enums.XmlDestinationNullOption), "Choose option")

            BaseForm.LoadComboBoxWithEnum(Me.OutputFormatEncodingLookupEdit, GetType(Enums.XmlDestinationOutputEncoding), "Choose encoding")
            LoadFileConnectionManagers(Me.OutputFileConnectionCombobox, mConnections, String.Empty, True)
            ' The two fixed entries are added before the variables so that index 0 is the
            ' select-a-variable placeholder; btnSave_Click refuses to save while it is selected in
            ' variable mode.
            Me.OutputFileConnectionVariablesComboBox.Properties.Items.Add(SelectNewVariable)
            Me.OutputFileConnectionVariablesComboBox.Properties.Items.Add(CreateNewVariable)
            LoadStringVariablesIntoComboBox(Me.OutputFileConnectionVariablesComboBox, String.Empty, mVariables)
            Me.OutputFileConnectionVariablesComboBox.SelectedIndex = 0

            checkEdit = Me.GridControl1.RepositoryItems.Add("CheckEdit")
            isLoadingForm = False

            ' Load metadata properties
            Me.OutputStoredInVariableCheckbox.Checked = Convert.ToBoolean(mMetaData.CustomPropertyCollection.Item("OutputPathStoredInVariable").Value)
            Me.RootDocumentElementNameTextbox.Text = mMetaData.CustomPropertyCollection.Item("DocumentElementName").Value.ToString
            Me.RootDocumentElementNamespaceTextbox.Text = mMetaData.CustomPropertyCollection.Item("DocumentElementNamespace").Value.ToString
            ' The stored encoding is an integer, so it is cast back to the enum so the lookup edit
            ' can match one of the enum items it was loaded with.
            Me.OutputFormatEncodingLookupEdit.EditValue = CType(CInt(mMetaData.CustomPropertyCollection.Item("OutputEncoding").Value), Enums.XmlDestinationOutputEncoding)
            Me.RowElementNameTextbox.Text = mMetaData.CustomPropertyCollection.Item("ElementName").Value.ToString
            Me.RowElementNameSpaceTextbox.Text = mMetaData.CustomPropertyCollection.Item("ElementNamespace").Value.ToString
            Me.AddNewlineAfterEachRowCheckbox.Checked = Convert.ToBoolean(mMetaData.CustomPropertyCollection.Item("OutputElementNewline").Value)
            Me.AddNewNewLineAttributeCheckbox.Checked = Convert.ToBoolean(mMetaData.CustomPropertyCollection.Item("OutputAttributeNewline").Value)
            Me.IndentElementsCheckbox.Checked = Convert.ToBoolean(mMetaData.CustomPropertyCollection.Item("IndentElements").Value)
            Me.OutputXmlHeaderCheckbox.Checked = Convert.ToBoolean(mMetaData.CustomPropertyCollection.Item("OutputHeader").Value)
            Me.CleanCharactersCheckbox.Checked = Convert.ToBoolean(mMetaData.CustomPropertyCollection.Item("CleanCharacters").Value)

            ' Only one output target is restored. In variable mode it is the stored variable name;
            ' otherwise it is the runtime connection named ConnectionManager, and only if that ID
            ' still exists in the package connections.
            If (Me.OutputStoredInVariableCheckbox.Checked) Then
                If Not String.IsNullOrEmpty(mMetaData.CustomPropertyCollection.Item("OutputConnection").Value.ToString()) Then
                    Me.OutputFileConnectionVariablesComboBox.SelectedItem = mMetaData.CustomPropertyCollection.Item("OutputConnection").Value
                End If

            Else
                Dim connID As String = mMetaData.RuntimeConnectionCollection.Item("ConnectionManager").ConnectionManagerID
                If mConnections.Contains(connID) Then
                    Me.OutputFileConnectionCombobox.SelectedItem = mConnections(connID).Name
                End If

            End If


        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        Finally
            BaseForm.HideLoading()
        End Try
    End Sub
#End Region

#Region "Source Events"
    ''' <summary>
    ''' Enables the variable picker only while the output path comes from a variable; the connection
    ''' combo is not touched here.
    ''' </summary>
    Private Sub OutputStoredInVariableCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OutputStoredInVariableCheckbox.CheckedChanged
        Me.OutputFileConnectionVariablesComboBox.Enabled = Me.OutputStoredInVariableCheckbox.Checked
    End Sub

    Private Sub NullOptionLookupEdit_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NullOptionLookupEdit.EditValueChanged
        ' Reads the first column of the selected lookup item as the enum value. Only ReplaceValue
        ' lets the user type a replacement, and a disabled textbox keeps any text it already had.
        If CInt(Me.NullOptionLookupEdit.GetColumnValue(Me.NullOptionLookupEdit.Properties.Columns(0))) = Enums.XmlDestinationNullOption.ReplaceValue Then
            Me.ReplacementValueTextbox.Enabled = True
        Else
            Me.ReplacementValueTextbox.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid list from every virtual input column of the first input. Columns already
    ''' in use take their XML name, style, null handling and order from the input column's custom
    ''' properties. Ignored columns keep Element style and take their order from the ColumnOrder XML
    ''' or from the next free number.
    ''' </summary>
    Private Sub LoadInputColumns()
        If Not isLoadingForm Then
            GridControl1.DataSource = Nothing
            Dim input As IDTSInput100 = mMetaData.InputCollection.Item(0)
            Dim virtualInput As IDTSVirtualInput100 = input.GetVirtualInput
            Dim mList As New List(Of XmlDestinationRow)

            For Each column As IDTSVirtualInputColumn100 In virtualInput.VirtualInputColumnCollection
                Dim row As New XmlDestinationRow
                row.InputColumn = column.Name
                ' Any usage type other than ignored counts as included, so both read-only and
                ' read-write columns show as checked.
                row.IncludeInOutput = Not (column.UsageType = DTSUsageType.UT_IGNORED)
                row.LineageID = column.LineageID
                row.Style = Enums.XmlDestinationColumnStyle.Element
                If Not column.UsageType = DTSUsageType.UT_IGNORED Then
                    ' The properties are read by name and are expected to have been written by
                    ' btnSave_Click; if one is missing the lookup throws, and the Load handler
                    ' shows the error.
                    Dim inputColumn As IDTSInputColumn100 = input.InputColumnCollection.GetInputColumnByLineageID(column.LineageID)
                    row.XmlName = inputColumn.CustomPropertyCollection("XmlName").Value.ToString
                    row.Style = CInt(inputColumn.CustomPropertyCollection("Style").Value)
                    row.NullOption = CInt(inputColumn.CustomPropertyCollection("NullOption").Value)
                    row.NullReplacementValue = inputColumn.CustomPropertyCollection("NullReplacementValue").Value.ToString
                    row.OutputOrder = Convert.ToInt32(inputColumn.CustomPropertyCollection("OutputOrder").Value)

                Else
                    ' mList is passed in because the grid has no data source yet, so the fallback
                    ' order is computed against the rows built so far.
                    row.OutputOrder = GetOutputOrderFromVirtualColumn(column, mList)
                End If

                mList.Add(row)

            Next

            GridControl1.DataSource = mList
        End If

    End Sub

    ''' <summary>
    ''' Looks up the column's saved order by lineage ID in the ColumnOrder property, which
    ''' btnSave_Click writes as a rows element holding one row element per column. Example: if
    ''' ColumnOrder lists lineage ID 57 at order 3, column 57 gets 3. A column that is not listed,
    ''' added after rows at orders 1 and 2, gets 3.
    ''' </summary>
    Private Function GetOutputOrderFromVirtualColumn(ByVal vColumn As IDTSVirtualInputColumn100, ByVal rows As List(Of XmlDestinationRow)) As Integer
        Dim columnOrder As String = mMetaData.CustomPropertyCollection("ColumnOrder").Value.ToString
        If Not String.IsNullOrEmpty(columnOrder) Then
            Dim doc As New XmlDocument
            ' The resolver is cleared so that loading the stored string cannot pull in external
            ' resources.
            doc.XmlResolver = Nothing
            doc.LoadXml(columnOrder)

            ' The lineage ID is an integer, so concatenating it into the XPath always yields a
            ' plain numeric literal inside the quotes.
            Dim columnNode As XmlNode = doc.SelectSingleNode("//rows/row[@lineageid='" + vColumn.LineageID.ToString + "']")
            If columnNode IsNot Nothing Then
                Return Convert.ToInt32(columnNode.Attributes("order").Value)
            End If
        End If
        ' Also reached when ColumnOrder is empty, as it is before the first save.
        Return GetMaxOutputOrder(rows) + 1
    End Function

    ''' <summary>
    ''' Creates the five per-column properties read back by LoadInputColumns: XmlName, Style,
    ''' NullOption, NullReplacementValue and OutputOrder. btnSave_Click calls this after RemoveAll
    ''' and then overwrites every value from the grid row, so these defaults are only the starting
    ''' values.
    ''' </summary>
    Private Sub AddCustomInputColumnProperties(ByVal column As IDTSInputColumn100)

        column.CustomPropertyCollection.[New]().Name = "XmlName"

        Dim customProperty As IDTSCustomProperty100 = column.CustomPropertyCollection.[New]()
        customProperty.Name = "Style"
        customProperty.Value = CType(Enums.XmlDestinationColumnStyle.Attribute, Enums.XmlDestinationColumnStyle)
        ' The assembly-qualified enum type name is stored as the type converter so the designer
        ' can show the value as that enum.
        customProperty.TypeConverter = GetType(Enums.XmlDestinationColumnStyle).AssemblyQualifiedName

        customProperty = column.CustomPropertyCollection.[New]()
        customProperty.Name = "NullOption"
        customProperty.Value = CType(Enums.XmlDestinationNullOption.LeaveAsNull, Enums.XmlDestinationNullOption)
        customProperty.TypeConverter = GetType(Enums.XmlDestinationNullOption).AssemblyQualifiedName

        customProperty = column.CustomPropertyCollection.[New]()
        customProperty.Name = "NullReplacementValue"
        customProperty.Value = String.Empty

        customProperty = column.CustomPropertyCollection.[New]()
        customProperty.Name = "OutputOrder"
        ' With no argument, GetMaxOutputOrder reads the grid's list; btnSave_Click replaces this
        ' value with the row's own order right after the call.
        customProperty.Value = GetMaxOutputOrder() + 1

    End Sub


    ''' <summary>
    ''' Applies the clicked checkbox state to every selected grid row, not only the row whose box
    ''' changed. Checking a row also resets its XmlName to the column name encoded with
    ''' XmlConvert.EncodeLocalName, so "Order Date" becomes "Order_x0020_Date" and any name typed
    ''' earlier is replaced.
    ''' </summary>
    Private Sub RepositoryItemCheckEdit1_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RepositoryItemCheckEdit1.CheckStateChanged
        Try
            ' BeginUpdate is paired with EndUpdate in the Finally block so the view is not left
            ' frozen if a row cast throws.
            GridView1.BeginUpdate()

            Dim rows As Integer() = GridView1.GetSelectedRows()
            For Each vRow As Integer In rows
                Dim row As XmlDestinationRow = GridView1.GetRow(vRow)
                If Convert.ToBoolean(CType(sender, DevExpress.XtraEditors.CheckEdit).Checked) Then
                    row.IncludeInOutput = True
                    row.XmlName = XmlConvert.EncodeLocalName(row.InputColumn)
                Else
                    row.IncludeInOutput = False
                End If

            Next
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        Finally
            GridView1.EndUpdate()
            GridView1.RefreshData()
        End Try
    End Sub


    ''' <summary>
    ''' Returns the highest OutputOrder in the given list, or in the grid's list when none is
    ''' passed. Starting at 0 means an empty list gives 0, and any failure, such as no data source,
    ''' also gives 0, so callers that add 1 get 1 as the next order.
    ''' </summary>
    Private Function GetMaxOutputOrder(Optional ByVal rows As List(Of XmlDestinationRow) = Nothing) As Integer
        Try
            If (rows Is Nothing) Then
                rows = CType(Me.GridControl1.DataSource, List(Of XmlDestinationRow))
            End If
            Dim max As Integer = 0
            For Each row As XmlDestinationRow In rows
                If (row.OutputOrder > max) Then
                    max = row.OutputOrder
                End If
            Next

            Return max
        Catch
            Return 0
        End Try
    End Function


    ''' <summary>
    ''' Returns the smallest order among the grid rows that is at or below 1, or 1 when no row is
    ''' lower; a failure also gives 1. The move-up handler compares against this value to stop at
    ''' the top.
    ''' </summary>
    Private Function GetMinOutputOrder() As Integer
        Try
            Dim rows As List(Of XmlDestinationRow) = CType(Me.GridControl1.DataSource, List(Of XmlDestinationRow))
            Dim min As Integer = 1
            For Each row As XmlDestinationRow In rows
                If (row.OutputOrder < min) Then
                    min = row.OutputOrder
                End If
            Next

            Return min
        Catch
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Used by the move-down button to find the row to swap with. Example: with rows at orders 1, 2
    ''' and 5 and currentOrder 2, the row at 5 is returned.
    ''' </summary>
    Private Function GetNextRowInOutputOrder(ByVal currentOrder As Integer) As XmlDestinationRow
        Dim rows As List(Of XmlDestinationRow) = CType(Me.GridControl1.DataSource, List(Of XmlDestinationRow))
        Dim rowToReturn As XmlDestinationRow = Nothing
        ' maxOrder starts at Integer.MaxValue and shrinks to the best candidate found so far.
        ' Because the test uses <=, when two rows share an order the later one in the list wins.
        Dim maxOrder As Integer = Integer.MaxValue
        For Each row As XmlDestinationRow In rows
            ' The row with the smallest order above currentOrder is returned, so a gap in the
            ' orders is skipped. Nothing is returned only when no row comes later.
            If (row.OutputOrder > currentOrder AndAlso row.OutputOrder <= maxOrder) Then
                maxOrder = row.OutputOrder
                rowToReturn = row
            End If
        Next
        Return rowToReturn
    End Function

    ''' <summary>
    ''' Used by the move-up button. Example: with rows at orders 1, 4 and 6 and currentOrder 6, the
    ''' row at 4 is returned.
    ''' </summary>
    Private Function GetPreviousRowInOutputOrder(ByVal currentOrder As Integer) As XmlDestinationRow
        Dim rows As List(Of XmlDestinationRow) = CType(Me.GridControl1.DataSource, List(Of XmlDestinationRow))
        Dim rowToReturn As XmlDestinationRow = Nothing
        ' This mirrors GetNextRowInOutputOrder. The row with the largest order below currentOrder
        ' is returned, so a gap below the current row is skipped.
        Dim minOrder As Integer = Integer.MinValue
        For Each row As XmlDestinationRow In rows
            ' With >=, a tie between rows at the same lower order also goes to the later row in
            ' the list.
            If (row.OutputOrder < currentOrder AndAlso row.OutputOrder >= minOrder) Then
                minOrder = row.OutputOrder
                rowToReturn = row
            End If
        Next
        Return rowToReturn
    End Function

    ''' <summary>
    ''' Before the null-option popup opens, fills its editors from the selected rows; when several
    ''' rows are selected, the last one's values are the ones shown.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryPopUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryPopUp
        Dim rows As Integer() = GridView1.GetSelectedRows()
        For Each i As Integer In rows
            Dim row As XmlDestinationRow = GridView1.GetRow(i)

            ' Assigning EditValue raises NullOptionLookupEdit_EditValueChanged, which enables or
            ' disables the replacement textbox to match.
            Me.NullOptionLookupEdit.EditValue = row.NullOption
            Me.ReplacementValueTextbox.Text = row.NullReplacementValue
        Next
    End Sub

    Private Sub CancelPopup()
        ' OwnerEdit is checked so the cancel is skipped when no editor currently hosts the popup
        ' container.
        If Me.PopupContainerControl1.OwnerEdit IsNot Nothing Then
            DirectCast(PopupContainerControl1.OwnerEdit, DevExpress.XtraEditors.PopupBaseEdit).CancelPopup()
        End If
    End Sub

    Private Sub ClosePopup()
        ' Same guard as CancelPopup; ClosePopup does not copy values itself, which is why
        ' OnSaveAction runs first.
        If Me.PopupContainerControl1.OwnerEdit IsNot Nothing Then
            DirectCast(PopupContainerControl1.OwnerEdit, DevExpress.XtraEditors.PopupBaseEdit).ClosePopup()
        End If
    End Sub


    ''' <summary>
    ''' If OnSaveAction throws, ClosePopup is not reached, so the popup stays open and the exception
    ''' is swallowed.
    ''' </summary>
    Private Sub NullOkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NullOkButton.Click
        Try
            OnSaveAction()
            ClosePopup()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub NullCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NullCancelButton.Click
        Try
            CancelPopup()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Copies the popup's null option and replacement text to every selected row, so one edit can
    ''' apply to several columns at once; RefreshData then redraws the grid so the new values show.
    ''' </summary>
    Public Sub OnSaveAction()

        Dim rows As Integer() = GridView1.GetSelectedRows()
        For Each i As Integer In rows
            Dim row As XmlDestinationRow = GridView1.GetRow(i)
            row.NullOption = Me.NullOptionLookupEdit.EditValue
            row.NullReplacementValue = Me.ReplacementValueTextbox.Text

        Next

        Me.GridView1.RefreshData()
    End Sub


    ''' <summary>
    ''' Shows the enum's description rather than its name in the popup cell. A value that fails the
    ''' cast to Enum leaves the default text in place.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.QueryDisplayTextEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryDisplayText
        Try
            If e.EditValue IsNot Nothing Then
                e.DisplayText = CommonMethods.GetEnumDescription(CType(e.EditValue, [Enum]))
            End If
        Catch ex As Exception


        End Try
    End Sub

    ''' <summary>
    ''' Included columns are painted light green, others white.
    ''' </summary>
    Private Sub GridView1_RowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        Dim view As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)

        ' Negative row handles are not data rows and have no XmlDestinationRow behind them, so
        ' only non-negative handles are colored.
        If e.RowHandle >= 0 Then
            If (CType(view.GetRow(e.RowHandle), XmlDestinationRow).IncludeInOutput) Then
                e.Appearance.BackColor = Color.LightGreen
            Else
                e.Appearance.BackColor = Color.White
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates the output target, then writes every grid row back to the first input. Included
    ''' columns become read-only input columns with freshly created custom properties, and excluded
    ''' ones are set to ignored. Each row's order, included or not, is added to the ColumnOrder XML
    ''' so an excluded column returns to its place the next time the editor loads.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            If OutputStoredInVariableCheckbox.Checked Then

                ' The placeholder means no variable was picked, so saving stops here before any
                ' metadata is changed.
                If OutputFileConnectionVariablesComboBox.SelectedItem.ToString = SelectNewVariable Then
                    MessageHandler.ShowMessage("You must select a variable for the output file", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Return
                End If
            Else
                If OutputFileConnectionCombobox.SelectedItem.ToString = SelectConnectionManager Then
                    MessageHandler.ShowMessage("You must select a connection manager for the output file", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Return
                End If
            End If

            Dim rows As List(Of XmlDestinationRow) = CType(Me.GridControl1.DataSource, List(Of XmlDestinationRow))


            'Get the column information
            Dim input As IDTSInput100 = mMetaData.InputCollection.Item(0)
            Dim virtualInput As IDTSVirtualInput100 = input.GetVirtualInput

            'append this to our custom property
            Dim columnOrder As New System.Text.StringBuilder
            columnOrder.Append("<rows>")

            For Each row As XmlDestinationRow In rows
                Dim vColumn As IDTSVirtualInputColumn100 = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(row.LineageID)
                If row.IncludeInOutput Then
                    ' Setting a non-ignored usage type adds the input column if it is missing,
                    ' which is why the next line can fetch it by lineage ID.
                    virtualInput.SetUsageType(vColumn.LineageID, DTSUsageType.UT_READONLY)
                    Dim column As IDTSInputColumn100 = input.InputColumnCollection.GetInputColumnByLineageID(vColumn.LineageID)
                    ' Existing properties are removed and recreated so the column ends up with
                    ' exactly the five expected properties, whatever it carried before.
                    column.CustomPropertyCollection.RemoveAll()
                    AddCustomInputColumnProperties(column)
                    column.CustomPropertyCollection.Item("XmlName").Value = row.XmlName
                    column.CustomPropertyCollection.Item("Style").Value = row.Style
                    column.CustomPropertyCollection.Item("NullOption").Value = row.NullOption
                    column.CustomPropertyCollection.Item("NullReplacementValue").Value = row.NullReplacementValue
                    column.CustomPropertyCollection.Item("OutputOrder").Value = row.OutputOrder
                Else
                    Try
                        ' Setting UT_IGNORED removes the input column, so the lookup after it can
                        ' throw; the empty Catch covers that case and columns that were never in
                        ' use.
                        virtualInput.SetUsageType(vColumn.LineageID, DTSUsageType.UT_IGNORED)
                        Dim column As IDTSInputColumn100 = input.InputColumnCollection.GetInputColumnByLineageID(vColumn.LineageID)
                        column.CustomPropertyCollection.RemoveAll()
                    Catch
                    End Try


                End If
                ' Example: lineage ID 57 at order 3 appends a row element with lineageid "57" and
                ' order "3".
                columnOrder.AppendFormat("<row lineageid=""" & row.LineageID & """ order=""" & row.OutputOrder & """></row>")
            Next
            columnOrder.Append("</rows>")
            Me.DialogResult = DialogResult.OK

            'Save metadata properties
            mMetaData.CustomPropertyCollection.Item("DocumentElementName").Value = Me.RootDocumentElementNameTextbox.Text
            mMetaData.CustomPropertyCollection.Item("DocumentElementNamespace").Value = Me.RootDocumentElementNamespaceTextbox.Text
            mMetaData.CustomPropertyCollection.Item("ElementName").Value = Me.RowElementNameTextbox.Text
            mMetaData.CustomPropertyCollection.Item("ElementNamespace").Value = Me.RowElementNameSpaceTextbox.Text
            mMetaData.CustomPropertyCollection.Item("OutputPathStoredInVariable").Value = Me.OutputStoredInVariableCheckbox.Checked
            mMetaData.CustomPropertyCollection.Item("OutputEncoding").Value = Me.OutputFormatEncodingLookupEdit.EditValue
            mMetaData.CustomPropertyCollection.Item("OutputElementNewline").Value = Me.AddNewlineAfterEachRowCheckbox.Checked
            mMetaData.CustomPropertyCollection.Item("OutputAttributeNewline").Value = Me.AddNewNewLineAttributeCheckbox.Checked
            mMetaData.CustomPropertyCollection.Item("IndentElements").Value = Me.IndentElementsCheckbox.Checked
            mMetaData.CustomPropertyCollection.Item("OutputHeader").Value = Me.OutputXmlHeaderCheckbox.Checked
            mMetaData.CustomPropertyCollection.Item("CleanCharacters").Value = Me.CleanCharactersCheckbox.Checked
            mMetaData.CustomPropertyCollection.Item("ColumnOrder").Value = columnOrder.ToString

            ' The connection ID is written whenever a real connection manager is selected, even in
            ' variable mode, so both targets can be stored at the same time.
            If Not (OutputFileConnectionCombobox.SelectedItem.ToString = SelectConnectionManager) Then
                mMetaData.RuntimeConnectionCollection.Item("ConnectionManager").ConnectionManagerID = mConnections(Me.OutputFileConnectionCombobox.SelectedItem).ID
            End If


            ' The variable name is written only in variable mode; otherwise the previous
            ' OutputConnection value is left as it was.
            If (Me.OutputStoredInVariableCheckbox.Checked) Then
                mMetaData.CustomPropertyCollection.Item("OutputConnection").Value = Me.OutputFileConnectionVariablesComboBox.SelectedItem.ToString()
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub


    ''' <summary>
    ''' Choosing one of the create entries opens the package connection dialog for a FILE or
    ''' FLATFILE manager. A created manager is reloaded into the list and selected by name, and a
    ''' cancelled dialog returns the combo to index 0. Any other selection needs no action here.
    ''' </summary>
    Private Sub OutputFileConnectionCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OutputFileConnectionCombobox.SelectedIndexChanged
        Try
            Dim connectionType As String = String.Empty
            If OutputFileConnectionCombobox.SelectedItem Is Nothing Then Exit Sub

            If OutputFileConnectionCombobox.SelectedItem.ToString = CreateLocalFileConnectionManager Then
                connectionType = "FILE"
            ElseIf OutputFileConnectionCombobox.SelectedItem.ToString = CreateLocalFlatfileConnectionManager Then
                connectionType = "FLATFILE"
            End If

            If (connectionType.Length > 0) Then
                Dim connSvc As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)

                If connSvc IsNot Nothing Then
                    'This displays the UI for the connection item selected
                    Dim list As System.Collections.ArrayList = connSvc.CreateConnection(connectionType)
                    If list.Count > 0 Then
                        Dim connection As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = TryCast(list(0), Microsoft.SqlServer.Dts.Runtime.ConnectionManager)
                        If connection IsNot Nothing Then
                            ' Reloading with the new name raises this handler again, but that item
                            ' is not a create entry, so nothing more happens.
                            LoadFileConnectionManagers(OutputFileConnectionCombobox, mConnections, connection.Name, True)
                            Exit Sub
                        End If

                    End If
                    OutputFileConnectionCombobox.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Choosing the create entry prompts for a new String variable in the User namespace, with
    ''' OutputFilePath as the suggested name. A created variable is reloaded into the list and
    ''' selected; a cancelled prompt goes back to the placeholder at index 0.
    ''' </summary>
    Private Sub OutputFileConnectionVariablesComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OutputFileConnectionVariablesComboBox.SelectedIndexChanged
        Try
            If OutputFileConnectionVariablesComboBox.SelectedItem Is Nothing Then Exit Sub
            If OutputFileConnectionVariablesComboBox.SelectedItem.ToString = CreateNewVariable Then
                Dim container As DtsContainer = Nothing
                Dim service As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService = TryCast(mServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)
                Dim newVariable As Variable = service.PromptAndCreateVariable(Me, container, "OutputFilePath", "User", GetType(String))
                If newVariable IsNot Nothing Then
                    LoadStringVariablesIntoComboBox(Me.OutputFileConnectionVariablesComboBox, newVariable.Name, mVariables)
                Else
                    OutputFileConnectionVariablesComboBox.SelectedIndex = 0
                End If

            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

#End Region

#Region "Form Events"

    Private Sub XmlDestinationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The grid is built here rather than in the constructor. Without an input there are no
            ' columns to map, so the form closes with Cancel instead.
            If mMetaData.InputCollection.Count = 0 Then
                MessageHandler.ShowMessage("You must attach an input to this component", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
            Else
                Me.TaskNameLabel.Text = "Xml Destination"
                Me.TaskDescriptionLabel.Text = "Configure the properties below to output data to Xml"
                Me.IconPictureBox.Image = My.Resources.ResourceManager.GetObject("XMLDestination_small")
                LoadInputColumns()
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
#End Region

#Region "Preview Methods/Controls"
    ''' <summary>
    ''' The sample XML is rebuilt every time the Preview tab is selected, so it reflects the current
    ''' grid and formatting options.
    ''' </summary>
    Private Sub XtraTabControl1_SelectedPageChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControl1.SelectedPageChanged
        Try
            ' Sync up the preview text with the column information
            If Me.XtraTabControl1.SelectedTabPage Is Me.PreviewTab Then

                LoadSyntaxBox(GetSampleXML, Me.SyntaxBoxControl1, "", False, False)
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Comparison passed to List.Sort for ascending OutputOrder; List.Sort is not stable, so rows
    ''' with equal orders keep no fixed relative order.
    ''' </summary>
    Private Shared Function CompareColumnsByOrder(ByVal row1 As XmlDestinationRow, ByVal row2 As XmlDestinationRow) As Integer
        Return row1.OutputOrder.CompareTo(row2.OutputOrder)
    End Function

    ''' <summary>
    ''' Writes a root element with three identical sample rows into a MemoryStream using the form's
    ''' current settings, then reads the stream back as a string. Within each row, attribute-style
    ''' columns come first, then element, CDATA and raw XmlData columns, each group in OutputOrder.
    ''' On error a message is shown and an empty string is returned, so the preview is blank.
    ''' </summary>
    Private Function GetSampleXML() As String
        Try

            Dim rows As List(Of XmlDestinationRow) = CType(Me.GridControl1.DataSource, List(Of XmlDestinationRow))
            Dim clonedRows As List(Of XmlDestinationRow)
            ' A copy of the list is sorted so the grid's own list, and the order it displays, stay
            ' unchanged.
            clonedRows = New List(Of XmlDestinationRow)(rows)

            Dim settings As New XmlWriterSettings
            settings.NewLineChars = Environment.NewLine
            settings.Indent = Me.IndentElementsCheckbox.Checked
            settings.NewLineOnAttributes = Me.AddNewNewLineAttributeCheckbox.Checked
            ' The encoding sets the declaration's encoding attribute and the bytes written; the
            ' StreamReader below detects a byte order mark when one is present.
            settings.Encoding = GetEncoding()
            settings.OmitXmlDeclaration = Not Me.OutputXmlHeaderCheckbox.Checked
            ' CloseOutput is False so the MemoryStream stays open after writer.Close and can still
            ' be read back.
            settings.CloseOutput = False


            Dim writer As XmlWriter
            Dim sampleOutputStream As New MemoryStream()

            ' If the namespace is Nothing, messes up parent child ness. Also, Namespaces should start with http://
            writer = XmlWriter.Create(sampleOutputStream, settings)
            writer.WriteStartDocument()
            writer.WriteStartElement(Me.RootDocumentElementNameTextbox.Text, Me.RootDocumentElementNamespaceTextbox.Text)
            ' With indenting off, a newline is written by hand after the root start tag and after
            ' each row so rows still sit on their own lines; with indenting on, the writer already
            ' breaks lines.
            If (Me.AddNewlineAfterEachRowCheckbox.Checked AndAlso Not Me.IndentElementsCheckbox.Checked) Then
                writer.WriteString(ControlChars.NewLine)
            End If

            ' Three rows are written, each with the same sample values, to show how rows repeat.
            For k As Integer = 0 To 2
                ' Passing an empty namespace would emit xmlns="" under a namespaced root. Without
                ' a row namespace, the single-argument overload lets the row take the root's
                ' default namespace instead.
                If Not String.IsNullOrEmpty(RowElementNameSpaceTextbox.Text) Then
                    writer.WriteStartElement(Me.RowElementNameTextbox.Text, Me.RowElementNameSpaceTextbox.Text)
                Else
                    writer.WriteStartElement(Me.RowElementNameTextbox.Text)
                End If

                'Output attributes
                clonedRows.Sort(AddressOf CompareColumnsByOrder)
                For Each row As XmlDestinationRow In clonedRows
                    ' Attributes must be written before any child content of the row element, so
                    ' this pass runs ahead of the element pass.
                    If row.IncludeInOutput AndAlso (row.Style = Enums.XmlDestinationColumnStyle.Attribute) Then
                        writer.WriteStartAttribute(row.XmlName)
                        writer.WriteValue(GetTestDataForColumn(row.InputColumn))
                        writer.WriteEndAttribute()
                    End If
                Next

                'Output Elements
                For Each row As XmlDestinationRow In clonedRows
                    If row.IncludeInOutput AndAlso row.Style <> Enums.XmlDestinationColumnStyle.Attribute Then

                        ' A style value that matches none of these three branches writes nothing
                        ' for the column.
                        If row.Style = Enums.XmlDestinationColumnStyle.Element Then
                            writer.WriteStartElement(row.XmlName)
                            writer.WriteValue(GetTestDataForColumn(row.InputColumn))
                            writer.WriteEndElement()
                        ElseIf row.Style = Enums.XmlDestinationColumnStyle.CDATA Then
                            writer.WriteStartElement(row.XmlName)
                            writer.WriteCData(GetTestDataForColumn(row.InputColumn))
                            writer.WriteEndElement()
                        ElseIf row.Style = Enums.XmlDestinationColumnStyle.XmlData Then
                            writer.WriteStartElement(row.XmlName)
                            ' WriteRaw inserts the sample unescaped inside an xmldata wrapper, so
                            ' it appears as nested markup rather than escaped text.
                            writer.WriteRaw("<xmldata>" & GetTestDataForColumn(row.InputColumn) & "</xmldata>")
                            writer.WriteEndElement()
                        End If
                    End If
                Next
                writer.WriteEndElement()
                If (Me.AddNewlineAfterEachRowCheckbox.Checked AndAlso Not Me.IndentElementsCheckbox.Checked) Then
                    writer.WriteString(ControlChars.NewLine)
                End If
            Next
            writer.WriteEndElement()
            writer.WriteEndDocument()
            ' Close flushes the writer's buffered output into the stream; the position is then
            ' reset to 0 because writing left it at the end.
            writer.Close()

            Dim strReader As StreamReader = New StreamReader(sampleOutputStream)
            sampleOutputStream.Position = 0
            Dim sampleOutput As String = strReader.ReadToEnd()
            sampleOutputStream.Close()

            Return sampleOutput
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Picks a sample string by the SSIS data type of the virtual input column, looked up by name.
    ''' Booleans give "0" and signed integers "100". DT_IMAGE gives "dGVzdA==", the Base64 of the
    ''' UTF-8 bytes of "test". Timestamps give the current local time and GUIDs a new GUID. Every
    ''' other type gives "Test", and so does a failed lookup after its error message.
    ''' </summary>
    Private Function GetTestDataForColumn(ByVal columnName As String) As String
        Dim input As IDTSVirtualInput100 = mMetaData.InputCollection.Item(0).GetVirtualInput

        Try
            Select Case input.VirtualInputColumnCollection.Item(columnName).DataType
                Case DataType.DT_BOOL
                    Return "0"

                Case DataType.DT_IMAGE
                    Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("test"))

                Case DataType.DT_I1, DataType.DT_I2, DataType.DT_I4, DataType.DT_I8
                    Return "100"

                Case DataType.DT_DBTIMESTAMP
                    Return DateTime.Now.ToString
                Case DataType.DT_GUID

                    Return Guid.NewGuid().ToString

                Case DataType.DT_TEXT, DataType.DT_NTEXT
                    Return "Test"
                Case Else
                    Return "Test"

            End Select
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

        Return "Test"
    End Function

    ''' <summary>
    ''' Maps the selected encoding option to a .NET Encoding, falling back to UTF8 for any unmatched
    ''' value; Encoding.Unicode is little-endian UTF-16.
    ''' </summary>
    Private Function GetEncoding() As System.Text.Encoding
        Select Case CInt(Me.OutputFormatEncodingLookupEdit.EditValue)

            Case Enums.XmlDestinationOutputEncoding.Unicode
                Return System.Text.Encoding.Unicode

            Case Enums.XmlDestinationOutputEncoding.Ascii
                Return System.Text.Encoding.ASCII

            Case Enums.XmlDestinationOutputEncoding.UTF32
                Return System.Text.Encoding.UTF32

            Case Enums.XmlDestinationOutputEncoding.UTF8
                Return System.Text.Encoding.UTF8

            Case Else
                Return System.Text.Encoding.UTF8
        End Select
    End Function
#End Region

#Region " Order"
    ''' <summary>
    ''' Moves the first selected row one place up or down by swapping its OutputOrder with its
    ''' neighbour in order, not its neighbour on screen. Example: with A=1, B=3 and C=4, pressing
    ''' Down on A swaps with B, giving A=3 and B=1.
    ''' </summary>
    Private Sub RepositoryItemButtonEdit1_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemButtonEdit1.ButtonClick
        Try

            Dim selectedRow As XmlDestinationRow = Me.GridView1.GetRow(GridView1.GetSelectedRows(0))

            ' Only the Up tag is tested; any other button tag is treated as Down.
            If e.Button.Tag.ToString() = "Up" Then
                Dim currentOrder As Integer = selectedRow.OutputOrder
                'make sure that the current order for the row is within bounds
                If currentOrder = GetMinOutputOrder() Then Exit Sub

                Dim previousRow As XmlDestinationRow = GetPreviousRowInOutputOrder(currentOrder)
                If previousRow IsNot Nothing Then
                    ' The two orders are swapped rather than shifted, so no other row's order
                    ' changes and no duplicate is created.
                    selectedRow.OutputOrder = previousRow.OutputOrder
                    previousRow.OutputOrder = currentOrder
                End If
            Else
                Dim currentOrder As Integer = selectedRow.OutputOrder
                'make sure that the current order for the row is within bounds
                If currentOrder = GetMaxOutputOrder() Then Exit Sub

                Dim nextRow As XmlDestinationRow = GetNextRowInOutputOrder(currentOrder)
                If nextRow IsNot Nothing Then
                    selectedRow.OutputOrder = nextRow.OutputOrder
                    nextRow.OutputOrder = currentOrder
                End If
            End If
            ' The rows are plain objects changed in place, so the grid is refreshed to show the
            ' new orders.
            Me.GridView1.RefreshData()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' For the first visible column, the caption is moved 15 pixels right if it starts within 30
    ''' pixels of the left edge. The header is then painted normally and a 12-pixel select-all
    ''' checkbox is drawn at its top-left, checked when every row is included. Handled stops the
    ''' grid from painting the header again over the box.
    ''' </summary>
    Private Sub GridView1_CustomDrawColumnHeader(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs) Handles GridView1.CustomDrawColumnHeader
        Try
            If e.Column IsNot Nothing AndAlso e.Column.VisibleIndex = 0 Then
                ' These bounds match the hit box computed in GridView1_MouseUp, so a click lands
                ' on the box that was drawn.
                Dim r As Rectangle = New Rectangle(e.Bounds.Left + 3, e.Bounds.Top + 3, 12, 12)
                Dim info As DevExpress.XtraGrid.Drawing.GridColumnInfoArgs = e.Info
                If info.CaptionRect.Left < 30 Then
                    info.CaptionRect = New Rectangle(New Point(info.CaptionRect.Left + 15, info.CaptionRect.Top), info.CaptionRect.Size)
                End If

                e.Painter.DrawObject(info)
                DrawCheckBox(e.Graphics, checkEdit, r, IsAllSelected(Me.GridView1))

                e.Handled = True
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, , Me)
        End Try
    End Sub

    Private Function IsChecked(ByVal row As XmlDestinationRow) As Boolean
        Return row.IncludeInOutput
    End Function

    ''' <summary>
    ''' True only when the bound list is non-empty and every row is included; an empty list counts
    ''' as not all selected, so the header box is drawn unchecked.
    ''' </summary>
    Private Function IsAllSelected(ByVal grid As DevExpress.XtraGrid.Views.Grid.GridView) As Boolean
        Dim rows As List(Of XmlDestinationRow) = CType(Me.GridControl1.DataSource, List(Of XmlDestinationRow))
        Dim checkedRows As List(Of XmlDestinationRow) = rows.FindAll(AddressOf IsChecked)
        If checkedRows.Count > 0 AndAlso checkedRows.Count = rows.Count Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A click inside the 12-pixel box at a header's top-left toggles all rows: when all are
    ''' included they are all excluded, and otherwise every row is included.
    ''' </summary>
    Private Sub GridView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridView1.MouseUp
        Dim p As New Point(e.X, e.Y)
        Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = GridView1.CalcHitInfo(p)
        If info.Column IsNot Nothing AndAlso info.HitTest = DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitTest.Column Then

            Dim vi As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo = CType(info.Column.View, DevExpress.XtraGrid.Views.Grid.GridView).GetViewInfo()
            Dim ca As DevExpress.XtraGrid.Drawing.GridColumnInfoArgs = vi.ColumnsInfo.Item(info.Column)
            If ca IsNot Nothing Then
                Dim checkBoxBounds As Rectangle = New Rectangle(ca.Bounds.Left + 3, ca.Bounds.Top + 3, 12, 12)
                If checkBoxBounds.Contains(p) Then
                    If (IsAllSelected(Me.GridView1)) Then
                        CheckOrUncheckRows(False)
                    Else
                        CheckOrUncheckRows(True)
                    End If
                    Me.GridView1.RefreshData()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets every row's inclusion to shouldCheck. When checking, each row also gets a reset XmlName
    ''' and a new order: the order is first set to 0 so it drops out of GetMaxOutputOrder, then set
    ''' to the highest order plus 1. Walked in list order, this renumbers the rows, so rows at 2, 1
    ''' and 3 end up at 4, 5 and 6. Unchecking leaves names and orders as they were.
    ''' </summary>
    Private Sub CheckOrUncheckRows(ByVal shouldCheck As Boolean)
        Dim rows As List(Of XmlDestinationRow) = CType(Me.GridControl1.DataSource, List(Of XmlDestinationRow))
        For Each row As XmlDestinationRow In rows
            If (row.IncludeInOutput <> shouldCheck) Then
                row.IncludeInOutput = shouldCheck
            End If

            If (row.IncludeInOutput) Then
                row.XmlName = XmlConvert.EncodeLocalName(row.InputColumn)
                row.OutputOrder = 0
                row.OutputOrder = GetMaxOutputOrder() + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Indenting and the manual newline-after-row option exclude each other, since indenting
    ''' already breaks lines. Newline-on-attributes only has an effect while indenting, so it is
    ''' disabled and cleared when indenting is turned off.
    ''' </summary>
    Private Sub IndentElementsCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IndentElementsCheckbox.CheckedChanged
        Me.AddNewNewLineAttributeCheckbox.Enabled = Me.IndentElementsCheckbox.Checked
        Me.AddNewlineAfterEachRowCheckbox.Enabled = Not (Me.IndentElementsCheckbox.Checked)
        If (Not Me.IndentElementsCheckbox.Checked) Then
            Me.AddNewNewLineAttributeCheckbox.Checked = False
        End If
    End Sub
End Class
End Namespace
