' A user control for picking one data cleansing action for a single input column and setting that
' action's parameters. SetActions reads action definitions from an embedded XML resource into two
' dictionaries: actions by name, and parameter templates by "Action_Parameter". It then fills the
' action combo with the enum members of one group plus NoAction. Choosing an action clones its
' template parameters into the grid through BindData, and focusing a row shows that parameter's
' description. The value popup edits one parameter as a direct value, an input column or a
' variable, and OK writes the result back to the row. InitializeMembers supplies the metadata and
' variables the popup lists need, and InputColumn must be set or action changes are ignored.
Imports ZENMEFEN.TaskFactory.Enums
Imports Microsoft.SqlServer.Dts.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.DataCleansingTransform.Wizard
Imports System.ComponentModel
Imports System.Xml

Namespace DataCleansingTransform.UI
Public Class BaseDataCleansingActionPicker
    Private mAction As DataCleansingActionEnum
    ''' <summary>
    ''' The column being configured: a parameter value whose column ID is -1 stands for it, both
    ''' when preselecting in PopulateColumns and when formatting in FormatEditValue.
    ''' </summary>
    Private mInputColumn As DataCleansingInputColumn
    ''' <summary>
    ''' Set by InitializeMembers; its first input's columns fill the popup list when a parameter is
    ''' bound to a column.
    ''' </summary>
    Private mMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100
    Private mVariables As Variables

    ''' <summary>
    ''' Template parameters from the XML keyed as "ActionName_ParameterName", for example
    ''' "X_Length"; used for display names and descriptions only. Add throws on a repeated key, so
    ''' each pair must be unique and the dictionary filled once.
    ''' </summary>
    Private mParameterLookup As New Generic.Dictionary(Of String, DataCleansingActionParameter)
    ''' <summary>
    ''' Keyed by the XML Name attribute and looked up with the enum member's ToString, so action
    ''' names in the XML must match enum member names exactly.
    ''' </summary>
    Private mActionLookup As New Generic.Dictionary(Of String, DataCleansingAction)
    ''' <summary>
    ''' While True, cmbAction_EditValueChanged returns at once, so programmatic selections do not
    ''' rebind the grid.
    ''' </summary>
    Private IsLastActionSelection As Boolean
    ''' <summary>
    ''' Parameter of the focused grid row; its AllowedBindingTypes governs which binding types the
    ''' popup accepts.
    ''' </summary>
    Private mCurrentParameterType As DataCleansingActionParameter
    ''' <summary>
    ''' Records which popup button was pressed last; QueryCloseUp and CloseUp read it to decide
    ''' whether the edited value is kept.
    ''' </summary>
    Private MessageBoxResult As System.Windows.Forms.DialogResult
    ''' <summary>
    ''' The grid row whose value popup is open, taken from the grid in QueryPopUp and written back
    ''' by OnSaveParameters.
    ''' </summary>
    Public CurrentParameter As DataCleansingActionParameter
    ''' <summary>
    ''' When True, the binding type change handler does nothing.
    ''' </summary>
    Private mbUserChangedDataType As Boolean

#Region "Properties"
    ''' <summary>
    ''' Returns the dictionary itself, so callers see and can change the loaded definitions.
    ''' </summary>
    Public ReadOnly Property ActionLookup() As Generic.Dictionary(Of String, DataCleansingAction)
        Get
            Return mActionLookup
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Action() As DataCleansingActionEnum
        Get

            ' The enum name of this value is the prefix of every mParameterLookup key used while
            ' drawing cells and showing descriptions.
            Return CType(cmbAction.EditValue, DataCleansingActionEnum)

        End Get
        Set(ByVal value As DataCleansingActionEnum)
            ' Setting the flag keeps the change handler from replacing the grid with fresh
            ' template clones, so a caller restoring saved settings can bind its own parameters
            ' with BindData afterwards.
            IsLastActionSelection = True
            ' Any exception from the editor is ignored, and the flag is still cleared below.
            Try
                cmbAction.EditValue = value
            Catch ex As Exception

            End Try
            IsLastActionSelection = False
        End Set
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property OutputAction() As OutputActionEnum
        Get

            Return CType(ColumnActionLookupEdit.EditValue, OutputActionEnum)

        End Get
        Set(ByVal value As OutputActionEnum)
            ' Same guard as Action, so the assignment is treated as programmatic.
            IsLastActionSelection = True
            Try
                ColumnActionLookupEdit.EditValue = value
            Catch ex As Exception

            End Try
            IsLastActionSelection = False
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

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ActionParameters() As List(Of DataCleansingActionParameter)
        Get
            ' Returns the grid's bound list itself, so values saved through the popup appear here;
            ' Nothing when the selected action has no parameters.
            If Me.GridControl2.DataSource Is Nothing Then Return Nothing
            Return CType(Me.GridControl2.DataSource, List(Of DataCleansingActionParameter))
        End Get

    End Property
#End Region

#Region "Formload"
    Private Sub BaseDataCleansingActionPicker_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Fills the output action combo from OutputActionEnum when the control loads; any
            ' failure leaves it empty without a message.
            ZENMEFEN.TaskFactory.BaseForm.LoadComboBoxWithEnum(Me.ColumnActionLookupEdit, GetType(ZENMEFEN.TaskFactory.Enums.OutputActionEnum), "Select Column Action")

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Overrideables"
    ''' <summary>
    ''' Builds the list only while the combo has no data source, so a later call with another group
    ''' name changes nothing.
    ''' </summary>
    Private Sub LoadCmbAction(ByVal groupName As String)
        If cmbAction.Properties.DataSource Is Nothing Then
            Dim values As List(Of ListItem) = New List(Of ListItem)


            For Each deEnumValue As DataCleansingActionEnum In [Enum].GetValues(GetType(DataCleansingActionEnum))


                ' Reads the member's Description attribute; without one, the enum name with
                ' underscores turned to spaces is shown, so A_B appears as "A B".
                Dim field As System.Reflection.FieldInfo = deEnumValue.GetType.GetField(deEnumValue.ToString)
                Dim attributes() As ComponentModel.DescriptionAttribute = CType(field.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False), ComponentModel.DescriptionAttribute())
                Dim description As String = String.Empty
                If attributes.Length > 0 Then
                    description = attributes(0).Description
                Else

                    description = [Enum].GetName(GetType(DataCleansingActionEnum), deEnumValue).Replace("_", " ")
                End If

                Dim groupAttributes() As GroupNameAttribute = CType(field.GetCustomAttributes(GetType(GroupNameAttribute), False), GroupNameAttribute())

                ' AndAlso binds tighter than OrElse, so NoAction is always listed, while every
                ' other member needs a GroupName attribute equal to groupName.
                If groupAttributes.Length > 0 AndAlso groupAttributes(0).GroupName = groupName OrElse deEnumValue = DataCleansingActionEnum.NoAction Then

                    values.Add(New ListItem() With {.Value = deEnumValue, .Text = description})
                End If
            Next


            ' Column 0 holds the hidden enum value and column 1 the visible caption; their order
            ' matters for the index-based settings below.
            cmbAction.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            cmbAction.Properties.Columns(0).Visible = False
            cmbAction.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            cmbAction.Properties.Columns(1).Caption = "Select Action"

            cmbAction.Properties.DisplayMember = "Text"
            cmbAction.Properties.ValueMember = "Value"

            ' Assigned last, after columns and members are set, and its non-null value is what
            ' blocks rebuilding on later calls.
            cmbAction.Properties.DataSource = values

        End If

    End Sub

#End Region

#Region "Initialize"
    ''' <summary>
    ''' Must run before a popup opens; without metadata the column list stays empty, and without
    ''' variables the variable list stays empty.
    ''' </summary>
    Public Sub InitializeMembers(ByVal pComponentMetadata As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal pVariables As Variables)
        Me.mMetaData = pComponentMetadata
        Me.mVariables = pVariables
    End Sub
#End Region

#Region "ActionChange"
    Private Sub cmbAction_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAction.EditValueChanged
        Try
            If IsLastActionSelection = True Then Return

            ' Without a column to configure, the selection only changes the combo and the grid
            ' keeps its old contents.
            If Me.InputColumn Is Nothing Then Return

            Me.lblPropInfo.Text = ""


            ' The edit value is converted implicitly to the enum, and its name is used to find the
            ' definition.
            Dim selectedAction As DataCleansingActionEnum = cmbAction.EditValue

            If Me.mActionLookup.ContainsKey(selectedAction.ToString) Then Me.cmbAction.ToolTip = Me.mActionLookup(selectedAction.ToString).Description
            Dim pars As New Generic.List(Of DataCleansingActionParameter)

            ' Setup our parameters for the selected action bindings
            If Me.mActionLookup.ContainsKey(selectedAction.ToString) Then


                ' Clones each template so grid edits never change the definitions that later
                ' selections and mParameterLookup reuse. An action missing from the XML yields an
                ' empty list, which hides the grid.
                For Each actPar As DataCleansingActionParameter In Me.mActionLookup(selectedAction.ToString).ActionParameters

                    pars.Add(CType(actPar.Clone, DataCleansingActionParameter))

                Next
            End If

            Me.BindData(pars)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Shows the parameter label and split panel only for a non-empty list, binds it as the grid
    ''' source and shows the first parameter's description; Nothing or an empty list clears the
    ''' grid.
    ''' </summary>
    Public Sub BindData(ByVal pParameters As List(Of DataCleansingActionParameter))
        Dim mShowParameters As Boolean
        If pParameters Is Nothing OrElse pParameters.Count <= 0 Then
            mShowParameters = False
        ElseIf pParameters.Count > 0 Then
            mShowParameters = True
        Else
            mShowParameters = False
        End If
        Me.lblParameters.Visible = mShowParameters
        Me.SplitContainerControl1.Visible = mShowParameters
        If mShowParameters Then
            Me.GridControl2.DataSource = pParameters
            ' The first row's description is shown directly, because binding does not by itself
            ' run the focused row handler.
            BindDataToOtherCollectionPages(pParameters(0))

        Else
            Me.GridControl2.DataSource = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Replaces the parameter name shown in the name column with the template's DisplayName, found
    ''' under "Action_CellValue"; a missing or empty DisplayName leaves the raw name.
    ''' </summary>
    Private Sub GridView2_CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles GridView2.CustomDrawCell
        Try
            Dim dgv As DevExpress.XtraGrid.Views.Grid.GridView = sender
            ' Skips rows with negative handles, which are not data rows.
            If e.RowHandle >= 0 Then
                If e.Column Is colParaName Then
                    If Me.mParameterLookup.ContainsKey(Action.ToString & "_" & e.CellValue.ToString) Then
                        Dim tmpDisplayName As String = Me.mParameterLookup(Action.ToString & "_" & e.CellValue.ToString).DisplayName
                        If Not String.IsNullOrEmpty(tmpDisplayName) Then
                            e.DisplayText = tmpDisplayName
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub GridView2_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView2.FocusedRowChanged
        Try
            ' Get the selected Data
            Dim param As DataCleansingActionParameter = CType(Me.GridView2.GetRow(e.FocusedRowHandle), DataCleansingActionParameter)
            ' Setup Property Information and value option
            Me.mCurrentParameterType = param
            ' Stores the row for the binding type check, then refreshes the description label.
            Me.BindDataToOtherCollectionPages(param)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds an HTML-style caption of bold name, line break and description. The template
    ''' description is preferred, the row's own description is the fallback, and Nothing clears the
    ''' label.
    ''' </summary>
    Private Sub BindDataToOtherCollectionPages(ByVal pParameter As DataCleansingActionParameter)

        If Not pParameter Is Nothing AndAlso Me.mParameterLookup.ContainsKey(Action.ToString & "_" & pParameter.Name) Then
            Me.lblPropInfo.Text = "<b>" & pParameter.Name & "</b>" & "<br>" & Me.mParameterLookup(Action.ToString & "_" & pParameter.Name).Description
        ElseIf Not pParameter Is Nothing Then
            Me.lblPropInfo.Text = "<b>" & pParameter.Name & "</b>" & "<br>" & pParameter.Description
        Else
            ' Reset
            Me.lblPropInfo.Text = ""
        End If
    End Sub


#End Region

#Region "PopupEdit"
    Private Sub Cancel()
        ' Closes the owning editor's popup while discarding the edit; does nothing when the
        ' container has no owner.
        If Not PopupContainerControl1.OwnerEdit Is Nothing Then
            CType(PopupContainerControl1.OwnerEdit, DevExpress.XtraEditors.PopupBaseEdit).CancelPopup()
        End If

    End Sub
    Private Sub OK()
        If Not PopupContainerControl1.OwnerEdit Is Nothing Then
            ' Closes the owning editor's popup in the normal way, which raises QueryCloseUp and
            ' CloseUp.
            CType(PopupContainerControl1.OwnerEdit, DevExpress.XtraEditors.PopupBaseEdit).ClosePopup()
        End If
    End Sub
    Private Sub cmdPopupEditOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPopupEditOK.Click
        Try

            ' The flag must be OK before closing, so QueryCloseUp validates and CloseUp accepts;
            ' the value is saved into the row before the popup closes.
            MessageBoxResult = System.Windows.Forms.DialogResult.OK ' Set our flag for okay.
            OnSaveParameters()
            Me.OK()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub cmdPopupEditCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPopupEditCancel.Click
        Try
            ' The Cancel flag makes CloseUp reject whatever value the editor holds.
            MessageBoxResult = System.Windows.Forms.DialogResult.Cancel ' Set our flag for Cancel.
            Me.Cancel()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub RepositoryItemParameterValue_CloseUp(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.CloseUpEventArgs) Handles RepositoryItemParameterValue.CloseUp
        Try
            ' The value is kept only when the last button was not Cancel, the close mode is
            ' neither Cancel nor Immediate, and validation passes.
            If Not MessageBoxResult = System.Windows.Forms.DialogResult.Cancel Then
                Select Case e.CloseMode
                    Case DevExpress.XtraEditors.PopupCloseMode.Cancel, DevExpress.XtraEditors.PopupCloseMode.Immediate
                        e.AcceptValue = False
                    Case Else
                        ' This will allow us to Add the parameter Value to the desired action parameter
                        ' If there are any errors then we do not want to allow them to move on
                        'until they properly configure the step
                        If Not ValidatePopup() Then
                            e.AcceptValue = False
                        End If
                End Select
            Else
                e.AcceptValue = False
            End If
        Catch ex As Exception

        End Try


    End Sub

    Private Sub RepositoryItemParameterValue_QueryCloseUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RepositoryItemParameterValue.QueryCloseUp
        Try
            ' Only an OK close is checked; a failed check keeps the popup open by cancelling the
            ' close.
            If MessageBoxResult = System.Windows.Forms.DialogResult.OK Then
                ' Confirm that all parameters are configured.
                If Not ValidatePopup() Then

                    e.Cancel = True
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RepositoryItemParameterValue_QueryPopUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RepositoryItemParameterValue.QueryPopUp
        Try
            Dim pce As DevExpress.XtraEditors.PopupContainerEdit = sender
            ' Get the selected row
            Me.CurrentParameter = GetSelectedParameter()
            OnPopupEditValue()

            ' Open if data is null
            If pce.EditValue Is Nothing Then

            Else
                ' When the editor already holds a value, the flag starts as Cancel, so closing
                ' without OK keeps the old value; when it holds none, the flag stays at its
                ' previous state.
                MessageBoxResult = System.Windows.Forms.DialogResult.Cancel
            End If

        Catch ex As Exception

        End Try
    End Sub
    Public Sub OnPopupEditValue()

        ' The binding type combo is set first because OnBindingTypeChange and
        ' PopulateParameterValue both read it. CurrentParameter must not be Nothing.
        Me.cmbParameterType.EditValue = Convert.ToInt32(Me.CurrentParameter.BindingType)
        OnBindingTypeChange()
        PopulateParameterValue()


    End Sub

    ''' <summary>
    '''   Retrieves the Parameter Sent directly into an editable grid and into a custom editor
    ''' </summary>
    Public Sub PopulateParameterValue()

        ' Column and Variable fill the shared list from metadata or variables; any other type,
        ' such as Direct, loads ValueEdit1 with the parameter's data type and lookup settings.
        Select Case CType(Me.cmbParameterType.EditValue, ParameterTypeEnum)
            Case ParameterTypeEnum.Column, ParameterTypeEnum.Variable
                Select Case CType(Me.cmbParameterType.EditValue, ParameterTypeEnum)
                    Case ParameterTypeEnum.Column
                        PopulateColumns(CurrentParameter.Value)
                        Exit Select
                    Case ParameterTypeEnum.Variable
                        PopulateVariables(CurrentParameter.Value)
                        Exit Select


                End Select
            Case Else
                Me.ValueEdit1.UseRadioForBoolean = True
                Me.ValueEdit1.SetValue(CurrentParameter.Value, CurrentParameter.DataType, CurrentParameter.LookupValues, CurrentParameter.LookupDel, "", CurrentParameter.IsLookupReadOnly)
                Return
        End Select

    End Sub

    ''' <summary>
    '''   Retrieves the Available Columns if the binding type is a column
    ''' </summary>
    Public Sub PopulateColumns(ByVal SelectedColumn As String)
        ' Clear out Old Items

        Me.lstVariablsOrColumns.Properties.Items.Clear()

        Dim index As Integer
        Dim mObject As String
        Dim SelectedID As String = ""
        ' An empty value or "Unknown" leaves SelectedID blank, so no column is preselected;
        ' otherwise the ID part is parsed from the stored value string.
        If Not String.IsNullOrEmpty(SelectedColumn) Then
            If SelectedColumn = "Unknown" Then
                ' Do Nothing
            Else
                SelectedID = DataCleansingActionParameter.GetColumnIDFromValueString(SelectedColumn)
            End If
        End If

        If Not mMetaData Is Nothing Then

            ' Only the first input's columns are listed. Each item's value is built from lineage
            ' ID and name in the same format that GetColumnIDFromValueString later reads, and
            ' image index 1 marks a column.
            For Each inputCol As IDTSInputColumn100 In mMetaData.InputCollection(0).InputColumnCollection
                ' Grab Downstream Column
                mObject = DataCleansingActionParameter.GetColumnValueFromNameAndID(inputCol.LineageID, inputCol.Name)
                Dim cbi As New DevExpress.XtraEditors.Controls.ImageComboBoxItem(inputCol.Name, mObject, 1)

                index = Me.lstVariablsOrColumns.Properties.Items.Add(cbi)
                ' A matching lineage ID selects that column; an ID of -1 selects the column being
                ' configured, which needs mInputColumn to be set.
                If inputCol.LineageID.ToString = SelectedID Then
                    Me.lstVariablsOrColumns.SelectedIndex = index
                ElseIf SelectedID = "-1" Then
                    If inputCol.LineageID = Me.mInputColumn.LineageID Then
                        Me.lstVariablsOrColumns.SelectedIndex = index
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    '''   Retrieves the Available Variables if the Binding Type is Variable - Only loads user made variables
    '''   not system defined variables
    ''' </summary>
    Public Sub PopulateVariables(ByVal SelectedVariableQualifiedName As String)
        ' Clear out Old Items

        Me.lstVariablsOrColumns.Properties.Items.Clear()


        ' User variables are listed first with image 2, then system variables with image 3.
        ' Selection matches on QualifiedName, so if a name repeats, the later item wins.
        If Not Me.mVariables Is Nothing Then
            Dim index As Integer
            Dim var As DevExpress.XtraEditors.Controls.ImageComboBoxItem

            'Current variables
            For Each lVar As Variable In mVariables
                If lVar.SystemVariable = False Then
                    var = New DevExpress.XtraEditors.Controls.ImageComboBoxItem(lVar.QualifiedName, lVar.QualifiedName, 2)
                    index = Me.lstVariablsOrColumns.Properties.Items.Add(var)
                    If lVar.QualifiedName = SelectedVariableQualifiedName Then
                        Me.lstVariablsOrColumns.SelectedIndex = index
                    End If
                End If

            Next

            '' Add System Variables for ease of use
            For Each lVar As Variable In mVariables
                If lVar.SystemVariable = True Then
                    var = New DevExpress.XtraEditors.Controls.ImageComboBoxItem(lVar.QualifiedName, lVar.QualifiedName, 3)
                    index = Me.lstVariablsOrColumns.Properties.Items.Add(var)
                    If lVar.QualifiedName = SelectedVariableQualifiedName Then
                        Me.lstVariablsOrColumns.SelectedIndex = index
                    End If
                End If

            Next


        End If

    End Sub

    Public Sub OnSaveParameters()


        ' CurrentParameter is the row object returned by the grid, so updating it changes the
        ' bound list directly; RefreshData then redraws the row.
        Me.CurrentParameter.Value = ReadPopupParameterValue()
        Me.CurrentParameter.BindingType = CType(Me.cmbParameterType.EditValue, ParameterTypeEnum)
        Me.GridView2.RefreshData()

    End Sub
    Public Function ReadPopupParameterValue() As Object
        ' Direct reads the typed editor value; Column or Variable reads the list's value, or
        ' Nothing when no item is selected.
        If CType(cmbParameterType.EditValue, ParameterTypeEnum) = ParameterTypeEnum.Direct Then
            Return ValueEdit1.GetValue
        Else
            If Not lstVariablsOrColumns.SelectedItem Is Nothing Then
                Return lstVariablsOrColumns.EditValue
            Else
                Return Nothing

            End If
        End If

    End Function
    ''' <summary>
    '''   Retrieves the currently selected parameter
    ''' </summary>
    Private Function GetSelectedParameter() As DataCleansingActionParameter
        ' Returns the first selected row, or Nothing when no row is selected.
        For Each selectionIndex As Integer In GridView2.GetSelectedRows
            Return CType(Me.GridView2.GetRow(selectionIndex), DataCleansingActionParameter)

        Next
        Return Nothing
    End Function
    ''' <summary>
    '''   Tell us if the data passed validation settings
    ''' </summary>
    Private Function ValidatePopup() As Boolean

        ' Returns True without checking, so the validation branches in CloseUp and QueryCloseUp do
        ' not block closing.
        Return True

    End Function




#End Region

#Region "Grid Data"


    ''' <summary>
    '''   When the binding type set if it allows users to select a column, variable, or manual input
    ''' </summary>
    Private Sub cmbParameterType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbParameterType.SelectedIndexChanged
        If mbUserChangedDataType Then Exit Sub

        Try
            Try
                If Not Me.mCurrentParameterType Is Nothing Then
                    ' An empty AllowedBindingTypes allows every type. Otherwise the enum name must
                    ' occur in it as a substring, so "Direct,Column" rejects Variable.
                    If Not String.IsNullOrEmpty(mCurrentParameterType.AllowedBindingTypes) Then
                        If Not mCurrentParameterType.AllowedBindingTypes.IndexOf(CType(cmbParameterType.EditValue, ParameterTypeEnum).ToString) >= 0 Then
                            ' This binding type is not allowed
                            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage("Selected binding type is not available for parameter [" & mCurrentParameterType.Name & "]. Please select any of the following type [" & mCurrentParameterType.AllowedBindingTypes & "]", "Error", Nothing, False)
                            ' Restores the parameter's stored binding type and exits before the
                            ' editors are rebuilt for the rejected type.
                            Me.cmbParameterType.EditValue = CType(mCurrentParameterType.BindingType, Integer)
                            Exit Sub
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
            ' Switches between the value editor and the list, then reloads the list or editor for
            ' the new type.
            OnBindingTypeChange()
            PopulateParameterValue()
        Catch ex As Exception

        End Try

    End Sub

    Public Sub OnBindingTypeChange()
        ' Direct shows the typed value editor. Other types show the list and label it with the
        ' combo text, so Column gives "Column Name".
        If CType(cmbParameterType.EditValue, ParameterTypeEnum) = ParameterTypeEnum.Direct Then
            Me.ValueEdit1.Visible = True
            Me.lstVariablsOrColumns.Visible = False
            lblValueCaption.Text = "Value"
        Else
            lblValueCaption.Text = cmbParameterType.Text.ToString & " Name"
            ' Populate
            Me.ValueEdit1.Visible = False
            Me.lstVariablsOrColumns.Visible = True


        End If
    End Sub
    ''' <summary>
    '''   Handles the format of the value for column data
    ''' </summary>
    Private Sub RepositoryItemParameterValue_FormatEditValue(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ConvertEditValueEventArgs) Handles RepositoryItemParameterValue.FormatEditValue
        Try
            If Not e.Value Is Nothing Then
                ' Only values with "|" after the first character are treated as column references;
                ' anything else is shown as stored.
                If e.Value.ToString().IndexOf("|") > 0 Then
                    Dim columnid As String = DataCleansingActionParameter.GetColumnIDFromValueString(CStr(e.Value))
                    If IsNumeric(columnid) Then

                        ' A numeric ID of -1 displays the configured column's name; any other
                        ' numeric ID displays the name part of the value string.
                        If columnid = "-1" Then
                            e.Value = Me.mInputColumn.Name
                            e.Handled = True
                        Else
                            e.Value = DataCleansingActionParameter.GetColumnNameFromValueString(CStr(e.Value))
                            e.Handled = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Loading Entries"


    ''' <summary>
    ''' Fills the dictionaries first because LoadCmbAction runs afterwards; any failure, such as a
    ''' bad XML attribute, is shown in an error message.
    ''' </summary>
    Public Sub SetActions(ByVal actionXmlFileName As String, ByVal groupName As String)
        Try
            LoadActionXMLDataIntoDictionary(actionXmlFileName)
            LoadCmbAction(groupName)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
    Private Sub LoadActionXMLDataIntoDictionary(ByVal actionXmlFileName As String)
        Dim xDoc As New Xml.XmlDocument
        ' With no resolver, external resources referenced by the XML are not fetched.
        xDoc.XmlResolver = Nothing
        xDoc.LoadXml(LoadDataFromResource(actionXmlFileName))

        ' Select the list of actions
        Dim nodes As XmlNodeList
        Dim selectSingleNode As XmlNode
        ' Each Action needs a Name attribute and may have a Description child and Parameter
        ' children. Each Parameter needs BindingType, Name, DataType and AllowBlank attributes;
        ' the other attributes and the Description and Value children are optional.
        nodes = xDoc.SelectNodes("/ActionList/Action")

        For Each cNode As XmlNode In nodes
            Dim newAction As New DataCleansingAction
            newAction.Name = cNode.Attributes("Name").Value
            Dim newParameter As DataCleansingActionParameter = Nothing

            selectSingleNode = cNode.SelectSingleNode("Description")
            If Not selectSingleNode Is Nothing Then
                newAction.Description = selectSingleNode.InnerText
            End If
            Dim actionNodes As XmlNodeList = cNode.SelectNodes("Parameter")
            ' SelectNodes returns an empty list rather than Nothing, so every action gets a
            ' parameter list, possibly empty.
            If actionNodes IsNot Nothing Then

                newAction.ActionParameters = New List(Of DataCleansingActionParameter)
                Dim pNode As XmlNode
                For Each pNode In actionNodes
                    ' A missing required attribute makes Attributes(...) return Nothing, and
                    ' reading its Value throws, which stops the whole load.
                    newParameter = New DataCleansingActionParameter(GetActionParameterType(pNode.Attributes("BindingType").Value), pNode.Attributes("Name").Value, pNode.Attributes("DataType").Value, Nothing, ParseBoolean(pNode.Attributes("AllowBlank").Value))
                    newParameter.LookupValues = Convert.ToString(CommonMethods.XMLGetAttributeValue(pNode, "LookupValues"))
                    newParameter.LookupDel = Convert.ToString(CommonMethods.XMLGetAttributeValue(pNode, "LookupDel"))
                    newParameter.IsLookupReadOnly = Convert.ToBoolean(CommonMethods.XMLGetAttributeValue(pNode, "IsLookupReadOnly"))

                    newParameter.AllowedBindingTypes = Convert.ToString(CommonMethods.XMLGetAttributeValue(pNode, "AllowedBindingTypes"))
                    newParameter.DisplayName = Convert.ToString(CommonMethods.XMLGetAttributeValue(pNode, "DisplayName"))
                    selectSingleNode = pNode.SelectSingleNode("Description")
                    If Not selectSingleNode Is Nothing Then
                        newParameter.Description = selectSingleNode.InnerText
                    End If
                    selectSingleNode = pNode.SelectSingleNode("Value")
                    If Not selectSingleNode Is Nothing Then
                        ' The Value child becomes the parameter's default, which each selection
                        ' copies through Clone.
                        newParameter.Value = selectSingleNode.InnerText
                    End If
                    newAction.ActionParameters.Add(newParameter)
                    mParameterLookup.Add(newAction.Name & "_" & newParameter.Name, newParameter)
                Next

            End If


            ' A repeated action name throws here, and the error reaches SetActions' message box.
            mActionLookup.Add(newAction.Name, newAction)
        Next

    End Sub

    ''' <summary>
    ''' Matches without regard to case: "true" gives True; Nothing, empty or "false" gives False;
    ''' any other text, such as "yes", throws.
    ''' </summary>
    Private Function ParseBoolean(ByVal pvalue As Object) As Boolean
        Dim ret As Boolean
        If pvalue Is Nothing Then
            ret = False
        Else
            Select Case pvalue.ToString.ToUpper
                Case "TRUE"
                    ret = True
                Case "", "FALSE"
                    ret = False
                Case Else
                    Throw New Exception("Cannot parse Boolean Value [" & pvalue.ToString & "]")
            End Select
        End If
        Return ret
    End Function
    ''' <summary>
    '''   Converts a readable text into a BindingType Enumeration
    ''' </summary>
    Private Function GetActionParameterType(ByVal value As String) As ParameterTypeEnum
        ' Matches enum names without regard to case, so "column" gives Column; any other text
        ' throws and stops the XML load.
        Select Case value.ToString.ToUpper
            Case ParameterTypeEnum.Direct.ToString.ToUpper
                Return ParameterTypeEnum.Direct

            Case ParameterTypeEnum.Column.ToString.ToUpper
                Return ParameterTypeEnum.Column

            Case ParameterTypeEnum.Variable.ToString.ToUpper
                Return ParameterTypeEnum.Variable

            Case Else
                Throw New Exception("Cannot parse BindingType [" & value & "]")

        End Select
    End Function
    Private Function LoadDataFromResource(ByVal datasource As String) As String
        '' This function loads a resource that is compiled into the dll
        Dim s As System.IO.Stream = Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(datasource)
        Dim reader As New System.IO.StreamReader(s)
        Dim SQL As String = reader.ReadToEnd
        reader.Close()
        s.Close()
        Return SQL
    End Function
#End Region

#Region "SimpleButton1_Click"


    Private Sub cmdView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdView.Click
        Try
            ' Shows the description label's text in a dialog where it can be copied; any error is
            ' ignored.
            Using frmMessageForm As New ZENMEFEN.TaskFactory.CopyMessageForm
            Dim result As DialogResult
            frmMessageForm.Message = Me.lblPropInfo.Text
            result = frmMessageForm.ShowDialog
            End Using
        Catch
        End Try

    End Sub

    Private Sub lblPropInfo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPropInfo.DoubleClick
        ' A double-click on the description does the same as the view button.
        cmdView_Click(sender, e)
    End Sub
#End Region

End Class
End Namespace
