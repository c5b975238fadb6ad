' Lets a user pick a data-cleansing action for one input column and edit that action's parameters
' in a grid. Each parameter is either set directly or bound to a pipeline column or a package
' variable. Action definitions come from an XML resource embedded in the assembly, which the
' constructor parses into two dictionaries: one keyed by action name and one keyed by
' "action_parameter" name. Choosing an action clones that action's template parameters into a list
' bound to the grid, and a popup editor then writes the chosen binding type and value back into
' the selected parameter object. InputColumn must be set before an action is chosen, and
' InitializeMembers must run before the popup can list columns or variables.
Imports ZENMEFEN.TaskFactory.Enums
Imports ZENMEFEN.TaskFactory.CommonMethods
Imports DTS = Microsoft.SqlServer.Dts.Runtime
Namespace DataCleansingTransform.UI
Public Class DataCleansingActionPicker
    Inherits DevExpress.XtraEditors.XtraUserControl
    Private _InputColumn As DataCleansingInputColumn
    ''' <summary>
    ''' Pipeline metadata whose first input supplies the column list shown when a parameter is bound
    ''' to a column; while it is Nothing that list stays empty.
    ''' </summary>
    Private _component As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100
    ''' <summary>
    ''' Package variables listed when a parameter is bound to a variable; while this is Nothing that
    ''' list stays empty.
    ''' </summary>
    Private _variables As DTS.Variables

    ''' <summary>
    ''' Keyed by action name, an underscore and parameter name, and holds the template parameter
    ''' objects read from the XML; it supplies display names and descriptions for the grid and the
    ''' info label.
    ''' </summary>
    Private _parameterValueMemberLookup As New Dictionary(Of String, DataCleansingActionParameter)
    ''' <summary>
    ''' Keyed by the action Name attribute from the XML, but looked up with the enum member name of
    ''' the selected action, so the two must match for an action to get a tooltip and parameters.
    ''' </summary>
    Private _actionLookup As New Dictionary(Of String, DataCleansingAction)
    ''' <summary>
    ''' True only while the Action property assigns the combo, so the resulting change event does
    ''' not rebuild the parameter grid.
    ''' </summary>
    Private _suppressChangeEvents As Boolean
    ''' <summary>
    ''' Row focused in the grid; the binding-type check compares against this item, while the popup
    ''' edits CurrentParameter, which is taken from the first selected row.
    ''' </summary>
    Private _currentItem As DataCleansingActionParameter
    ''' <summary>
    ''' Records whether the popup was left through OK or Cancel; the close-up handlers read it to
    ''' decide whether the editor keeps its edited value.
    ''' </summary>
    Private _dialogResult As System.Windows.Forms.DialogResult

    ''' <summary>
    ''' Parameter being edited in the open popup; OnSaveParameters writes into this object directly,
    ''' so the grid's list sees the change.
    ''' </summary>
    Public CurrentParameter As DataCleansingActionParameter
    Private _parameterBindingTypeChagedByUser As Boolean

    Public Sub New()

        Call MyBase.New()

        'This call is required by the designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        Try

            ' Any failure while reading or parsing the embedded XML, including a duplicate key, is
            ' shown to the user here; entries added before the failure stay in the lookups.
            LoadActionLookup()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try


    End Sub

    Public ReadOnly Property ActionLookup() As Dictionary(Of String, DataCleansingAction)
        Get
            Return Me._actionLookup
        End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Action() As DataCleansingActionEnum
        Get
            ' The combo holds the enum's integer values, loaded in ActionPicker_Load, so EditValue
            ' is converted with CInt and then cast back to the enum.
            Return CType(CInt(Me.cmbAction.EditValue), DataCleansingActionEnum)
        End Get
        Set(ByVal value As DataCleansingActionEnum)
            ' Without this flag, assigning the combo would run LookupEdit1_EditValueChanged and
            ' replace any parameters already bound through BindData with fresh template clones.
            Me._suppressChangeEvents = True
            Try
                Me.cmbAction.EditValue = value
            Catch ex As Exception

            End Try
            Me._suppressChangeEvents = False
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property InputColumn() As DataCleansingInputColumn
        Get
            Return Me._InputColumn
        End Get
        Set(ByVal value As DataCleansingInputColumn)
            Me._InputColumn = value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ActionParameters() As List(Of DataCleansingActionParameter)
        Get
            If Me.GridControl2.DataSource Is Nothing Then
                Return Nothing
            Else
                ' Returns the same list instance that BindData bound, so popup edits made to its
                ' items are visible to the caller.
                Return CType(Me.GridControl2.DataSource, List(Of DataCleansingActionParameter))
            End If
        End Get
    End Property

    Private Sub ActionPicker_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Fills the action combo from the enum members with a prompt text; any error is
            ' ignored and the combo stays empty.
            BaseForm.LoadComboBoxWithEnum(Me.cmbAction, GetType(ZENMEFEN.TaskFactory.Enums.DataCleansingActionEnum), "Select Action")

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Must be called before a popup is opened for a column or variable binding, since
    ''' PopulateColumns and PopulateVariables add nothing while these are Nothing.
    ''' </summary>
    Public Sub InitializeMembers(ByVal pComponentMetadata As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal pVariables As DTS.Variables)
        Me._component = pComponentMetadata
        Me._variables = pVariables
    End Sub

    Private Sub LookupEdit1_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAction.EditValueChanged
        Try
            Dim mParameters As List(Of DataCleansingActionParameter)

            If Me._suppressChangeEvents Then Return

            ' Without an input column nothing is rebuilt, and the grid keeps whatever it showed
            ' before.
            If Me._InputColumn Is Nothing Then Exit Sub
            lblPropInfo.Text = ""
            Dim pActionValue As DataCleansingActionEnum = CInt(Me.cmbAction.EditValue)
            ' The tooltip shows the action description; when the action is not in the lookup, the
            ' previous tooltip stays.
            If Me._actionLookup.ContainsKey(pActionValue.ToString) Then Me.cmbAction.ToolTip = Me._actionLookup(pActionValue.ToString).Description

            mParameters = New List(Of DataCleansingActionParameter)
            If Me._actionLookup.ContainsKey(pActionValue.ToString) Then
                ' Templates are cloned before binding, and the popup then edits the objects in
                ' this new list.
                For Each mParameter In Me._actionLookup(pActionValue.ToString).ActionParameters
                    mParameters.Add(mParameter.Clone())
                Next
            End If

            ' An action that has no parameters or is not in the lookup yields an empty list, and
            ' BindData turns that into a hidden grid.
            Call Me.BindData(mParameters)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub BindData(ByVal pParameters As List(Of DataCleansingActionParameter))
        Dim pShowParameters As Boolean
        ' Nothing and an empty list are treated alike: the parameter label and splitter area are
        ' hidden and the grid is unbound.
        If pParameters Is Nothing OrElse pParameters.Count <= 0 Then
            pShowParameters = False
        ElseIf pParameters.Count > 0 Then
            pShowParameters = True
        Else
            pShowParameters = False
        End If

        Me.lblParameters.Visible = pShowParameters
        Me.SplitContainerControl1.Visible = pShowParameters
        If pShowParameters Then
            Me.GridControl2.DataSource = pParameters
            ' The info label is filled for the first parameter right away rather than waiting for
            ' a focus change.
            Me.UpdateParameterInfo(pParameters(0))
        Else
            Me.GridControl2.DataSource = Nothing
        End If

    End Sub

    Private Sub GridView2_CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles GridView2.CustomDrawCell
        Try
            Dim view As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)

            ' Negative row handles do not point at data rows, so there is no parameter name to
            ' replace.
            If e.RowHandle < 0 Then Exit Sub

            If e.Column Is colParaName Then
                ' For action A and parameter P the key is "A_P"; a non-empty DisplayName from the
                ' XML replaces the shown text, while the cell value stays the raw parameter name.
                If Me._parameterValueMemberLookup.ContainsKey(Me.Action.ToString & "_" & e.CellValue.ToString) Then
                    Dim pDisplayName As String = Me._parameterValueMemberLookup(Me.Action.ToString & "_" & e.CellValue.ToString).DisplayName
                    If Not String.IsNullOrEmpty(pDisplayName) Then e.DisplayText = pDisplayName
                End If
            End If


        Catch ex As Exception

        End Try
    End Sub

    Private Sub GridView2_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView2.FocusedRowChanged
        Try
            Dim sourceParameter As DataCleansingActionParameter = CType(Me.GridView2.GetRow(e.FocusedRowHandle), DataCleansingActionParameter)
            ' The focused row becomes _currentItem, which the allowed-binding-type check in
            ' cmbParameterType_SelectedIndexChanged relies on.
            Me._currentItem = sourceParameter

            UpdateParameterInfo(sourceParameter)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Builds a bold name, a line break and a description. It prefers the template description for
    ''' the current action, falls back to the parameter's own description, and clears the label for
    ''' Nothing.
    ''' </summary>
    Private Sub UpdateParameterInfo(ByVal sourceParameter As DataCleansingActionParameter)
        If Not sourceParameter Is Nothing AndAlso Me._parameterValueMemberLookup.ContainsKey(Me.Action.ToString & "_" & sourceParameter.Name) Then
            Me.lblPropInfo.Text = "<b>" & sourceParameter.Name & "</b><br>" & Me._parameterValueMemberLookup(Me.Action.ToString & "_" & sourceParameter.Name).Description
        Else
            If Not sourceParameter Is Nothing Then
                Me.lblPropInfo.Text = "<b>" & sourceParameter.Name & "</b><br>" & sourceParameter.Description
            Else
                Me.lblPropInfo.Text = ""
            End If

        End If
    End Sub
    ''' <summary>
    ''' Closes the popup through its owning editor so the value is accepted; does nothing when the
    ''' container has no owner editor.
    ''' </summary>
    Private Sub ClosePopup()
        If Not Me.PopupContainerControl1.OwnerEdit Is Nothing Then
            Me.PopupContainerControl1.OwnerEdit.ClosePopup()
        End If
    End Sub
    ''' <summary>
    ''' Closes the popup as cancelled; does nothing when the container has no owner editor.
    ''' </summary>
    Private Sub CancelPopup()
        If Not Me.PopupContainerControl1.OwnerEdit Is Nothing Then
            Me.PopupContainerControl1.OwnerEdit.CancelPopup()
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. The result is set to OK before closing so the close-up handlers accept
    ''' the value, and the parameter is saved before closing so GridView2 already shows the new
    ''' value.
    ''' </summary>
    Private Sub cmdPopupEditOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPopupEditOK.Click
        Try
            Me._dialogResult = Windows.Forms.DialogResult.OK
            Call Me.OnSaveParameters()
            Me.ClosePopup()
        Catch ex As Exception

        End Try
    End Sub


    Private Sub cmdPopupEditCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPopupEditCancel.Click
        Try
            Me._dialogResult = Windows.Forms.DialogResult.Cancel
            CancelPopup()

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' The editor keeps its value only when the popup was left through OK, and even then the
    ''' Immediate and Cancel close modes are rejected. A Cancel result always discards the edit. The
    ''' parameter object itself was already updated by OnSaveParameters.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit2_CloseUp(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.CloseUpEventArgs) Handles RepositoryItemParameterValue.CloseUp
        Try
            If Me._dialogResult <> System.Windows.Forms.DialogResult.Cancel Then
                Select Case e.CloseMode
                    Case DevExpress.XtraEditors.PopupCloseMode.Immediate, DevExpress.XtraEditors.PopupCloseMode.Cancel
                        e.AcceptValue = False
                    Case Else
                        If Not IsParameterValueValid() Then e.AcceptValue = False
                End Select
            Else
                e.AcceptValue = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Validation runs only for an OK result, and a failing check would keep the popup open by
    ''' setting e.Cancel.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit2_QueryCloseUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RepositoryItemParameterValue.QueryCloseUp
        Try
            If Me._dialogResult = System.Windows.Forms.DialogResult.OK Then
                Select Case Me._dialogResult
                    Case System.Windows.Forms.DialogResult.OK

                        If Not IsParameterValueValid() Then
                            e.Cancel = True
                        End If
                End Select

            End If
        Catch ex As Exception

        End Try
    End Sub


    Private Sub RepositoryItemPopupContainerEdit2_QueryPopUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RepositoryItemParameterValue.QueryPopUp
        Try
            Dim sourceEditor As DevExpress.XtraEditors.PopupContainerEdit = CType(sender, DevExpress.XtraEditors.PopupContainerEdit)
            ' The parameter under edit is the first selected row, and the popup controls are
            ' filled from it before the popup is shown.
            Me.CurrentParameter = GetCurrentParameter()
            Me.OnPopupEditValue()

            If sourceEditor.EditValue Is Nothing Then Exit Sub

            ' When the editor already has a value, the result is reset to Cancel, so any close
            ' other than OK discards the edit; when it has no value, the result from the previous
            ' popup is left as it was.
            Me._dialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Sets the binding-type combo from the parameter, then switches the visible editor and fills
    ''' it, in that order, because both later steps read the combo's value.
    ''' </summary>
    Public Sub OnPopupEditValue()
        Me.cmbParameterType.EditValue = Convert.ToInt32(Me.CurrentParameter.BindingType)
        OnBindingTypeChange()
        PopulateParameterValue()
    End Sub
    Public Sub PopulateParameterValue()
        ' Column and Variable bindings fill the list and preselect the stored value; any other
        ' binding type uses ValueEdit1 with the parameter's data type and lookup settings.
        Dim pParameterBindingType As ParameterTypeEnum = Me.cmbParameterType.EditValue
        If pParameterBindingType = ZENMEFEN.TaskFactory.Enums.ParameterTypeEnum.Column OrElse pParameterBindingType = ZENMEFEN.TaskFactory.Enums.ParameterTypeEnum.Variable Then
            If pParameterBindingType = ZENMEFEN.TaskFactory.Enums.ParameterTypeEnum.Column Then
                PopulateColumns(Convert.ToString(Me.CurrentParameter.Value))
            Else
                PopulateVariables(Convert.ToString(Me.CurrentParameter.Value))
            End If
        Else
            Me.ValueEdit1.UseRadioForBoolean = True
            Me.ValueEdit1.SetValue(Me.CurrentParameter.Value, Me.CurrentParameter.DataType, Me.CurrentParameter.LookupValues, Me.CurrentParameter.LookupDel, "", Me.CurrentParameter.IsLookupReadOnly)
        End If
    End Sub
    ''' <summary>
    ''' SelectedColumn is a value string holding a column ID and a name, parsed by
    ''' DataCleansingActionParameter; an empty string leaves the ID empty, so no item is
    ''' preselected.
    ''' </summary>
    Public Sub PopulateColumns(ByVal SelectedColumn As String)
        Dim pIndex As Integer
        Dim pColumnValueMember As String
        Dim pSelectLineageId As String = ""

        Me.lstVariablsOrColumns.Properties.Items.Clear()
        If Not String.IsNullOrEmpty(SelectedColumn) OrElse SelectedColumn = "Unknown" Then
            pSelectLineageId = DataCleansingActionParameter.GetColumnIDFromValueString(SelectedColumn).ToString
        End If

        If Not Me._component Is Nothing Then
            ' Only the first input of the component is listed. Each item shows the column name and
            ' stores a value string built from the lineage ID and name, which becomes the saved
            ' parameter value.
            For Each mInputColumn As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In _component.InputCollection.Item(0).InputColumnCollection
                pColumnValueMember = DataCleansingActionParameter.GetColumnValueFromNameAndID(mInputColumn.LineageID, mInputColumn.Name)
                Dim mComboBoxEditItem As New DevExpress.XtraEditors.Controls.ImageComboBoxItem(mInputColumn.Name, pColumnValueMember, ZENMEFEN.TaskFactory.ImageListCellCmbValues.Column)
                pIndex = Me.lstVariablsOrColumns.Properties.Items.Add(mComboBoxEditItem)

                ' For example, a stored ID of 42 selects the column whose LineageID is 42, while a
                ' stored ID of -1 selects the column with the same LineageID as InputColumn.
                If mInputColumn.LineageID.ToString = pSelectLineageId Then
                    Me.lstVariablsOrColumns.SelectedIndex = pIndex
                ElseIf pSelectLineageId = "-1" Then
                    If mInputColumn.LineageID = Me._InputColumn.LineageID Then
                        Me.lstVariablsOrColumns.SelectedIndex = pIndex
                    End If
                End If
            Next
        End If
    End Sub
    Public Sub PopulateVariables(ByVal SelectedVariableQualifiedName As String)
        Dim pIndex As Integer
        Me.lstVariablsOrColumns.Properties.Items.Clear()
        If Not Me._variables Is Nothing Then
            ' Non-system variables are added first and system variables after them, so user
            ' variables head the list. Each item stores its qualified name, which is the value
            ' saved to the parameter.
            For Each mVar As DTS.Variable In Me._variables
                If Not mVar.SystemVariable Then
                    Dim mComboBoxEditItem As New DevExpress.XtraEditors.Controls.ImageComboBoxItem(mVar.QualifiedName, mVar.QualifiedName, ZENMEFEN.TaskFactory.ImageListCellCmbValues.Variable)
                    pIndex = Me.lstVariablsOrColumns.Properties.Items.Add(mComboBoxEditItem)
                    If mVar.QualifiedName = SelectedVariableQualifiedName Then Me.lstVariablsOrColumns.SelectedIndex = pIndex
                End If
            Next


            'System Variables
            For Each mVar As DTS.Variable In Me._variables
                If mVar.SystemVariable Then
                    Dim mComboBoxEditItem As New DevExpress.XtraEditors.Controls.ImageComboBoxItem(mVar.QualifiedName, mVar.QualifiedName, ZENMEFEN.TaskFactory.ImageListCellCmbValues.SystemVariable)
                    pIndex = Me.lstVariablsOrColumns.Properties.Items.Add(mComboBoxEditItem)
                    If mVar.QualifiedName = SelectedVariableQualifiedName Then Me.lstVariablsOrColumns.SelectedIndex = pIndex
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes the popup's value and binding type straight into CurrentParameter, then refreshes the
    ''' grid so the row shows them.
    ''' </summary>
    Public Sub OnSaveParameters()
        Me.CurrentParameter.Value = Me.ReadPopupParameterValue
        Me.CurrentParameter.BindingType = CInt(Me.cmbParameterType.EditValue)

        Me.GridView2.RefreshData()
    End Sub
    Public Function ReadPopupParameterValue() As Object
        Dim pValue As Object

        ' Binding type 0 reads from ValueEdit1; any other type reads the list's stored value
        ' string, or Nothing when no item is selected.
        If CInt(Me.cmbParameterType.EditValue) = 0 Then
            pValue = Me.ValueEdit1.GetValue
        Else
            If Not Me.lstVariablsOrColumns.SelectedItem Is Nothing Then
                pValue = Me.lstVariablsOrColumns.EditValue
            Else
                pValue = Nothing
            End If

        End If

        Return pValue
    End Function
    Private Function GetCurrentParameter() As DataCleansingActionParameter
        ' Returns on the first selected row, so with several rows selected only the first is
        ' edited; returns Nothing when no row is selected.
        For Each mIndex As Integer In Me.GridView2.GetSelectedRows
            Return CType(Me.GridView2.GetRow(mIndex), DataCleansingActionParameter)
        Next
        Return Nothing
    End Function
    Private Function IsParameterValueValid() As Boolean

        Return True
    End Function



    Private Sub cmbParameterType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbParameterType.SelectedIndexChanged
        If Me._parameterBindingTypeChagedByUser Then Exit Sub
        Try
            Try

                ' AllowedBindingTypes is searched for the enum name as a substring, so Nothing or
                ' an empty string permits any type. For example, if the list holds Direct and
                ' Column, choosing Variable shows the error and sets the combo back to the item's
                ' current binding type.
                If ((Not Me._currentItem Is Nothing) AndAlso (Not String.IsNullOrEmpty(Me._currentItem.AllowedBindingTypes))) Then
                    Dim pBindingTypeString As String = CType(CInt(Me.cmbParameterType.EditValue), ZENMEFEN.TaskFactory.Enums.ParameterTypeEnum).ToString
                    If Me._currentItem.AllowedBindingTypes.IndexOf(pBindingTypeString) < 0 Then
                        MessageHandler.ShowErrorMessage("Selected binding type is not available for parameter [" & Me._currentItem.Name & "]. Please select any of the following type [" & Me._currentItem.AllowedBindingTypes & "]", "Error", Nothing, False)
                        Me.cmbParameterType.EditValue = CInt(Me._currentItem.BindingType)
                        Exit Sub
                    End If
                End If
            Catch ex As Exception

            End Try
            ' Errors in the allowed-type check are ignored, and the editor switch below still
            ' runs.
            Call Me.OnBindingTypeChange()
            PopulateParameterValue()
        Catch ex As Exception

        End Try
    End Sub
    Public Sub OnBindingTypeChange()

        ' Value 0 shows ValueEdit1 with the caption "Value"; any other value shows the list,
        ' captioned with the selected type's text followed by " Name".
        If CInt(Me.cmbParameterType.EditValue) = 0 Then
            Me.ValueEdit1.Visible = True
            Me.lstVariablsOrColumns.Visible = False
            Me.lblValueCaption.Text = "Value"
        Else
            lblValueCaption.Text = Me.cmbParameterType.Text.ToString & " Name"

            Me.ValueEdit1.Visible = False
            Me.lstVariablsOrColumns.Visible = True

        End If
    End Sub

    ''' <summary>
    ''' Turns a stored column value string into readable text in the grid cell. Only values with a
    ''' "|" after the first character are parsed. An ID of -1 shows InputColumn's name, any other
    ''' numeric ID shows the name held in the string, and everything else displays as stored.
    ''' </summary>
    Private Sub RepositoryItemParameterValue_FormatEditValue(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ConvertEditValueEventArgs) Handles RepositoryItemParameterValue.FormatEditValue
        Try
            Dim pEditValue As String
            If e.Value Is Nothing Then Exit Sub

            pEditValue = e.Value.ToString

            If pEditValue.IndexOf("|") > 0 Then
                Dim pColumnID As String = DataCleansingActionParameter.GetColumnIDFromValueString(e.Value.ToString).ToString
                If IsNumeric(pColumnID) Then
                    If pColumnID = "-1" Then
                        e.Value = Me._InputColumn.Name
                        e.Handled = True
                    Else
                        e.Value = DataCleansingActionParameter.GetColumnNameFromValueString(e.Value.ToString)
                        e.Handled = True
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each Action node needs a Name attribute, and each Parameter node needs BindingType, Name,
    ''' DataType and AllowBlank attributes; a missing one makes the .Value access fail and stops the
    ''' load. The Description and Value child nodes are optional.
    ''' </summary>
    Public Sub LoadActionLookup()

        Dim pActions As Xml.XmlNodeList
        Dim pParameters As Xml.XmlNodeList
        Dim xdoc As New Xml.XmlDocument
        xdoc.LoadXml(GetActionListXMLData)


        pActions = xdoc.SelectNodes("/ActionList/Action")
        For Each mActionsNode As Xml.XmlNode In pActions

            Dim mAction As New DataCleansingAction
            mAction.Name = mActionsNode.Attributes("Name").Value

            Dim mActionParameter As DataCleansingActionParameter = Nothing
            Dim mParameteNode As Xml.XmlNode

            Dim mInfoNode As Xml.XmlNode = mActionsNode.SelectSingleNode("Description")
            If Not mInfoNode Is Nothing Then mAction.Description = mInfoNode.InnerText


            pParameters = mActionsNode.SelectNodes("Parameter")
            If Not pParameters Is Nothing Then
                mAction.ActionParameters = New List(Of DataCleansingActionParameter)


                For Each tParameter As Xml.XmlNode In pParameters
                    mParameteNode = tParameter


                    mActionParameter = New DataCleansingActionParameter(GetBindingTypeFromString(mParameteNode.Attributes("BindingType").Value), mParameteNode.Attributes("Name").Value, mParameteNode.Attributes("DataType").Value, Nothing, GetAllowBlankFromAttributeValue(mParameteNode.Attributes("AllowBlank").Value))
                    mActionParameter.LookupValues = ZENMEFEN.TaskFactory.CommonMethods.XMLGetAttributeValue(mParameteNode, "LookupValues")?.ToString
                    mActionParameter.LookupDel = ZENMEFEN.TaskFactory.CommonMethods.XMLGetAttributeValue(mParameteNode, "LookupDel")?.ToString
                    mActionParameter.IsLookupReadOnly = Convert.ToBoolean(ZENMEFEN.TaskFactory.CommonMethods.XMLGetAttributeValue(mParameteNode, "IsLookupReadOnly"))
                    mActionParameter.AllowedBindingTypes = ZENMEFEN.TaskFactory.CommonMethods.XMLGetAttributeValue(mParameteNode, "AllowedBindingTypes")?.ToString
                    mActionParameter.DisplayName = ZENMEFEN.TaskFactory.CommonMethods.XMLGetAttributeValue(mParameteNode, "DisplayName")?.ToString
                    mInfoNode = mParameteNode.SelectSingleNode("Description")
                    If Not mInfoNode Is Nothing Then mActionParameter.Description = mInfoNode.InnerText


                    mInfoNode = mParameteNode.SelectSingleNode("Value")
                    If Not mInfoNode Is Nothing Then mActionParameter.Value = mInfoNode.InnerText

                    mAction.ActionParameters.Add(mActionParameter)
                    ' A duplicate action name, or a parameter name repeated within one action,
                    ' makes Dictionary.Add throw and ends the load.
                    Me._parameterValueMemberLookup.Add(mAction.Name & "_" & mActionParameter.Name, mActionParameter)

                Next
            End If
            Me._actionLookup.Add(mAction.Name, mAction)
        Next

    End Sub
       ''' <summary>
       ''' Compares without regard to case: "true" gives True; "false", an empty string or Nothing
       ''' give False; any other text throws, which aborts LoadActionLookup.
       ''' </summary>
       Private Function GetAllowBlankFromAttributeValue(ByVal Value As Object) As Boolean
            If Value Is Nothing Then Return False

            Select Case Value.ToString.ToUpper
                Case Boolean.TrueString.ToUpper
                    Return True
                Case Boolean.FalseString.ToUpper, ""
                    Return False
            End Select
            Throw New System.Exception("Cannot parse Boolean Value [" & Value.ToString & "]")
        End Function
        ''' <summary>
        ''' Compares the attribute without regard to case against the names Direct, Column and
        ''' Variable; anything else throws, which aborts LoadActionLookup.
        ''' </summary>
        Private Function GetBindingTypeFromString(ByVal Value As String) As ZENMEFEN.TaskFactory.Enums.ParameterTypeEnum
            Select Case Value.ToString.ToUpper
                Case ZENMEFEN.TaskFactory.Enums.ParameterTypeEnum.Direct.ToString.ToUpper
                    Return ZENMEFEN.TaskFactory.Enums.ParameterTypeEnum.Direct
                Case ZENMEFEN.TaskFactory.Enums.ParameterTypeEnum.Column.ToString.ToUpper
                    Return ZENMEFEN.TaskFactory.Enums.ParameterTypeEnum.Column
                Case ZENMEFEN.TaskFactory.Enums.ParameterTypeEnum.Variable.ToString.ToUpper
                    Return ZENMEFEN.TaskFactory.Enums.ParameterTypeEnum.Variable

            End Select
            Throw New System.Exception("Cannot parse BindingType [" & Value & "]")
        End Function
    ''' <summary>
    ''' Reads the whole embedded resource as text. The name must match the manifest resource name
    ''' exactly, otherwise the stream is Nothing and the StreamReader constructor throws.
    ''' </summary>
    Private Function GetActionListXMLData() As String
        Dim mStream As System.IO.Stream
        Dim pResult As String
        Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim fileName As String = "ZENMEFEN.TaskFactory.DataCleansingActions.xml"
        mStream = myAssembly.GetManifestResourceStream(fileName)
        Dim reader As IO.StreamReader = New IO.StreamReader(mStream)

        pResult = reader.ReadToEnd
        reader.Close()
        mStream.Close()

        Return pResult
    End Function

    ''' <summary>
    ''' Shows the info label's text in a separate dialog, and double-clicking the label does the
    ''' same.
    ''' </summary>
    Private Sub cmdView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdView.Click
        Try
            Using pForm As New CopyMessageForm() With {.Message = Me.lblPropInfo.Text}

                Dim pResult As System.Windows.Forms.DialogResult = pForm.ShowDialog()
            End Using
        Catch ex As Exception

        End Try
    End Sub


    Private Sub lblPropInfo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPropInfo.DoubleClick
        cmdView_Click(sender, e)
    End Sub
End Class
End Namespace
