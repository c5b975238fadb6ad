' Provides a control for picking a data-cleansing action for one input column and editing that
' action's parameters. The constructor reads an embedded XML resource into two dictionaries:
' actions by name, and parameter definitions keyed "ActionName_ParameterName". Choosing an action
' clones its parameter definitions into a new list bound to GridView2, whose cells and help label
' look up display names and descriptions by that key. A parameter value is edited in a popup:
' QueryPopUp loads the selected row into either ValueEdit1 or a column/variable list, and OK
' writes the value and binding type back to the row. InputColumn must be set before action changes
' take effect, and InitializeMembers must be called before the popup can list columns or
' variables.
Imports System.Reflection
Imports System.Xml
Imports System.IO
Imports ZENMEFEN.TaskFactory.Enums
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Repository


Namespace DataCleansingTransform.UI
Public Class DataCleansingActionPicker

    ''' <summary>
    ''' Column being configured. Action changes are ignored while it is Nothing. Its LineageID picks
    ''' the default column and its Name is shown for composite values whose ID is -1.
    ''' </summary>
    Dim mInputColumn As DataCleansingInputColumn
    ''' <summary>
    ''' Set by InitializeMembers. PopulateColumns lists the columns of its first input.
    ''' </summary>
    Dim mComponentMetadata As IDTSComponentMetaData100
    ''' <summary>
    ''' Set by InitializeMembers and enumerated by PopulateVariables; while Nothing the list stays
    ''' empty.
    ''' </summary>
    Dim mVariables As Variables
    ''' <summary>
    ''' Keyed "ActionName_ParameterName"; for example, parameter "X" of action "A" is stored under
    ''' "A_X". Holds the same instances as the action lists in mActionLookup. A duplicate key makes
    ''' Add throw, and the constructor reports the error.
    ''' </summary>
    Dim mActionParametersLookup As New Dictionary(Of String, DataCleansingActionParameter)
    ''' <summary>
    ''' Keyed by each Action element's Name attribute; the name must match
    ''' DataCleansingActionEnum.ToString for cmbAction_EditValueChanged to find it.
    ''' </summary>
    Dim mActionLookup As New Dictionary(Of String, DataCleansingAction)
    Public ReadOnly Property ActionLookup() As Dictionary(Of String, DataCleansingAction)
        Get
            Return mActionLookup
        End Get
    End Property

    ''' <summary>
    ''' Raised while Action is set from code, so cmbAction_EditValueChanged keeps the bound
    ''' parameters instead of replacing them with fresh defaults.
    ''' </summary>
    Dim mLoading As Boolean

    ''' <summary>
    ''' Setting the action from code leaves the grid untouched; any exception from the editor is
    ''' swallowed.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Property Action() As DataCleansingActionEnum
        Get
            Return CInt(cmbAction.EditValue)
        End Get
        Set(ByVal value As DataCleansingActionEnum)
            mLoading = True
            Try
                cmbAction.EditValue = value
            Catch ex As Exception
            End Try
            mLoading = False
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Property InputColumn() As DataCleansingInputColumn
        Get
            Return mInputColumn
        End Get
        Set(ByVal value As DataCleansingInputColumn)
            mInputColumn = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the list instance bound to the grid, so values saved through the popup show up here;
    ''' Nothing when the action has no parameters.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property ActionParameters() As List(Of DataCleansingActionParameter)
        Get
            If GridControl2.DataSource Is Nothing Then Return Nothing
            Return CType(GridControl2.DataSource, List(Of DataCleansingActionParameter))
        End Get
    End Property
    ''' <summary>
    ''' Fills cmbAction from DataCleansingActionEnum through the shared combo helper.
    ''' </summary>
    Private Sub DataCleansingActionPicker_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            BaseForm.LoadComboBoxWithEnum(cmbAction, GetType(DataCleansingActionEnum), "Select Action")
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' If the resource fails to load, the error is shown and the lookups keep whatever actions were
    ''' added before the failure.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Try
            LoadActionLookup()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub
    ''' <summary>
    ''' Must run before a Column or Variable binding is edited; otherwise the popup list stays
    ''' empty.
    ''' </summary>
    Sub InitializeMembers(ByVal pComponentMetadata As IDTSComponentMetaData100, ByVal pVariables As Variables)

        mComponentMetadata = pComponentMetadata
        mVariables = pVariables

    End Sub

    Private Sub cmbAction_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAction.EditValueChanged
        Try
            ' Skips programmatic changes made through the Action setter.
            If mLoading Then Exit Sub
            If mInputColumn Is Nothing Then
                Exit Sub
            End If
            lblPropInfo.Text = ""
            Dim lAction As DataCleansingActionEnum = cmbAction.EditValue


            ' An action missing from the lookup gets an empty tooltip and an empty parameter list.
            cmbAction.ToolTip = If(mActionLookup.ContainsKey(lAction.ToString), mActionLookup(lAction.ToString).Description, "")
            'Clone new instance of parameters from the definition
            Dim lParams As New List(Of DataCleansingActionParameter)
            ' Cloning gives each choice its own list, so editing values never changes the shared
            ' definitions in the lookups.
            If mActionLookup.ContainsKey(lAction.ToString) Then
                For Each p As DataCleansingActionParameter In mActionLookup(lAction.ToString).ActionParameters
                    lParams.Add(CType(p.Clone, DataCleansingActionParameter))
                Next

            End If
            ' An action with no parameters hides the grid area.
            BindData(lParams)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Nothing or an empty list hides the label and split container and unbinds the grid. Otherwise
    ''' the list itself is bound (not a copy) and help for the first parameter is shown. Callers can
    ''' pass saved parameters here, after setting Action, to restore an earlier configuration.
    ''' </summary>
    Public Sub BindData(ByVal pParameters As List(Of DataCleansingActionParameter))
        Dim lHasParams As Boolean
        If pParameters Is Nothing OrElse pParameters.Count <= 0 Then
            lHasParams = False
        ElseIf pParameters.Count > 0 Then
            lHasParams = True
        Else
            lHasParams = False
        End If
        lblParameters.Visible = lHasParams
        SplitContainerControl1.Visible = lHasParams
        If lHasParams Then
            GridControl2.DataSource = pParameters
            ShowParameterHelp(CType(pParameters(0), DataCleansingActionParameter))
        Else
            GridControl2.DataSource = Nothing
        End If

    End Sub

 
    ''' <summary>
    ''' Changes only the text drawn in the name column to the definition's DisplayName; the row's
    ''' Name value is unchanged. Negative row handles are skipped, and an empty DisplayName leaves
    ''' the raw name.
    ''' </summary>
    Private Sub GridView2_CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles GridView2.CustomDrawCell
        Try
            Dim view As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)
            If e.RowHandle < 0 Then Exit Sub
            If Not e.Column Is colParaName Then Exit Sub
            ' Uses the same "ActionName_ParameterName" key that LoadActionLookup built, based on
            ' the action currently shown in cmbAction.
            Dim lKey As String = Action.ToString & "_" & e.CellValue.ToString
            If mActionParametersLookup.ContainsKey(lKey) Then
                Dim lDisplayName As String = mActionParametersLookup(lKey).DisplayName
                If Not String.IsNullOrEmpty(lDisplayName) Then e.DisplayText = lDisplayName
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Records the focused row in mCurrentParameter, which cmbParameterType_SelectedIndexChanged
    ''' checks against AllowedBindingTypes, and updates the help text.
    ''' </summary>
    Private Sub GridView2_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView2.FocusedRowChanged
        Try

            Dim para As DataCleansingActionParameter = GridView2.GetRow(e.FocusedRowHandle)
            mCurrentParameter = para
            ShowParameterHelp(para)

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Prefers the description from the definition lookup over the row's own Description. The text
    ''' is the name in bold tags, a line break tag, then the description, or empty when there is no
    ''' row.
    ''' </summary>
    Private Sub ShowParameterHelp(ByVal para As DataCleansingActionParameter)
        If para IsNot Nothing AndAlso mActionParametersLookup.ContainsKey(Action.ToString & "_" & para.Name) Then
            lblPropInfo.Text = "<b>" & para.Name & "</b>" & "<br>" & mActionParametersLookup(Action.ToString & "_" & para.Name).Description
        Else
            If para IsNot Nothing Then
                lblPropInfo.Text = "<b>" & para.Name & "</b>" & "<br>" & para.Description
            Else
                lblPropInfo.Text = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' Records how the popup was closed; QueryCloseUp and CloseUp read it to decide whether to keep
    ''' the edited value.
    ''' </summary>
    Private PopupDlgResult As System.Windows.Forms.DialogResult

    Private Sub CancelPopup()
        If Me.PopupContainerControl1.OwnerEdit IsNot Nothing Then Me.PopupContainerControl1.OwnerEdit.CancelPopup()
    End Sub
    Private Sub ClosePopup()
        If Me.PopupContainerControl1.OwnerEdit IsNot Nothing Then Me.PopupContainerControl1.OwnerEdit.ClosePopup()
    End Sub
    ''' <summary>
    ''' The result is set to OK and the value saved before ClosePopup, so the close-up events that
    ''' follow see OK and CurrentParameter already holds the new value.
    ''' </summary>
    Private Sub cmdPopupEditOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPopupEditOK.Click
        Try
            PopupDlgResult = System.Windows.Forms.DialogResult.OK
            OnSaveParameters()
            ClosePopup()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Marks the result Cancel before closing so CloseUp rejects the editor value.
    ''' </summary>
    Private Sub cmdPopupEditCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPopupEditCancel.Click
        Try
            PopupDlgResult = System.Windows.Forms.DialogResult.Cancel
            CancelPopup()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rejects the editor value when the Cancel button was used or the popup closed by cancel or
    ''' immediate mode. Otherwise the value is accepted only if validation passes.
    ''' </summary>
    Private Sub RepositoryItemParameterValue_CloseUp(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.CloseUpEventArgs) Handles RepositoryItemParameterValue.CloseUp
        Try
        
            If Me.PopupDlgResult = Windows.Forms.DialogResult.Cancel OrElse e.CloseMode = DevExpress.XtraEditors.PopupCloseMode.Cancel OrElse e.CloseMode = DevExpress.XtraEditors.PopupCloseMode.Immediate Then
                e.AcceptValue = False
            Else
                If ValidateValuePopupEdit() = False Then
                    e.AcceptValue = False
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' After OK, a failed validation cancels the close so the popup stays open.
    ''' </summary>
    Private Sub RepositoryItemParameterValue_QueryCloseUp(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RepositoryItemParameterValue.QueryCloseUp
        Try
            If Me.PopupDlgResult = System.Windows.Forms.DialogResult.OK Then
                If Not ValidateValuePopupEdit() Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub 'RepositoryItemParameterValue_QueryCloseUp

    ''' <summary>
    ''' Captures the selected grid row as CurrentParameter and loads its editors before the popup
    ''' opens. A cell that already has a value starts with the result set to Cancel, so closing
    ''' without OK keeps the old value.
    ''' </summary>
    Private Sub RepositoryItemParameterValue_QueryPopUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RepositoryItemParameterValue.QueryPopUp
        Try
            Dim edit As DevExpress.XtraEditors.PopupContainerEdit = CType(sender, DevExpress.XtraEditors.PopupContainerEdit)
            CurrentParameter = GetSelectedParameter()
            OnPopupEditValue()
            If edit.EditValue IsNot Nothing Then
                PopupDlgResult = System.Windows.Forms.DialogResult.Cancel
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the binding type combo from the parameter first, so OnBindingTypeChange shows the
    ''' matching editor before PopulateParameterValue fills it.
    ''' </summary>
    Sub OnPopupEditValue()
        Me.cmbParameterType.EditValue = Convert.ToInt32(CurrentParameter.BindingType)
        OnBindingTypeChange()
        PopulateParameterValue()

    End Sub
    ''' <summary>
    ''' Column and Variable bindings fill the list and preselect the stored value; any other type
    ''' loads ValueEdit1 with the parameter's data type and lookup settings.
    ''' </summary>
    Sub PopulateParameterValue()
        Dim lParameterType As ParameterTypeEnum = Me.cmbParameterType.EditValue
        If lParameterType = ParameterTypeEnum.Column OrElse lParameterType = ParameterTypeEnum.Variable Then
            'Lookup column/variable
            If lParameterType = ParameterTypeEnum.Column Then
                PopulateColumns(Convert.ToString(CurrentParameter.Value))
            Else
                PopulateVariables(Convert.ToString(CurrentParameter.Value))
            End If
        Else
            'Values editor
            Me.ValueEdit1.UseRadioForBoolean = True
            Me.ValueEdit1.SetValue(CurrentParameter.Value, CurrentParameter.DataType, CurrentParameter.LookupValues, CurrentParameter.LookupDel, "", CurrentParameter.IsLookupReadOnly)
        End If
    End Sub


    ''' <summary>
    ''' Each input column becomes an item whose value is the composite string built from its lineage
    ''' ID and name. The item whose LineageID equals the stored ID is selected. For example, a
    ''' stored ID of 42 selects the column with LineageID 42. ID -1 selects the picker's own input
    ''' column, which must then be set. An empty stored value selects nothing.
    ''' </summary>
    Sub PopulateColumns(ByVal SelectedColumn As String)
        Me.lstVariablsOrColumns.Properties.Items.Clear()
        Dim lSelectIndex As Integer
        Dim lCompositeValue As String
        Dim lCol As IDTSInputColumn100

        Dim lSelectedColumnId As String = ""
        If Not String.IsNullOrEmpty(SelectedColumn) OrElse SelectedColumn = "Unknown" Then
            lSelectedColumnId = DataCleansingActionParameter.GetColumnIDFromValueString(SelectedColumn).ToString
        End If
        If mComponentMetadata IsNot Nothing Then
            For Each lCol In mComponentMetadata.InputCollection(0).InputColumnCollection
                lCompositeValue = DataCleansingActionParameter.GetColumnValueFromNameAndID(lCol.LineageID, lCol.Name)
                Dim lItem As New DevExpress.XtraEditors.Controls.ImageComboBoxItem(lCol.Name, lCompositeValue, 1)
                lSelectIndex = Me.lstVariablsOrColumns.Properties.Items.Add(lItem)
                If lCol.LineageID.ToString = lSelectedColumnId Then
                    'Found
                    Me.lstVariablsOrColumns.SelectedIndex = lSelectIndex
                ElseIf lSelectedColumnId = "-1" Then
                    If lCol.LineageID = mInputColumn.LineageID Then
                        'New column,  
                        Me.lstVariablsOrColumns.SelectedIndex = lSelectIndex
                    End If
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' User variables are listed first (image index 2), then system variables (image index 3). The
    ''' item whose qualified name equals the stored value is selected, so the stored value must be
    ''' the full qualified name.
    ''' </summary>
    Sub PopulateVariables(ByVal SelectedVariableQualifiedName As String)
        Me.lstVariablsOrColumns.Properties.Items.Clear()
        If mVariables IsNot Nothing Then
            Dim lSelectIndex As Integer
            Dim var As Variable
            For Each var In mVariables
                If Not var.SystemVariable Then
                    Dim lItem As New DevExpress.XtraEditors.Controls.ImageComboBoxItem(var.QualifiedName, var.QualifiedName, 2)
                    lSelectIndex = Me.lstVariablsOrColumns.Properties.Items.Add(lItem)
                    If var.QualifiedName = SelectedVariableQualifiedName Then
                        Me.lstVariablsOrColumns.SelectedIndex = lSelectIndex
                    End If
                End If
            Next
            For Each var In mVariables
                If var.SystemVariable Then
                    Dim lItem As New DevExpress.XtraEditors.Controls.ImageComboBoxItem(var.QualifiedName, var.QualifiedName, 3)
                    lSelectIndex = Me.lstVariablsOrColumns.Properties.Items.Add(lItem)
                    If var.QualifiedName = SelectedVariableQualifiedName Then
                        Me.lstVariablsOrColumns.SelectedIndex = lSelectIndex
                    End If
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' CurrentParameter is the grid's own row object, so this updates the bound list directly;
    ''' RefreshData then redraws the cells.
    ''' </summary>
    Public Sub OnSaveParameters()
        CurrentParameter.Value = ReadPopupParameterValue()
        CurrentParameter.BindingType = CType(CInt(Me.cmbParameterType.EditValue), ParameterTypeEnum)
        GridView2.RefreshData()
    End Sub
    ''' <summary>
    ''' Binding type value 0 reads ValueEdit1. Other types read the list's EditValue: a composite
    ''' string for a column or a qualified name for a variable. Returns Nothing when no list item is
    ''' selected.
    ''' </summary>
    Function ReadPopupParameterValue() As Object
        If CInt(Me.cmbParameterType.EditValue) = 0 Then
            Return Me.ValueEdit1.GetValue
        ElseIf Me.lstVariablsOrColumns.SelectedItem IsNot Nothing Then
            Return Me.lstVariablsOrColumns.EditValue
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Tracks the focused grid row; used only for the allowed-binding-type check.
    ''' </summary>
    Dim mCurrentParameter As DataCleansingActionParameter
    ''' <summary>
    ''' Row captured when the popup opens. OnPopupEditValue and OnSaveParameters read and write it,
    ''' so it must be set before either runs.
    ''' </summary>
    Public CurrentParameter As DataCleansingActionParameter
    ''' <summary>
    ''' Returns the first selected row, or Nothing when no row is selected.
    ''' </summary>
    Private Function GetSelectedParameter() As DataCleansingActionParameter

        Dim nRowHandles() As Integer = Me.GridView2.GetSelectedRows
        For Each lRowHandle As Integer In nRowHandles
            Return CType(GridView2.GetRow(lRowHandle), DataCleansingActionParameter)
        Next
        Return Nothing
    End Function
    Private Function ValidateValuePopupEdit() As Boolean
        Return True
    End Function

    Private bLoading As Boolean
    ''' <summary>
    ''' Checks the chosen type's enum name as a substring of AllowedBindingTypes. For example, with
    ''' a value such as "DirectInput,Column", choosing Variable gives IndexOf -1, so an error is
    ''' shown and the combo reverts to the parameter's current type. An empty AllowedBindingTypes
    ''' allows every type.
    ''' </summary>
    Private Sub cmbParameterType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbParameterType.SelectedIndexChanged
        If bLoading Then Exit Sub
        Try
            Try
                If Not mCurrentParameter Is Nothing AndAlso Not String.IsNullOrEmpty(mCurrentParameter.AllowedBindingTypes) Then
                    Dim i As Int32 = mCurrentParameter.AllowedBindingTypes.IndexOf(CType(Me.cmbParameterType.EditValue, ParameterTypeEnum).ToString)
                    If i < 0 Then
                        MessageHandler.ShowErrorMessage("Selected binding type is not available for parameter [" & mCurrentParameter.Name & "]. Please select any of the following type [" & mCurrentParameter.AllowedBindingTypes & "]", "Error", Nothing, False)
                        Me.cmbParameterType.EditValue = CInt(mCurrentParameter.BindingType)
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
            End Try


            ' Once accepted, the editor is switched and refilled for the new type in the same
            ' order as OnPopupEditValue.
            OnBindingTypeChange()
            PopulateParameterValue()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Type value 0 shows ValueEdit1 with the caption "Value". Any other type shows the list, with
    ''' a caption made from the combo text, such as "Column Name".
    ''' </summary>
    Sub OnBindingTypeChange()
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

    ''' <summary>
    ''' Shows a composite column value (one with "|" after its first character) as just the column
    ''' name. An ID of -1 shows the picker's input column name. A non-numeric ID leaves the text
    ''' unchanged.
    ''' </summary>
    Private Sub RepositoryItemParameterValue_FormatEditValue(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ConvertEditValueEventArgs) Handles RepositoryItemParameterValue.FormatEditValue
        Try
            If e.Value IsNot Nothing AndAlso e.Value.ToString.IndexOf("|") > 0 Then
                ' Composite column value string
                Dim lId As String = DataCleansingActionParameter.GetColumnIDFromValueString(e.Value.ToString).ToString
                If IsNumeric(lId) Then
                    If lId = "-1" Then
                        e.Value = mInputColumn.Name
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
    ''' Each Action element becomes a DataCleansingAction with its Name attribute, optional
    ''' Description and Parameter children. BindingType, Name, DataType and AllowBlank are read
    ''' directly and must be present. The other attributes go through
    ''' CommonMethods.XMLGetAttributeValue. A Value element supplies the default value as text.
    ''' </summary>
    Sub LoadActionLookup()
        Dim lDoc As New XmlDocument
        lDoc.LoadXml(GetActionXML)
        Dim lActionList As XmlNodeList = lDoc.SelectNodes("/ActionList/Action")
        Dim lActionNode As XmlNode
        Dim lParametersNode As XmlNodeList
        Dim lParameterNode As XmlNode
        Dim lAction As DataCleansingAction
        Dim lParameter As DataCleansingActionParameter
        Dim lNode As XmlNode
        For Each lActionNode In lActionList
            lAction = New DataCleansingAction
            lAction.Name = lActionNode.Attributes("Name").Value

            lParameter = Nothing
            lNode = lActionNode.SelectSingleNode("Description")
            If lNode IsNot Nothing Then lAction.Description = lNode.InnerText

            ' SelectNodes returns an empty list when nothing matches, so every action gets a
            ' parameter list, possibly empty.
            lParametersNode = lActionNode.SelectNodes("Parameter")
            If lParametersNode IsNot Nothing Then
                lAction.ActionParameters = New List(Of DataCleansingActionParameter)
                For Each lParameterNode In lParametersNode
                    lParameter = New DataCleansingActionParameter(ParseBindingType(lParameterNode.Attributes("BindingType").Value), lParameterNode.Attributes("Name").Value, _
                             lParameterNode.Attributes("DataType").Value, _
                             Nothing, ParseBool(lParameterNode.Attributes("AllowBlank").Value))
                    lParameter.LookupValues = CommonMethods.XMLGetAttributeValue(lParameterNode, "LookupValues")
                    lParameter.LookupDel = CommonMethods.XMLGetAttributeValue(lParameterNode, "LookupDel")
                    lParameter.IsLookupReadOnly = Convert.ToBoolean(CommonMethods.XMLGetAttributeValue(lParameterNode, "IsLookupReadOnly"))
                    lParameter.AllowedBindingTypes = CommonMethods.XMLGetAttributeValue(lParameterNode, "AllowedBindingTypes")
                    lParameter.DisplayName = CommonMethods.XMLGetAttributeValue(lParameterNode, "DisplayName")
                    lNode = lParameterNode.SelectSingleNode("Description")
                    If lNode IsNot Nothing Then lParameter.Description = lNode.InnerText
                    lNode = lParameterNode.SelectSingleNode("Value")
                    If lNode IsNot Nothing Then lParameter.Value = lNode.InnerText
                    lAction.ActionParameters.Add(lParameter)

                    ' The same instance goes into both the action's list and the flat lookup; grid
                    ' rows are clones, so neither copy is edited.
                    mActionParametersLookup.Add(lAction.Name & "_" & lParameter.Name, lParameter)
                Next
            End If
            ' A duplicate action name makes Add throw, which stops loading the remaining actions.
            mActionLookup.Add(lAction.Name, lAction)
        Next
    End Sub

    ''' <summary>
    ''' Case-insensitive. Nothing and "" give False, and "true" becomes "TRUE", which gives True.
    ''' Any other text throws, so a bad resource fails the load.
    ''' </summary>
    Private Function ParseBool(ByVal val As Object) As Boolean
        If val Is Nothing Then Return False
        Select Case val.ToString.ToUpper
            Case "TRUE"
                Return True
            Case "", "FALSE"
                Return False
            Case Else
                Throw New Exception("Cannot parse Boolean Value [" & val.ToString & "]")
        End Select
    End Function
    ''' <summary>
    ''' Compares against the upper-cased enum names, so "column" becomes Column. Any other text
    ''' throws.
    ''' </summary>
    Private Function ParseBindingType(ByVal sType As String) As ParameterTypeEnum
        Select Case sType.ToString.ToUpper
            Case ParameterTypeEnum.DirectInput.ToString.ToUpper
                Return ParameterTypeEnum.DirectInput
            Case ParameterTypeEnum.Column.ToString.ToUpper
                Return ParameterTypeEnum.Column
            Case ParameterTypeEnum.Variable.ToString.ToUpper
                Return ParameterTypeEnum.Variable
            Case Else
                Throw New Exception("Cannot parse BindingType [" & sType & "]")
        End Select
    End Function
    ''' <summary>
    ''' The manifest name must match the embedded resource exactly. If it does not, the stream is
    ''' Nothing, the StreamReader constructor throws, and the constructor reports the error.
    ''' </summary>
    Private Function GetActionXML() As String
        Dim lAssy As [Assembly] = [Assembly].GetExecutingAssembly()
        Dim lXmlStream As System.IO.Stream
        Dim lXML As String
        Dim lReader As StreamReader
        Dim lResourceName As String = "ZENMEFEN.TaskFactory.DataCleansingActions.xml"
        lXmlStream = lAssy.GetManifestResourceStream(lResourceName)
        lReader = New StreamReader(lXmlStream)
        lXML = lReader.ReadToEnd
        lReader.Close()
        lXmlStream.Close()
        Return lXML

    End Function
    ''' <summary>
    ''' Opens the help text, including its markup tags, in a CopyMessageForm; Using disposes the
    ''' form after the dialog closes.
    ''' </summary>
    Private Sub cmdView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdView.Click
        Try
            Using sForm As New CopyMessageForm
            sForm.Message = Me.lblPropInfo.Text
            sForm.ShowDialog()
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking the help label does the same as the View button.
    ''' </summary>
    Private Sub lblPropInfo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPropInfo.DoubleClick
        cmdView_Click(sender, e)
    End Sub
End Class

End Namespace
