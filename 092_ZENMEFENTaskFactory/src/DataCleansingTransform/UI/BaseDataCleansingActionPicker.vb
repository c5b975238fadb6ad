' Lets a user pick a data-cleansing action for one SSIS input column and edit that action's
' parameters in a grid. SetActions must run first. It reads an embedded XML resource into the
' action and parameter dictionaries and fills the action combo with one group's actions.
' InitializeMembers supplies the component metadata and variables listed when a parameter is bound
' to an input column or a variable. Choosing an action clones its template parameters into the
' grid through BindData, and editing a value opens a popup that loads the parameter's binding,
' lets the user switch binding type and writes the result back on OK.
Imports System
Imports System.Collections.Generic
Imports System.Xml
Imports System.ComponentModel
Imports System.Reflection
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.Enums
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors

Namespace DataCleansingTransform.UI
Public Class BaseDataCleansingActionPicker

  ''' <summary>
  ''' Last action chosen by the user, set only in cmbAction_EditValueChanged; readers elsewhere use
  ''' the Action property, which reads the combo itself.
  ''' </summary>
  Private mAction As DataCleansingActionEnum
  Private mInputColumn As DataCleansingInputColumn
  Private mComponentMetadata As IDTSComponentMetaData100
  Private mVariables As Variables
  ''' <summary>
  ''' Template parameters from the XML, keyed "ActionName_ParameterName"; used for display names and
  ''' help text, and never handed to the grid directly.
  ''' </summary>
  Private mActionParametersLookup As New Dictionary(Of String, DataCleansingActionParameter)
  ''' <summary>
  ''' Keyed by the XML Name attribute but looked up with the enum member's ToString, so those names
  ''' must match the DataCleansingActionEnum member names exactly.
  ''' </summary>
  Private mActionLookup As New Dictionary(Of String, DataCleansingAction)
  ''' <summary>
  ''' True while a property setter writes a combo, so EditValueChanged does not rebuild the
  ''' parameter grid for a value set from code.
  ''' </summary>
  Private mLoading As Boolean = False
  ''' <summary>
  ''' Row focused in the grid, used by the binding-type check; distinct from the public
  ''' CurrentParameter, which is captured when the popup opens.
  ''' </summary>
  Private mCurrentParameter As DataCleansingActionParameter

#Region " Properties "

  Public ReadOnly Property ActionLookup() As Dictionary(Of String, DataCleansingAction)
    Get
      Return mActionLookup
    End Get
  End Property

  <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property Action() As DataCleansingActionEnum
    Get
      Return CType(cmbAction.EditValue, DataCleansingActionEnum)
    End Get
    Set(ByVal value As DataCleansingActionEnum)
      ' Because the change handler is suppressed, a caller restoring a saved action must call
      ' BindData itself with the saved parameters; any exception from the combo is swallowed and
      ' the flag is still reset.
      mLoading = True
      Try
        cmbAction.EditValue = value
      Catch ex As Exception
      End Try
      mLoading = False
    End Set
  End Property

  <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property OutputAction() As OutputActionEnum
    Get
      Return CType(ColumnActionLookupEdit.EditValue, OutputActionEnum)
    End Get
    Set(ByVal value As OutputActionEnum)
      mLoading = True
      Try
        ColumnActionLookupEdit.EditValue = value
      Catch ex As Exception
      End Try
      mLoading = False
    End Set
  End Property


  <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property InputColumn() As DataCleansingInputColumn
    Get
      Return mInputColumn
    End Get
    Set(ByVal value As DataCleansingInputColumn)
      mInputColumn = value
    End Set
  End Property

  ''' <summary>
  ''' Returns the same list instance bound to the grid, so values saved through the popup appear in
  ''' it; Nothing when no parameters are shown.
  ''' </summary>
  <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public ReadOnly Property ActionParameters() As List(Of DataCleansingActionParameter)
    Get
      If GridControl2.DataSource Is Nothing Then
        Return Nothing
      Else
        Return CType(GridControl2.DataSource, List(Of DataCleansingActionParameter))
      End If
    End Get
  End Property

#End Region

  Private Sub DataCleansingActionPicker_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    Try
      BaseForm.LoadComboBoxWithEnum(ColumnActionLookupEdit, GetType(OutputActionEnum), "Select Column Action")
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Builds the combo only on the first call: once DataSource is set, later calls with another
  ''' group change nothing. Each item's text is the Description attribute, or else the enum name
  ''' with underscores turned into spaces, so a member A_B shows as "A B". None is always listed.
  ''' </summary>
  Private Sub LoadActionsLookupEdit(ByVal groupName As String)
    If Me.cmbAction.Properties.DataSource Is Nothing Then
      Dim Items As New List(Of ListItem)

      For Each action As DataCleansingActionEnum In [Enum].GetValues(GetType(DataCleansingActionEnum))
        Dim mi As FieldInfo = action.GetType().GetField(action.ToString())
        Dim objAttributes As DescriptionAttribute() = _
            CType(mi.GetCustomAttributes(GetType(DescriptionAttribute), False), _
                  DescriptionAttribute())
        Dim sDesc As String = String.Empty
        If objAttributes.Length > 0 Then sDesc = objAttributes(0).Description _
          Else sDesc = [Enum].GetName(GetType(DataCleansingActionEnum), action).Replace("_", " ")

        ' Check for Group
        Dim objGroupNameAttributes As GroupNameAttribute() = _
          CType(mi.GetCustomAttributes(GetType(GroupNameAttribute), False), GroupNameAttribute())
        ' An action without a GroupNameAttribute is left out unless it is None.
        If (objGroupNameAttributes.Length > 0 AndAlso objGroupNameAttributes(0).GroupName = groupName) OrElse _
           action = DataCleansingActionEnum.None Then
          Items.Add(New ListItem() With {.Value = action, .Text = sDesc})
        End If
      Next

      ' The Value column is hidden so the dropdown shows only the text, while EditValue holds the
      ' enum value.
      Me.cmbAction.Properties.Columns.Add(New LookUpColumnInfo("Value"))
      Me.cmbAction.Properties.Columns(0).Visible = False
      Me.cmbAction.Properties.Columns.Add(New LookUpColumnInfo("Text"))
      Me.cmbAction.Properties.Columns(1).Caption = "Select Action"
      Me.cmbAction.Properties.DisplayMember = "Text"
      Me.cmbAction.Properties.ValueMember = "Value"
      Me.cmbAction.Properties.DataSource = Items
    End If
  End Sub

  Public Sub InitializeMembers(ByVal pComponentMetadata As IDTSComponentMetaData100, ByVal pVariables As Variables)
    Me.mComponentMetadata = pComponentMetadata
    Me.mVariables = pVariables
  End Sub

  Private Sub cmbAction_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbAction.EditValueChanged
    Try
      If mLoading Then
        Exit Sub
      End If
      If mInputColumn Is Nothing Then
        Exit Sub
      End If
      lblPropInfo.Text = ""
      ' The tooltip and parameters both come from the XML action whose Name equals the enum name;
      ' an action missing from the XML gets an empty tooltip and an empty list, which hides the
      ' grid.
      mAction = CType(cmbAction.EditValue, DataCleansingActionEnum)
      If Me.mActionLookup.ContainsKey(mAction.ToString) Then Me.cmbAction.ToolTip = Me.mActionLookup(mAction.ToString).Description Else Me.cmbAction.ToolTip = ""
      ' Parameters are cloned so that edits in the grid leave the XML templates in mActionLookup
      ' unchanged for the next time the action is chosen.
      Dim params As New List(Of DataCleansingActionParameter)
      If Me.mActionLookup.ContainsKey(mAction.ToString) Then
        For Each parameter As DataCleansingActionParameter In Me.mActionLookup(mAction.ToString).ActionParameters
          params.Add(CType(parameter.Clone, DataCleansingActionParameter))
        Next
      End If
      Me.BindData(params)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Nothing or an empty list hides the caption and split container and clears the grid; otherwise
  ''' the list is bound and help for its first parameter is shown.
  ''' </summary>
  Public Sub BindData(ByVal pParameters As List(Of DataCleansingActionParameter))
    Dim bShowParameters As Boolean
    If pParameters Is Nothing OrElse pParameters.Count <= 0 Then
      bShowParameters = False
    ElseIf pParameters.Count > 0 Then
      bShowParameters = True
    Else
      bShowParameters = False
    End If
    lblParameters.Visible = bShowParameters
    SplitContainerControl1.Visible = bShowParameters
    If bShowParameters Then
      GridControl2.DataSource = pParameters
      ShowParameterHelp(pParameters(0))
    Else
      GridControl2.DataSource = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Only the displayed text of the name cell changes, to the template's DisplayName keyed by the
  ''' current action and the cell's name; the bound Name value stays as it is, and a blank
  ''' DisplayName keeps the raw name.
  ''' </summary>
  Private Sub GridView2_CustomDrawCell(ByVal sender As System.Object, ByVal e As RowCellCustomDrawEventArgs) Handles GridView2.CustomDrawCell
    Dim DisName As String

    Try
      Dim view As GridView = CType(sender, GridView)
      If e.RowHandle >= 0 AndAlso e.Column Is Me.colParaName Then
        If Me.mActionParametersLookup.ContainsKey(Me.Action.ToString & "_" & e.CellValue.ToString) Then
          DisName = Me.mActionParametersLookup(Me.Action.ToString & "_" & e.CellValue.ToString).DisplayName
          If Not String.IsNullOrEmpty(DisName) Then
            e.DisplayText = DisName
          End If
        End If
      End If
    Catch ex As Exception
    End Try

  End Sub

  Private Sub GridView2_FocusedRowChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView2.FocusedRowChanged
    Try
      Dim param As DataCleansingActionParameter = CType(GridView2.GetRow(e.FocusedRowHandle), DataCleansingActionParameter)
      mCurrentParameter = param
      ShowParameterHelp(param)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Shows the parameter name in bold and then a description, preferring the template's description
  ''' over the one carried by the parameter; with no parameter the help is cleared.
  ''' </summary>
  Private Sub ShowParameterHelp(ByVal para As DataCleansingActionParameter)
    If Not para Is Nothing AndAlso Me.mActionParametersLookup.ContainsKey(Me.Action.ToString & "_" & para.Name) Then
      Me.lblPropInfo.Text = "<b>" & para.Name & "</b><br>" & Me.mActionParametersLookup(Me.Action.ToString & "_" & para.Name).Description
    Else
      If Not para Is Nothing Then
        Me.lblPropInfo.Text = "<b>" & para.Name & "</b><br>" & para.Description
      Else
        Me.lblPropInfo.Text = ""
      End If
    End If
  End Sub

#Region "Populate Value "

  ''' <summary>
  ''' Records which popup button was pressed last; CloseUp and QueryCloseUp read it to decide
  ''' whether the new value is kept.
  ''' </summary>
  Private PopupDlgResult As DialogResult

  Private Sub CancelPopup()
    If Not PopupContainerControl1.OwnerEdit Is Nothing Then
      CType(PopupContainerControl1.OwnerEdit, PopupBaseEdit).CancelPopup()
    End If
  End Sub

  Private Sub ClosePopup()
    If Not PopupContainerControl1.OwnerEdit Is Nothing Then
      CType(PopupContainerControl1.OwnerEdit, PopupBaseEdit).ClosePopup()
    End If
  End Sub

  Private Sub cmdPopupEditOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPopupEditOK.Click
    Try
      ' The result is set before saving and closing so QueryCloseUp, raised by ClosePopup, sees OK
      ' and validates; the parameter is written before the popup closes.
      PopupDlgResult = DialogResult.OK
      Me.OnSaveParameters()
      Me.ClosePopup()
    Catch ex As Exception
    End Try
  End Sub

  Private Sub cmdPopupEditCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPopupEditCancel.Click
    Try
      PopupDlgResult = DialogResult.Cancel
      Me.CancelPopup()
    Catch ex As Exception
    End Try
  End Sub

  Private Sub RepositoryItemParameterValue_CloseUp(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.CloseUpEventArgs) Handles RepositoryItemParameterValue.CloseUp
    Try
      ' Any cancel path, the Cancel button or a cancel or immediate close mode, discards the
      ' editor value; ValidateValuePopupEdit returns True, so otherwise the value is accepted.
      If PopupDlgResult = DialogResult.Cancel OrElse e.CloseMode = PopupCloseMode.Cancel OrElse e.CloseMode = PopupCloseMode.Immediate Then
        e.AcceptValue = False
      ElseIf Not Me.ValidateValuePopupEdit Then
        e.AcceptValue = False
      End If
    Catch ex As Exception
    End Try
  End Sub

  Private Sub RepositoryItemParameterValue_QueryCloseUp(ByVal sender As Object, ByVal e As CancelEventArgs) Handles RepositoryItemParameterValue.QueryCloseUp
    Try
      If PopupDlgResult = DialogResult.OK Then
        If Not Me.ValidateValuePopupEdit Then
          e.Cancel = True
        End If
      End If
    Catch ex As Exception
    End Try
  End Sub


  ''' <summary>
  ''' The selected row is captured as CurrentParameter before the popup controls are filled from it.
  ''' When the editor already holds a value the result is reset to Cancel, so closing without OK
  ''' discards changes.
  ''' </summary>
  Private Sub RepositoryItemParameterValue_QueryPopUp(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RepositoryItemParameterValue.QueryPopUp
    Try
      Dim editor As PopupContainerEdit = CType(sender, PopupContainerEdit)
      Me.CurrentParameter = Me.GetSelectedParameter()
      Me.OnPopupEditValue()
      If Not editor.EditValue Is Nothing Then
        PopupDlgResult = DialogResult.Cancel
      End If
    Catch ex As Exception
    End Try
  End Sub

  Public CurrentParameter As DataCleansingActionParameter

  Public Sub OnPopupEditValue()
    ' Order matters: the type combo is set first because OnBindingTypeChange and
    ' PopulateParameterValue both read its value.
    Me.cmbParameterType.EditValue = CInt(Me.CurrentParameter.BindingType)
    Me.OnBindingTypeChange()
    Me.PopulateParameterValue()
  End Sub

  Public Sub PopulateParameterValue()
    Dim bindingType As ParameterTypeEnum = CType(Me.cmbParameterType.EditValue, ParameterTypeEnum)
    ' Column and variable bindings fill the list with the stored value preselected; any other type
    ' goes to ValueEdit1 with the parameter's data type and lookup settings.
    If bindingType = ParameterTypeEnum.Input_Column OrElse bindingType = ParameterTypeEnum.Input_Variable Then
      ' Populate List box with columns from input collection.
      If bindingType = ParameterTypeEnum.Input_Column Then
        PopulateColumns(CStr(Me.CurrentParameter.Value))
      Else
        PopulateVariables(CStr(Me.CurrentParameter.Value))
      End If
    Else
      Me.ValueEdit1.UseRadioForBoolean = True
      Me.ValueEdit1.SetValue(Me.CurrentParameter.Value, Me.CurrentParameter.DataType, Me.CurrentParameter.LookupValues _
                             , Me.CurrentParameter.LookupDel, "", Me.CurrentParameter.IsLookupReadOnly)
    End If
  End Sub

  Private bLoading As Boolean

  ''' <summary>
  ''' Each item shows the column name and carries a value string built from lineage ID and name. An
  ''' empty or "Unknown" selection leaves the ID blank so nothing is preselected; an ID of -1
  ''' preselects the column this picker edits. Only the component's first input is listed.
  ''' </summary>
  Public Sub PopulateColumns(ByVal SelectedColumn As String)
    Dim indx As Int32
    Dim val As String
    Dim lst As ImageComboBoxItem
    Dim column As IDTSInputColumn100
    lstVariablsOrColumns.Properties.Items.Clear()
    Dim selectedColumnID As String = ""
    If Not String.IsNullOrEmpty(SelectedColumn) AndAlso SelectedColumn <> "Unknown" Then
      selectedColumnID = CStr(DataCleansingActionParameter.GetColumnIDFromValueString(SelectedColumn))
    End If
    If Not Me.mComponentMetadata Is Nothing Then
      For Each column In Me.mComponentMetadata.InputCollection(0).InputColumnCollection
        val = DataCleansingActionParameter.GetColumnValueFromNameAndID(column.LineageID, column.Name)
        lst = New ImageComboBoxItem(column.Name, val, 1)
        indx = lstVariablsOrColumns.Properties.Items.Add(lst)

        If (column.LineageID.ToString = selectedColumnID) Then
          lstVariablsOrColumns.SelectedIndex = indx
        ElseIf selectedColumnID = "-1" AndAlso column.LineageID = InputColumn.LineageID Then ' Default to the current column
          lstVariablsOrColumns.SelectedIndex = indx
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' User variables are listed first with image index 2, then system variables with index 3; the
  ''' item whose qualified name equals the stored value is selected.
  ''' </summary>
  Public Sub PopulateVariables(ByVal SelectedVariableQualifiedName As String)
    Dim indx As Int32
    Dim lst As ImageComboBoxItem
    Dim v As Variable
    lstVariablsOrColumns.Properties.Items.Clear()
    If Not mVariables Is Nothing Then
      For Each v In mVariables
        If Not v.SystemVariable Then
          lst = New ImageComboBoxItem(v.QualifiedName, v.QualifiedName, 2)
          indx = lstVariablsOrColumns.Properties.Items.Add(lst)
          If v.QualifiedName = SelectedVariableQualifiedName Then
            lstVariablsOrColumns.SelectedIndex = indx
          End If
        End If
      Next
      For Each v In mVariables
        If v.SystemVariable Then
          lst = New ImageComboBoxItem(v.QualifiedName, v.QualifiedName, 3)
          indx = lstVariablsOrColumns.Properties.Items.Add(lst)
          If v.QualifiedName = SelectedVariableQualifiedName Then
            lstVariablsOrColumns.SelectedIndex = indx
          End If
        End If
      Next
    End If
  End Sub

  Public Sub OnSaveParameters()
    ' CurrentParameter is an element of the grid's list, so writing to it updates the bound data
    ' and RefreshData redraws the row.
    Me.CurrentParameter.Value = Me.ReadPopupParameterValue
    Me.CurrentParameter.BindingType = CType(Me.cmbParameterType.EditValue, ParameterTypeEnum)
    Me.GridView2.RefreshData()
  End Sub

  ''' <summary>
  ''' A type combo value of 0 reads the typed value from ValueEdit1; any other value reads the
  ''' list's selected value, or Nothing when no item is selected.
  ''' </summary>
  Public Function ReadPopupParameterValue() As Object
    If CInt(Me.cmbParameterType.EditValue) = 0 Then
      Return ValueEdit1.GetValue
    ElseIf Not lstVariablsOrColumns.SelectedItem Is Nothing Then
      Return lstVariablsOrColumns.EditValue
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Returns the first selected row, or Nothing when no row is selected.
  ''' </summary>
  Private Function GetSelectedParameter() As DataCleansingActionParameter
    Dim arr() As Int32 = GridView2.GetSelectedRows
    For Each i As Int32 In arr
      Return CType(GridView2.GetRow(i), DataCleansingActionParameter)
    Next
    Return Nothing
  End Function

  Private Function ValidateValuePopupEdit() As Boolean
    ' Validate or clean input here otherwise set error text and return false.
    Return True
  End Function

  Private Sub cmbParameterType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbParameterType.SelectedIndexChanged
    If bLoading Then
      Exit Sub
    End If
    Try
      Try
        ' AllowedBindingTypes is searched as plain text for the enum name, so a list such as
        ' "Input_Column,Input_Variable" allows both. A blank list allows any type, and a rejected
        ' choice shows a message and reverts the combo to the focused parameter's current type.
        If Not mCurrentParameter Is Nothing AndAlso Not String.IsNullOrEmpty(mCurrentParameter.AllowedBindingTypes) Then
          Dim sPat As String = (CType(Me.cmbParameterType.EditValue, ParameterTypeEnum)).ToString()
          Dim i As Int32 = mCurrentParameter.AllowedBindingTypes.IndexOf(sPat)
          If i < 0 Then
            MessageHandler.ShowErrorMessage("Selected binding type is not available for parameter [" & mCurrentParameter.Name & "]. Please select any of the following type [" & mCurrentParameter.AllowedBindingTypes & "]", "Error", Nothing, False)
            Me.cmbParameterType.EditValue = CInt(Me.mCurrentParameter.BindingType)
            Exit Sub
          End If
        End If
      Catch ex As Exception
      End Try
      ' Runs only when the check passes or was skipped; controls are toggled before being filled,
      ' as in OnPopupEditValue.
      Me.OnBindingTypeChange()
      Me.PopulateParameterValue()
    Catch ex As Exception
    End Try

  End Sub

  Public Sub OnBindingTypeChange()
    ' Value 0 shows the direct-value editor; any other value shows the list and captions it with
    ' the combo text plus " Name".
    If CInt(Me.cmbParameterType.EditValue) = 0 Then
      Me.ValueEdit1.Visible = True
      Me.lstVariablsOrColumns.Visible = False
      Me.lblValueCaption.Text = "Value"
    Else
      Me.lblValueCaption.Text = Me.cmbParameterType.Text.ToString & " Name"
      Me.ValueEdit1.Visible = False
      Me.lstVariablsOrColumns.Visible = True
    End If
  End Sub

#End Region

  Private Sub RepositoryItemParameterValue_FormatEditValue(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ConvertEditValueEventArgs) Handles RepositoryItemParameterValue.FormatEditValue
    Dim id As String

    Try
      ' Only values with "|" after the first character are treated as column value strings. A
      ' numeric ID of -1 shows the current input column's name, another numeric ID shows the name
      ' parsed from the string, and non-numeric IDs are left for default formatting.
      If Not e.Value Is Nothing AndAlso e.Value.ToString.IndexOf("|") > 0 Then
        id = CStr(DataCleansingActionParameter.GetColumnIDFromValueString(CStr(e.Value)))
        If IsNumeric(id) Then
          If id = "-1" Then
            e.Value = mInputColumn.Name
            e.Handled = True
          Else
            e.Value = DataCleansingActionParameter.GetColumnNameFromValueString(CStr(e.Value))
            e.Handled = True
          End If
        End If
      End If
    Catch ex As Exception
    End Try

  End Sub

  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub
  ''' <summary>
  ''' Must be called before an action is chosen. Any failure, such as a bad XML attribute or a
  ''' duplicate key from loading twice, is shown in a message box and the combo is left as it was.
  ''' </summary>
  Public Sub SetActions(ByVal actionXmlFileName As String, ByVal groupName As String)
    Try
      Me.LoadActionLookup(actionXmlFileName)
      Me.LoadActionsLookupEdit(groupName)
    Catch ex As Exception
      MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
    End Try
  End Sub

#Region "Retrieve Actions From Resource File"

  ''' <summary>
  ''' Expects /ActionList/Action nodes with a Name attribute; each Parameter node needs BindingType,
  ''' Name, DataType and AllowBlank attributes, and its Description and Value child elements are
  ''' copied when present.
  ''' </summary>
  Private Sub LoadActionLookup(ByVal actionXmlfileName As String)
    Dim doc As New XmlDocument()
    ' With no resolver, external DTDs and entities are not fetched while the resource is parsed.
    doc.XmlResolver = Nothing
    doc.LoadXml(Me.GetActionXML(actionXmlfileName))

    Const ActionXPath As String = "/ActionList/Action"

    Dim actionNodes As XmlNodeList = doc.SelectNodes(ActionXPath)
    For Each actionNode As XmlNode In actionNodes
      Dim action As New DataCleansingAction
      action.Name = actionNode.Attributes("Name").Value
      Dim param As DataCleansingActionParameter = Nothing
      Dim paraNode As XmlNode
      paraNode = actionNode.SelectSingleNode("Description")
      If Not paraNode Is Nothing Then
        action.Description = paraNode.InnerText
      End If
      Dim parameterNodes As XmlNodeList = actionNode.SelectNodes("Parameter")
      ' SelectNodes returns an empty list rather than Nothing when no Parameter nodes exist, so
      ' every action gets a list, possibly empty.
      If Not parameterNodes Is Nothing Then
        action.ActionParameters = New List(Of DataCleansingActionParameter)()
        Dim parameterNode As XmlNode
        For Each parameterNode In parameterNodes
          param = New DataCleansingActionParameter( _
                                ParseBindingType(parameterNode.Attributes("BindingType").Value), _
                                parameterNode.Attributes("Name").Value, _
                                parameterNode.Attributes("DataType").Value, Nothing, _
                                Me.ParseBool(parameterNode.Attributes("AllowBlank").Value))
          param.LookupValues = Convert.ToString(ZENMEFEN.TaskFactory.CommonMethods.XMLGetAttributeValue(parameterNode, "LookupValues"))
          param.LookupDel = Convert.ToString(ZENMEFEN.TaskFactory.CommonMethods.XMLGetAttributeValue(parameterNode, "LookupDel"))
          param.IsLookupReadOnly = Convert.ToBoolean(ZENMEFEN.TaskFactory.CommonMethods.XMLGetAttributeValue(parameterNode, "IsLookupReadOnly"))
          param.AllowedBindingTypes = Convert.ToString(ZENMEFEN.TaskFactory.CommonMethods.XMLGetAttributeValue(parameterNode, "AllowedBindingTypes"))
          param.DisplayName = Convert.ToString(ZENMEFEN.TaskFactory.CommonMethods.XMLGetAttributeValue(parameterNode, "DisplayName"))
          paraNode = parameterNode.SelectSingleNode("Description")
          If Not paraNode Is Nothing Then
            param.Description = paraNode.InnerText
          End If
          paraNode = parameterNode.SelectSingleNode("Value")
          If Not paraNode Is Nothing Then
            param.Value = paraNode.InnerText
          End If
          action.ActionParameters.Add(param)
          ' Dictionary.Add throws on a repeated action/parameter pair, which stops the load and is
          ' reported by SetActions.
          Me.mActionParametersLookup.Add(action.Name & "_" & param.Name, param)
        Next
      End If
      ' An action already added by an earlier node throws here in the same way.
      Me.mActionLookup.Add(action.Name, action)
    Next

  End Sub

  ''' <summary>
  ''' Case-insensitive: "TRUE" or "true" gives True, "false" or an empty string gives False, and any
  ''' other text throws, aborting the whole load.
  ''' </summary>
  Private Function ParseBool(ByVal val As Object) As Boolean
    If val Is Nothing Then
      Return False
    Else
      Select Case val.ToString.ToUpper
        Case Boolean.TrueString.ToUpper
          Return True
        Case Boolean.FalseString.ToUpper, ""
          Return False
        Case Else
          Throw New Exception("Cannot parse Boolean Value [" & val.ToString & "]")
      End Select
    End If
  End Function

  ''' <summary>
  ''' Matches the enum member names ignoring case, so "input_column" gives Input_Column; unknown
  ''' text throws.
  ''' </summary>
  Private Function ParseBindingType(ByVal sType As String) As ParameterTypeEnum
    Select Case sType.ToString.ToUpper
      Case ParameterTypeEnum.Direct_Input.ToString.ToUpper
        Return ParameterTypeEnum.Direct_Input
      Case ParameterTypeEnum.Input_Column.ToString.ToUpper
        Return ParameterTypeEnum.Input_Column
      Case ParameterTypeEnum.Input_Variable.ToString.ToUpper
        Return ParameterTypeEnum.Input_Variable
      Case Else
        Throw New Exception("Cannot parse BindingType [" & sType & "]")
    End Select
  End Function

  ''' <summary>
  ''' fileName must be the full manifest resource name inside the executing assembly; the whole
  ''' resource is read as text and both reader and stream are closed before returning.
  ''' </summary>
  Private Function GetActionXML(ByVal fileName As String) As String
    Dim actionStream As IO.Stream
    Dim reader As IO.StreamReader
    Dim xmlText As String

    actionStream = Assembly.GetExecutingAssembly().GetManifestResourceStream(fileName)
    reader = New IO.StreamReader(actionStream)
    xmlText = reader.ReadToEnd()
    reader.Close()
    actionStream.Close()

    Return xmlText
  End Function

#End Region

  ''' <summary>
  ''' Opens the help text in a dialog where it can be copied; double-clicking the help label uses
  ''' the same handler.
  ''' </summary>
  Private Sub cmdView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdView.Click
    Dim s As String
    Try
      Using f As New CopyMessageForm
      s = Me.lblPropInfo.Text
      f.Message = s
      f.ShowDialog()
      End Using
    Catch ex As Exception
    End Try
  End Sub

  Private Sub lblPropInfo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPropInfo.DoubleClick
    cmdView_Click(sender, e)
  End Sub

End Class
End Namespace
