' Edits the settings of an SSIS lookup cache connection manager: the cache columns, named input
' parameters, a filter built from conditions that compare columns with those parameters, the
' multiple-match policy and where the cache is stored. Initialize must hand over the connection
' manager before the form loads. Load then copies its property values into two grids and a
' DevExpress filter control, cloning every column and parameter so edits stay local until OK. The
' parameter list fills a shared combo box that the filter control uses as its value editor, so
' conditions compare against "@name" entries. On OK, ValidateForm checks columns, parameters and
' conditions, and only an empty result lets the values be written back.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports DevExpress.Data.Filtering
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.DXErrorProvider
Imports ZENMEFEN.TaskFactory.CommonMethods
Imports DevExpress.XtraGrid.Drawing
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.ViewInfo
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Partial Public Class AdvancedLookupCacheConnectionManagerForm

#Region "Members"
    ''' <summary>
    ''' Set by Initialize; LoadComponentProperties reads from it and OKButton_Click writes to it, so
    ''' it must be assigned before the form's Load event fires.
    ''' </summary>
    Private _connectionManager As ConnectionManager
    Private _connections As Connections
    Private _serviceProvider As IServiceProvider
    Private _component As String = String.Empty
    ''' <summary>
    ''' Stays Nothing when the constructor received no arguments or arguments of another type;
    ''' LoadUnclonedColumns then builds an empty column list.
    ''' </summary>
    Private _userInterfaceArgs As AdvancedLookupCacheConnectionManagerUIArgs
    Private _inputParameters As New List(Of AdvancedLookupCacheConnectionManager.InputParameter)
    Private _advancedLookupColumns As List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)
    ''' <summary>
    ''' Check-edit repository item used only as the painter template for the select-all box drawn in
    ''' the UseAsOutput column header.
    ''' </summary>
    Private _unchangeableColumns As RepositoryItemCheckEdit
    ''' <summary>
    ''' Copied from the UI arguments in the constructor and read again in CancelButton_Click.
    ''' </summary>
    Private _openedFromComponent As Boolean = False
    ''' <summary>
    ''' One combo box shared by every filter column as its value editor; LoadParameterComboBox
    ''' refills its items with "@" plus each input parameter name.
    ''' </summary>
    Private _lookupCacheMultipleMatchPolicyCombo As New RepositoryItemComboBox()
#End Region

    Public Sub New(ByVal args As ConnectionManagerUIArgs)
        Try
            ' The skin is set globally and form skins are enabled before InitializeComponent runs,
            ' so the controls it creates take the skin from the start.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()

            If args IsNot Nothing Then
                ' DirectCast throws when args is a ConnectionManagerUIArgs of another type; the
                ' empty Catch below swallows that, leaving _userInterfaceArgs as Nothing and
                ' _openedFromComponent False.
                _userInterfaceArgs = DirectCast(args, AdvancedLookupCacheConnectionManagerUIArgs)
            End If

            If _userInterfaceArgs IsNot Nothing Then
                _openedFromComponent = _userInterfaceArgs.OpenedFromComponent
            End If

        Catch ex As Exception
        End Try

        InitializeComponent()

        ' Created after InitializeComponent because GridControl1 only exists from that call
        ' onward; adding it to the grid's RepositoryItems ties its lifetime to the grid.
        _unchangeableColumns = CType(GridControl1.RepositoryItems.Add("CheckEdit"), RepositoryItemCheckEdit)
    End Sub

    ''' <summary>
    ''' Only stores references; nothing is read until the Load event, so callers may call this at
    ''' any point before showing the form.
    ''' </summary>
    Public Sub Initialize(ByVal connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal serviceProvider As System.IServiceProvider, ByVal connections As Connections)
        _connectionManager = connectionManager
        _serviceProvider = serviceProvider
        _connections = connections
    End Sub

    Private Sub UseCustomCacheLocationCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DatabaseFileLocationTextbox.Enabled = UseCustomCacheLocationCheckbox.Checked
    End Sub

#Region "Form Helper Methods"

    ''' <summary>
    ''' Returns an empty string when everything passes, otherwise one message per problem joined by
    ''' vbCrLf; OKButton_Click treats any non-empty result as a reason to keep the dialog open. Any
    ''' exception, such as a null grid source or a null parameter name, is turned into a single
    ''' "Could not validate form" message.
    ''' </summary>
    Private Function ValidateForm() As String
        Try
            'Check to make sure at least one column exists
            If CType(GridControl1.DataSource, BindingList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)).Count = 0 Then
                Return "At least one cache column needs to be defined"
            End If

            ' This early return also protects OKButton_Click, which calls FilterCriteria.ToString
            ' only after validation succeeds.
            If FilterControl1.FilterCriteria Is Nothing Then
                Return "No Input Parameter Conditions have been defined"
            End If

            Dim errors As String = String.Empty

            Dim columns As List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn) = ConvertBindingListToList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)(CType(GridControl1.DataSource, BindingList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)))

            'Column Validation
            For Each col As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In columns
                If col.Length < 0 Then
                    errors &= col.Name & " has an invalid length. Must be greater than 0." & vbCrLf
                End If

                ' Rules per type: DT_STR needs a non-zero code page and length 1 to 8000; DT_WSTR
                ' needs code page 0 and length 1 to 4000; DT_NUMERIC needs non-zero precision;
                ' DT_BYTES needs length 1 to 8000; DT_TEXT needs a non-zero code page and length
                ' 0; DT_NTEXT needs code page 0 and length 0. For example, a DT_STR column with
                ' code page 0 and length 9000 yields two messages.
                Select Case col.DataType
                    Case Enums.DataTypeEnum.DT_STR
                        If col.CodePage = 0 Then
                            errors &= col.Name & " has an invalid code page. Default is 1252." & vbCrLf
                        End If

                        If (col.Length = 0 OrElse col.Length > 8000) Then
                            errors &= col.Name & " has an invalid length. Must be between 1 and 8000." & vbCrLf
                        End If
                    Case Enums.DataTypeEnum.DT_WSTR
                        If col.CodePage <> 0 Then
                            errors &= col.Name & " has an invalid code page. Must be 0." & vbCrLf
                        End If

                        If (col.Length = 0 OrElse col.Length > 4000) Then
                            errors &= col.Name & " has an invalid length. Must be between 1 and 4000." & vbCrLf
                        End If
                    Case Enums.DataTypeEnum.DT_NUMERIC
                        If col.Precision = 0 Then
                            errors &= col.Name & " has an invalid precision. Must be between greater than 0. Default is 18." & vbCrLf
                        End If
                    Case Enums.DataTypeEnum.DT_BYTES
                        If (col.Length = 0 OrElse col.Length > 8000) Then
                            errors &= col.Name & " has an invalid length. Must be between 1 and 8000." & vbCrLf
                        End If
                    Case Enums.DataTypeEnum.DT_TEXT
                        If col.CodePage = 0 Then
                            errors &= col.Name & " has an invalid code page. Default is 1252." & vbCrLf
                        End If

                        If col.Length <> 0 Then
                            errors &= col.Name & " has an invalid length. Must be 0." & vbCrLf
                        End If

                    Case Enums.DataTypeEnum.DT_NTEXT

                        If col.CodePage <> 0 Then
                            errors &= col.Name & " has an invalid code page. Must be 0." & vbCrLf
                        End If

                        If col.Length <> 0 Then
                            errors &= col.Name & " has an invalid length. Must be 0." & vbCrLf
                        End If

                    ' Any other type is not reported; its length, precision, scale and code page
                    ' are zeroed in place instead.
                    Case Else
                        col.Length = 0
                        col.Precision = 0
                        col.Scale = 0
                        col.CodePage = 0

                End Select
            Next

            'Parameter Validation
            If CType(InputParametersGridControl.DataSource, BindingList(Of AdvancedLookupCacheConnectionManager.InputParameter)).Count > 0 Then
                Dim parameters As List(Of AdvancedLookupCacheConnectionManager.InputParameter) = ConvertBindingListToList(Of AdvancedLookupCacheConnectionManager.InputParameter)(CType(InputParametersGridControl.DataSource, BindingList(Of AdvancedLookupCacheConnectionManager.InputParameter)))
                ' The name check comes first and the condition check sits in ElseIf, so a
                ' parameter with an invalid name gets one message only; a parameter named "CustId"
                ' passes the second check only if some condition's value renders as "@CustId".
                For Each parameter As AdvancedLookupCacheConnectionManager.InputParameter In parameters
                    'Check to make sure parameter name is valid
                    If Not ValidateSmoName(parameter.ParameterName) Then
                        errors &= "Parameter '" & parameter.ParameterName & "' contains invalid characters. Valid characters are any alphanumeric character, underscores and dashes." & vbCrLf
                    'Check to make sure at least one condition exists
                    ElseIf Not ConditionParameterExists(FilterControl1.FilterCriteria, parameter.ParameterName) Then
                        errors &= "Parameter '" & parameter.ParameterName & "' does not have a condition." & vbCrLf
                    End If
                Next
                ' Column references in the conditions are only checked when at least one parameter
                ' exists; every grid column counts here, whatever its UseAsOutput flag.
                errors &= ConditionColumnsMatchAvailableColumns(FilterControl1.FilterCriteria, columns)
            End If

            If Not String.IsNullOrEmpty(errors) Then
                Return errors
            End If

            Return String.Empty
        Catch ex As Exception
            Return "Could not validate form. Error was " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' True when every character is a letter, digit, underscore or dash; Char.IsLetterOrDigit also
    ''' accepts non-ASCII letters, and an empty string passes because All over no characters is
    ''' True. "Cust-Id_2" passes, "Cust Id" fails on the space.
    ''' </summary>
    Private Function ValidateSmoName(ByVal p As String) As Boolean
        Return p.All(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "-"c)
    End Function

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Try
            ' Nothing is written unless validation is clean, so a rejected form leaves the
            ' connection manager untouched and stays open for correction.
            Dim errors As String = ValidateForm()
            If Not String.IsNullOrEmpty(errors) Then
                Dim dlgResult As DialogResult = MessageHandler.ShowMessage(errors, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If

            ' Properties are written one by one; if a write throws, the ones before it have
            ' already been applied and the dialog stays open showing the error.
            _connectionManager.Properties("UseCustomCachePath").SetValue(_connectionManager, UseCustomCacheLocationCheckbox.Checked)
            ' The grid holds clones made in LoadComponentProperties, so this is the step where
            ' edited columns replace the stored list.
            _connectionManager.Properties("Columns").SetValue(_connectionManager, ConvertBindingListToList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)(CType(GridControl1.DataSource, BindingList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn))))
            _connectionManager.Properties("InputParameters").SetValue(_connectionManager, ConvertBindingListToList(Of AdvancedLookupCacheConnectionManager.InputParameter)(CType(InputParametersGridControl.DataSource, BindingList(Of AdvancedLookupCacheConnectionManager.InputParameter))))
            _connectionManager.Properties("CacheDatabaseFileName").SetValue(_connectionManager, DatabaseFileLocationTextbox.Text)
            _connectionManager.Properties("MultipleMatchPolicy").SetValue(_connectionManager, CType(MultipleMatchPolicyLookupEdit.EditValue, Enums.LookupCacheMultipleMatchPolicy))
            _connectionManager.Properties("CaseSensitiveComparison").SetValue(_connectionManager, CaseSensitiveComparisonCheckbox.Checked)
            _connectionManager.Properties("UseMemoryCache").SetValue(_connectionManager, UseInMemoryCacheCheckbox.Checked)
            ' Stored through FilterCriteriaToString, so decimal constants are saved without their
            ' "m" suffix; LoadComponentProperties later parses this string back with
            ' CriteriaOperator.Parse.
            _connectionManager.Properties("FilterCriteria").SetValue(_connectionManager, FilterCriteriaToString(FilterControl1.FilterCriteria.ToString))

            ' The form is hidden before DialogResult is set, matching the order CancelButton_Click
            ' uses.
            Me.Hide()
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            MessageHandler.ShowMessage("Could not save properties. Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' The criteria text writes decimal constants with an "m" suffix; the regex keeps the digits
    ''' around the point and drops the suffix. For example "[Amount] &gt; 12.50m" becomes "[Amount]
    ''' &gt; 12.50"; the lazy quantifiers still widen to "12.50" because the match must end just
    ''' before the "m".
    ''' </summary>
    Private Function FilterCriteriaToString(ByVal filterCriteria As String) As String
        'Remove the 'm' from 0.0m and just leave 0.0
        Dim r As New Regex("([0-9]+?\.[0-9]+?)m")
        Return r.Replace(filterCriteria, "$1")
    End Function

    ''' <summary>
    ''' Populates the parameter ddl with the current list of available parameters 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadParameterComboBox()
        ' Clearing first keeps the list in step with the grid after parameters are renamed or
        ' removed. For parameters "CustId" and "Start" the items become "@CustId" and "@Start".
        _lookupCacheMultipleMatchPolicyCombo.Items.Clear()
        Dim parameters As List(Of AdvancedLookupCacheConnectionManager.InputParameter) = ConvertBindingListToList(Of AdvancedLookupCacheConnectionManager.InputParameter)(CType(InputParametersGridControl.DataSource, BindingList(Of AdvancedLookupCacheConnectionManager.InputParameter)))
        For Each parameter As AdvancedLookupCacheConnectionManager.InputParameter In parameters
            _lookupCacheMultipleMatchPolicyCombo.Items.Add("@" & parameter.ParameterName)
        Next
        ' Hiding the text editor makes the combo pick-only, so a condition value can only be one
        ' of the listed "@" names.
        _lookupCacheMultipleMatchPolicyCombo.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
    End Sub

    ''' <summary>
    ''' Rebuilds the filter's column list from the current column grid so conditions can only name
    ''' existing cache columns; each column's cache data type is converted through SharedMethods to
    ''' the type the filter control uses, and GetFilterColumnClauseClass picks the operator set.
    ''' </summary>
    Private Sub LoadFilterControl()
        FilterControl1.FilterColumns.Clear()

        For Each col As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In ConvertBindingListToList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)(CType(GridControl1.DataSource, BindingList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)))
            ' Every column gets the same parameter combo as its value editor, which is why it must
            ' be filled before this runs.
            FilterControl1.FilterColumns.Add(New UnboundFilterColumn(col.Name, col.Name, SharedMethods.BufferTypeToDataRecordType(SharedMethods.ConvertBufferDataTypeToFitManaged(col.DataType, False)), _lookupCacheMultipleMatchPolicyCombo, GetFilterColumnClauseClass(col.DataType)))
        Next
    End Sub

    ''' <summary>
    ''' Does nothing when no connection manager was supplied. Columns and parameters are cloned one
    ''' by one so grid edits do not reach the stored lists until OK writes new ones back.
    ''' </summary>
    Private Sub LoadComponentProperties()
        If _connectionManager IsNot Nothing Then
            Dim columns As List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn) = CType(_connectionManager.Properties("Columns").GetValue(_connectionManager), List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn))
            Dim clonedColumns As List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn) = New List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)

            ' A stored Columns value of Nothing makes this loop throw, and the Load handler
            ' reports that as a message.
            For Each col As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In columns
                clonedColumns.Add(CType(col.Clone, AdvancedLookupCacheConnectionManager.AdvancedLookupColumn))
            Next

            If clonedColumns IsNot Nothing Then
                ' A saved, non-empty column list wins; otherwise the grid is seeded from the
                ' component's input columns.
                If clonedColumns.Count > 0 Then
                    GridControl1.DataSource = ConvertColumnsToBindingList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)(clonedColumns)
                Else
                    LoadUnclonedColumns()
                End If
            Else
                LoadUnclonedColumns()
            End If

            'Load Input Parameters
            Dim inputParameters As List(Of AdvancedLookupCacheConnectionManager.InputParameter) = CType(_connectionManager.Properties("InputParameters").GetValue(_connectionManager), List(Of AdvancedLookupCacheConnectionManager.InputParameter))

            Dim clonedInputParameters As New List(Of AdvancedLookupCacheConnectionManager.InputParameter)

            ' A missing parameter list is treated as empty, so the parameter grid always gets a
            ' binding list.
            If inputParameters Is Nothing Then inputParameters = New List(Of AdvancedLookupCacheConnectionManager.InputParameter)

            For Each parameter As AdvancedLookupCacheConnectionManager.InputParameter In inputParameters
                clonedInputParameters.Add(CType(parameter.Clone, AdvancedLookupCacheConnectionManager.InputParameter))
            Next

            InputParametersGridControl.DataSource = ConvertColumnsToBindingList(Of AdvancedLookupCacheConnectionManager.InputParameter)(clonedInputParameters)
            MultipleMatchPolicyLookupEdit.EditValue = CType(_connectionManager.Properties("MultipleMatchPolicy").GetValue(_connectionManager), Enums.LookupCacheMultipleMatchPolicy)
            UseCustomCacheLocationCheckbox.Checked = Convert.ToBoolean(_connectionManager.Properties("UseCustomCachePath").GetValue(_connectionManager))
            DatabaseFileLocationTextbox.Text = _connectionManager.Properties("CacheDatabaseFileName").GetValue(_connectionManager).ToString
            CaseSensitiveComparisonCheckbox.Checked = Convert.ToBoolean(_connectionManager.Properties("CaseSensitiveComparison").GetValue(_connectionManager))
            UseInMemoryCacheCheckbox.Checked = Convert.ToBoolean(_connectionManager.Properties("UseMemoryCache").GetValue(_connectionManager))

            ' Parsed back from the string OKButton_Click saved, so conditions reappear as editable
            ' nodes in the filter control.
            FilterControl1.FilterCriteria = CriteriaOperator.Parse(_connectionManager.Properties("FilterCriteria").GetValue(_connectionManager).ToString)
        End If
    End Sub

    ''' <summary>
    ''' Builds one cache column per input column of the calling component, copying its name, type,
    ''' length, precision, scale and code page, putting every one at index position 0 and marking
    ''' each as output. With no arguments or no columns the grid is bound to an empty list.
    ''' </summary>
    Private Sub LoadUnclonedColumns()
        Dim boundList As New BindingList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)
        If _userInterfaceArgs IsNot Nothing Then
            If _userInterfaceArgs.Columns IsNot Nothing Then
                For Each col As IDTSVirtualInputColumn100 In _userInterfaceArgs.Columns
                    Dim addedColumn As New AdvancedLookupCacheConnectionManager.AdvancedLookupColumn
                    addedColumn.Name = col.Name
                    addedColumn.CodePage = col.CodePage
                    addedColumn.DataType = col.DataType
                    addedColumn.IndexPosition = 0
                    addedColumn.Length = col.Length
                    addedColumn.Precision = col.Precision
                    addedColumn.Scale = col.Scale
                    addedColumn.UseAsOutput = True
                    boundList.Add(addedColumn)
                Next
            End If
        End If
        GridControl1.DataSource = boundList
    End Sub

#End Region

    ''' <summary>
    ''' The order matters: the combos are filled first, then the properties set both grids' data
    ''' sources, then the parameter combo is built from the parameter grid, and only then does the
    ''' filter control get columns that use that combo.
    ''' </summary>
    Private Sub AdvancedLookupCacheConnectionManagerForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            'Load Data Type Dropdown
            LoadComboBoxWithEnum(DataTypeGridLookupEdit, GetType(Enums.DataTypeEnum), "Select Data Type", "", True, Nothing)

            'Load Multiple Match Policy Dropdown
            LoadComboBoxWithEnum(MultipleMatchPolicyLookupEdit, GetType(Enums.LookupCacheMultipleMatchPolicy), "Select Multiple Match Policy")

            'Load Properties
            LoadComponentProperties()

            'Load Parameters
            LoadParameterComboBox()

            'Load FilterControl1
            LoadFilterControl()

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Column edits made on another tab reach the filter control only here, when the input
    ''' parameters tab is shown again.
    ''' </summary>
    Private Sub XtraTabControl1_SelectedPageChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControl1.SelectedPageChanged
        If XtraTabControl1.SelectedTabPage Is InputParametersTab Then
            'Load the Filter Control
            LoadFilterControl()
        End If
    End Sub

    Private Sub InputParametersGridView_RowUpdated(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowObjectEventArgs) Handles InputParametersGridView.RowUpdated
        Try
            ' Refilling the combo after each committed row keeps the "@" names offered by the
            ' filter in step with renamed or newly added parameters.
            LoadParameterComboBox()
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    Private Sub DeleteCacheColumnButton_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemDeleteColumnButton.ButtonClick
        Try
            ' GetSelectedRows(0) throws when nothing is selected; the Catch below shows that as a
            ' deletion error.
            If GridView1.GetRow(GridView1.GetSelectedRows(0)) Is Nothing Then Exit Sub

            If MessageHandler.ShowMessage("Are you sure you want to remove this column?", "Delete?", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, Nothing) = Windows.Forms.DialogResult.Yes Then
                Dim columnToDelete As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn = CType(GridView1.GetRow(GridView1.GetSelectedRows(0)), AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)

                ' Conditions that name the column are removed before the column itself so the
                ' filter does not keep references to a column that no longer exists; RefreshNodes
                ' redraws the changed tree.
                DeleteCriteriaNode(FilterControl1.FilterCriteria, columnToDelete.Name)
                FilterControl1.RefreshNodes()

                Dim columns As List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn) = ConvertBindingListToList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)(CType(GridControl1.DataSource, BindingList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)))

                columns.Remove(columnToDelete)

                ' The grid is rebound to a fresh binding list built from the reduced list.
                GridControl1.DataSource = ConvertColumnsToBindingList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)(columns)
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while deleting this column: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    Private Sub DeleteInputParameterButton_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemDeleteInputParameterButton.ButtonClick
        Try
            If InputParametersGridView.GetRow(InputParametersGridView.GetSelectedRows(0)) Is Nothing Then Exit Sub

            If MessageHandler.ShowMessage("Are you sure you want to remove this parameter?", "Delete?", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, Nothing) = Windows.Forms.DialogResult.Yes Then
                Dim parameterToDelete As AdvancedLookupCacheConnectionManager.InputParameter = CType(InputParametersGridView.GetRow(InputParametersGridView.GetSelectedRows(0)), AdvancedLookupCacheConnectionManager.InputParameter)

                ' Conditions whose value is the "@" form of this parameter are removed first, then
                ' the filter is redrawn, and only then is the parameter dropped from its grid.
                DeleteParameterCriteriaNode(FilterControl1.FilterCriteria, parameterToDelete.ParameterName)
                FilterControl1.RefreshNodes()
                FilterControl1.Refresh()

                Dim parameters As List(Of AdvancedLookupCacheConnectionManager.InputParameter) = ConvertBindingListToList(Of AdvancedLookupCacheConnectionManager.InputParameter)(CType(InputParametersGridControl.DataSource, BindingList(Of AdvancedLookupCacheConnectionManager.InputParameter)))

                parameters.Remove(parameterToDelete)

                InputParametersGridControl.DataSource = ConvertColumnsToBindingList(Of AdvancedLookupCacheConnectionManager.InputParameter)(parameters)
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while deleting this parameter: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

#Region "Grid Coloring"

    ''' <summary>
    ''' Returns only the columns flagged UseAsOutput, in grid order; an empty column grid gives an
    ''' empty list.
    ''' </summary>
    Private Function GetAvailableColumns() As List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)
        Dim lookupColumns As New List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)
        Dim columns As List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn) = ConvertBindingListToList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)(CType(GridControl1.DataSource, BindingList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)))
        For Each col As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In columns
            If col.UseAsOutput Then
                lookupColumns.Add(col)
            End If
        Next

        Return lookupColumns
    End Function
    Private Sub GridView1_RowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        Dim view As DevExpress.XtraGrid.Views.Grid.GridView = DirectCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)

        ' Negative row handles are not data rows, so only rows backed by a column object are
        ' coloured: green for output columns, white otherwise.
        If (e.RowHandle >= 0) Then
            If DirectCast(view.GetRow(e.RowHandle), AdvancedLookupCacheConnectionManager.AdvancedLookupColumn).UseAsOutput Then
                e.Appearance.BackColor = System.Drawing.Color.LightGreen
            Else
                e.Appearance.BackColor = System.Drawing.Color.White
            End If

        End If
    End Sub

    ''' <summary>
    ''' The first character must be a letter or digit, followed by up to 127 word characters, "#",
    ''' "@", whitespace or dashes, so names are 1 to 128 characters. "Order Id" passes; "_Order"
    ''' fails on its first character.
    ''' </summary>
    Private Function ValidateSmoParameterName(ByVal p As String) As Boolean
        Dim myregex As New Regex("^[a-zA-Z\d][\w#@\s\-]{0,127}$")
        Return myregex.IsMatch(p)
    End Function

    Private Sub ColumnNameTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ColumnNameTextbox.Validating
        Try
            If Not ValidateSmoParameterName(CType(sender, DevExpress.XtraEditors.TextEdit).Text) Then
                MessageHandler.ShowMessage("Invalid column name. Only letters, spaces, numbers, dashes and underscores can be used.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                ' Cancelling the Validating event keeps focus in the editor until the name passes.
                e.Cancel = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ParameterNameTextbox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ParameterNameTextbox.Validating
        Try
            ' Parameter names use the same pattern as column names, so spaces are accepted here,
            ' while ValidateForm later rejects them through ValidateSmoName.
            If Not ValidateSmoParameterName(CType(sender, DevExpress.XtraEditors.TextEdit).Text) Then
                MessageHandler.ShowMessage("Invalid column name. Only letters, numbers, dashes and underscores can be used.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                e.Cancel = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The custom location text box can be edited only while the custom location box is ticked.
    ''' </summary>
    Private Sub UseCustomCacheLocationCheckbox_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseCustomCacheLocationCheckbox.CheckedChanged
        DatabaseFileLocationTextbox.Enabled = UseCustomCacheLocationCheckbox.Checked
    End Sub

    Private Sub GridView1_CustomDrawColumnHeader(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs) Handles GridView1.CustomDrawColumnHeader
        Try
            If e.Column IsNot Nothing Then
                If e.Column.FieldName = "UseAsOutput" Then
                    ' The 12 by 12 box sits 3 pixels inside the header's top-left corner;
                    ' GridView1_MouseUp hit-tests a rectangle built the same way, so both must
                    ' change together.
                    Dim checkRectangle As New Rectangle(e.Bounds.Left + 3, e.Bounds.Top + 3, 12, 12)
                    Dim info As GridColumnInfoArgs = e.Info
                    ' A caption starting within 30 pixels of the left edge is pushed 15 pixels
                    ' right so the drawn box does not cover it.
                    If info.CaptionRect.Left < 30 Then
                        info.CaptionRect = New Rectangle(New Point(info.CaptionRect.Left + 15, info.CaptionRect.Top), info.CaptionRect.Size)
                    End If
                    e.Painter.DrawObject(info)
                    ' The box is shown checked only while every column is an output column.
                    DrawCheckBox(e.Graphics, _unchangeableColumns, checkRectangle, AllColumnsUseAsOutput(GridView1))
                    ' Marking the event handled stops the grid from painting the header again over
                    ' the custom drawing.
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the row is missing, the row's ErrorText for the input parameter name
    ''' column when it is set, and an empty string in every other case; iswarning is only assigned,
    ''' to False, when error text is returned.
    ''' </summary>
    Public Function GetError(ByVal value As Object, ByVal rowHandle As Integer, ByVal column As DevExpress.XtraGrid.Columns.GridColumn, ByRef iswarning As Boolean) As String
        Dim errorRow As AdvancedLookupCacheConnectionManager.IErrorText = CType(GridView1.GetRow(rowHandle), AdvancedLookupCacheConnectionManager.IErrorText)
        If errorRow Is Nothing Then
            Return Nothing
        End If

        If column Is InputParameterNameColumn Then
            If Not String.IsNullOrEmpty(errorRow.ErrorText) Then
                iswarning = False
                Return errorRow.ErrorText
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' An empty errorText leaves the view info untouched; because VB compares Nothing equal to an
    ''' empty string, Nothing behaves the same. Otherwise the icon, its tooltip text and a filled
    ''' background are turned on, with a warning or critical icon.
    ''' </summary>
    Private Sub SetErrorIcon(ByVal viewInfo As BaseEditViewInfo, ByVal errorText As String, ByVal isWarning As Boolean)
        If errorText <> String.Empty Then
            viewInfo.ErrorIconText = errorText
            viewInfo.ShowErrorIcon = True
            viewInfo.FillBackground = True
            If isWarning Then
                viewInfo.ErrorIcon = DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider.GetErrorIconInternal(DevExpress.XtraEditors.DXErrorProvider.ErrorType.Warning)
            Else
                viewInfo.ErrorIcon = DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider.GetErrorIconInternal(DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            End If
        End If
    End Sub

    Private Function IsUseAsOutput(ByVal col As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn) As Boolean
        Return col.UseAsOutput
    End Function

    ''' <summary>
    ''' True only when there is at least one column and all are flagged UseAsOutput; an empty grid
    ''' gives False, so the header box is drawn unchecked.
    ''' </summary>
    Private Function AllColumnsUseAsOutput(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView) As Boolean
        Dim columns As List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn) = ConvertBindingListToList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)(CType(GridControl1.DataSource, BindingList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)))
        Dim outputColumns As List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn) = columns.FindAll(AddressOf IsUseAsOutput)
        If outputColumns.Count > 0 Then
            If outputColumns.Count = columns.Count Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Clicking the header box toggles all rows at once: if every column is output, all are
    ''' cleared; otherwise all are set. For example, with 2 of 3 columns flagged, one click flags
    ''' all 3.
    ''' </summary>
    Private Sub GridView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridView1.MouseUp
        Dim hitPoint As New Point(e.X, e.Y)
        Dim hitInfo As GridHitInfo = GridView1.CalcHitInfo(hitPoint)
        If hitInfo.Column IsNot Nothing Then
            If hitInfo.HitTest = GridHitTest.Column Then
                Dim viewInfo As GridViewInfo = CType(hitInfo.Column.View.GetViewInfo(), GridViewInfo)
                Dim columnInfo As GridColumnInfoArgs = viewInfo.ColumnsInfo(hitInfo.Column)
                If columnInfo IsNot Nothing Then
                    ' Built from the column's left edge and the view's top, both offset by 3, to
                    ' line up with the box drawn in GridView1_CustomDrawColumnHeader.
                    Dim checkRectangle As New Rectangle(columnInfo.Bounds.Left + 3, viewInfo.Bounds.Top + 3, 12, 12)
                    If checkRectangle.Contains(hitPoint) Then
                        If AllColumnsUseAsOutput(GridView1) Then
                            SetAllUseAsOutput(False)
                        Else
                            SetAllUseAsOutput(True)
                        End If
                        ' The refresh repaints row colours and the header box so they show the new
                        ' flags.
                        GridView1.RefreshData()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only columns whose flag differs are assigned, so columns already matching are left as they
    ''' are.
    ''' </summary>
    Private Sub SetAllUseAsOutput(ByVal useAsOutput As Boolean)
        Dim columns As List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn) = ConvertBindingListToList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)(CType(GridControl1.DataSource, BindingList(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)))
        For Each col As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In columns
            If col.UseAsOutput <> useAsOutput Then
                col.UseAsOutput = useAsOutput
            End If
        Next
    End Sub

    Private Sub UseInMemoryCacheCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseInMemoryCacheCheckbox.CheckedChanged
        ' An in-memory cache disables the custom location choice; the text box still follows the
        ' checked state of the custom location box, not whether that box is enabled.
        UseCustomCacheLocationCheckbox.Enabled = Not UseInMemoryCacheCheckbox.Checked
        DatabaseFileLocationTextbox.Enabled = UseCustomCacheLocationCheckbox.Checked
    End Sub

#End Region

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            ' Unbinding both grids drops the cloned columns and parameters, so nothing edited
            ' reaches the connection manager.
            GridControl1.DataSource = Nothing
            InputParametersGridControl.DataSource = Nothing

            If Not _openedFromComponent Then
                Me.DialogResult = DialogResult.Cancel
            Else
                Me.DialogResult = DialogResult.Cancel
            End If

            Me.Hide()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Matches the menu item's caption exactly, case included, against six fixed captions; any
    ''' other caption is kept. The match depends on the captions the filter control displays, so a
    ''' change in that text would let these operators back in.
    ''' </summary>
    Private Function IsValidOperatorButNotAllowed(ByVal menuItem As DXMenuItem) As Boolean
        'This array contains all the properties that cannot exists in the operator 
        'even if their type was not null.
        Dim OperatorsNotAllowed As String() = _
        New String() {"Is not between", "Is not like", "Is like", _
                        "Does not contain", "Not And", "Not Or"}

        For Each str As String In OperatorsNotAllowed
            If str = menuItem.Caption Then
                Return True
            End If
        Next

        'we made it here and return false that we want to keep this operator
        Return False
    End Function

    Private Sub FilterControl1_FilterChanged(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.FilterChangedEventArgs) Handles FilterControl1.FilterChanged
        Try
            ' Whenever a clause's value changes, its operator is set back to Equals.
            If e.Action = FilterChangedAction.ValueChanged Then

                If TypeOf e.CurrentNode Is ClauseNode Then

                    CType(e.CurrentNode, ClauseNode).Operation = ClauseType.Equals
                End If
            End If
        Catch
            'do nothing
        End Try

    End Sub

    Private Sub FilterControl1_ShowFilterControlMenu(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Filtering.ShowFilterControlMenuEventArgs) Handles FilterControl1.ShowFilterControlMenu
        Try
            ' Clause menus drop the disallowed operators; the matches are gathered first and
            ' removed afterwards because removing items while iterating the same collection would
            ' throw.
            If e.MenuType = FilterControlMenuType.Clause Then
                ' in next list we will keep the operatores we want to remove
                Dim uiExtensions As New List(Of DXMenuItem)()

                ' read the operatores in menue
                For Each menuItem As DXMenuItem In CType((e.Menu), DXSubMenuItem).Items
                    If IsValidOperatorButNotAllowed(menuItem) Then
                        uiExtensions.Add(menuItem)
                    End If
                Next menuItem

                ' remove the operator we do not want
                For Each menuItem As DXMenuItem In uiExtensions
                    CType((e.Menu), DXSubMenuItem).Items.Remove(menuItem)
                Next
            End If

            If e.MenuType = FilterControlMenuType.Column Then

                'Change the Caption of the items "is blank" & "is not blank" to null but
                'Keep the value as "is blank" & "is not blank" respectively, as they 
                'in the filter condition column.
                Dim uiExtensions As New List(Of DXMenuItem)()

                For Each menuItem As DXMenuItem In CType((e.Menu), DXSubMenuItem).Items
                    'rename and change the value in data filter control
                    If menuItem.Caption = "Is blank" Then
                        menuItem.Caption = "Is null"
                        menuItem.Tag = DevExpress.Data.Filtering.Helpers.ClauseType.IsNull
                    End If
                    If menuItem.Caption = "Is not blank" Then
                        menuItem.Caption = "Is not null"
                        menuItem.Tag = DevExpress.Data.Filtering.Helpers.ClauseType.IsNotNull
                    End If

                    ' in next list we will keep the operatores we want to remove
                    If IsValidOperatorButNotAllowed(menuItem) Then
                        uiExtensions.Add(menuItem)
                    End If

                Next menuItem

                ' remove the operator we do not want
                For Each menuItem As DXMenuItem In uiExtensions
                    CType((e.Menu), DXSubMenuItem).Items.Remove(menuItem)
                Next
            End If

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.ToString, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the six comparison operator types to their SQL symbols; any other operator type falls
    ''' back to "=".
    ''' </summary>
    Private Function GetOperatorSymbol(ByVal symbol As BinaryOperatorType) As String
        Select Case symbol
            Case DevExpress.Data.Filtering.BinaryOperatorType.Equal
                Return "="
            Case DevExpress.Data.Filtering.BinaryOperatorType.Greater
                Return ">"
            Case DevExpress.Data.Filtering.BinaryOperatorType.GreaterOrEqual
                Return ">="
            Case DevExpress.Data.Filtering.BinaryOperatorType.Less
                Return "<"
            Case DevExpress.Data.Filtering.BinaryOperatorType.LessOrEqual
                Return "<="
            Case DevExpress.Data.Filtering.BinaryOperatorType.NotEqual
                Return "<>"
        End Select
        Return "="
    End Function

    ''' <summary>
    ''' Walks a group and its nested groups, removing every binary condition whose left side renders
    ''' as "[columnName]". A lone condition not wrapped in a group is left as it is. Matches are
    ''' collected first and removed after the loop, because removing from the list being iterated
    ''' would throw.
    ''' </summary>
    Private Sub DeleteCriteriaNode(ByVal criteria As CriteriaOperator, ByVal columnName As String)
        If TypeOf criteria Is DevExpress.Data.Filtering.GroupOperator Then
            'The criteria is a group
            Dim rootGroup As DevExpress.Data.Filtering.GroupOperator = CType(criteria, DevExpress.Data.Filtering.GroupOperator)
            Dim nodesToDelete As New List(Of CriteriaOperator)

            For Each criterion As CriteriaOperator In CType(rootGroup.Operands, List(Of CriteriaOperator))
                Try
                    If TypeOf criterion Is DevExpress.Data.Filtering.BinaryOperator Then
                        Dim thisCondition As DevExpress.Data.Filtering.BinaryOperator = (CType(criterion, DevExpress.Data.Filtering.BinaryOperator))
                        ' A property operand renders with square brackets, so column "Amount"
                        ' matches "[Amount]".
                        If thisCondition.LeftOperand.ToString = "[" & columnName & "]" Then
                            nodesToDelete.Add(criterion)
                        End If
                    ElseIf TypeOf criterion Is DevExpress.Data.Filtering.GroupOperator Then
                        DeleteCriteriaNode(criterion, columnName)
                    End If

                Catch ex As Exception
                    ' An error in one condition is shown and the loop goes on with the next one.
                    MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                End Try
            Next
            For Each node As CriteriaOperator In nodesToDelete
                Dim deleted As Boolean = CType(rootGroup.Operands, List(Of CriteriaOperator)).Remove(node)
            Next
        End If
    End Sub

    Private Sub DeleteParameterCriteriaNode(ByVal criteria As CriteriaOperator, ByVal parameterName As String)
        If TypeOf criteria Is DevExpress.Data.Filtering.GroupOperator Then
            'The criteria is a group
            Dim rootGroup As DevExpress.Data.Filtering.GroupOperator = CType(criteria, DevExpress.Data.Filtering.GroupOperator)
            Dim nodesToDelete As New List(Of CriteriaOperator)

            For Each criterion As CriteriaOperator In CType(rootGroup.Operands, List(Of CriteriaOperator))
                If TypeOf criterion Is DevExpress.Data.Filtering.BinaryOperator Then
                    Dim thisCondition As DevExpress.Data.Filtering.BinaryOperator = (CType(criterion, DevExpress.Data.Filtering.BinaryOperator))
                    If thisCondition.RightOperand.ToString.Replace("'", "") = "@" & parameterName Then
                        nodesToDelete.Add(criterion)
                    End If
                ElseIf TypeOf criterion Is DevExpress.Data.Filtering.GroupOperator Then
                    DeleteParameterCriteriaNode(criterion, parameterName)
                End If
            Next
            For Each node As CriteriaOperator In nodesToDelete
                Dim deleted As Boolean = CType(rootGroup.Operands, List(Of CriteriaOperator)).Remove(node)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns one message for each condition that names a column missing from availableColumns,
    ''' descending into nested groups. Binary conditions are compared in bracketed form, between and
    ''' unary conditions by bare property name. Any other operator type leaves columnName empty and
    ''' is reported under an empty name.
    ''' </summary>
    Private Function ConditionColumnsMatchAvailableColumns(ByVal criteria As CriteriaOperator, ByVal availableColumns As List(Of AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)) As String
        ' A single condition at the root is checked as a group holding only that condition.
        If criteria IsNot Nothing AndAlso Not TypeOf criteria Is DevExpress.Data.Filtering.GroupOperator Then
            ' For example, a root of "[Amount] = '@Amt'" is wrapped and then checked as a group of
            ' one.
            Return ConditionColumnsMatchAvailableColumns(New DevExpress.Data.Filtering.GroupOperator(criteria), availableColumns)
        End If
        Dim errors As String = String.Empty
        If TypeOf criteria Is DevExpress.Data.Filtering.GroupOperator Then
            'The criteria is a group
            Dim rootGroup As DevExpress.Data.Filtering.GroupOperator = CType(criteria, DevExpress.Data.Filtering.GroupOperator)

            For Each criterion As CriteriaOperator In CType(rootGroup.Operands, List(Of CriteriaOperator))
                Dim foundColumn As Boolean = False
                Dim columnName As String = String.Empty
                If TypeOf criterion Is DevExpress.Data.Filtering.BinaryOperator Then
                    columnName = (CType(criterion, DevExpress.Data.Filtering.BinaryOperator)).LeftOperand.ToString
                    For Each availColumn As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In availableColumns
                        If "[" & availColumn.Name & "]" = columnName Then
                            foundColumn = True
                        End If
                    Next
                ElseIf TypeOf criterion Is DevExpress.Data.Filtering.BetweenOperator Then
                    columnName = (CType((CType(criterion, DevExpress.Data.Filtering.BetweenOperator)).TestExpression, DevExpress.Data.Filtering.OperandProperty)).PropertyName
                    For Each availColumn As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In availableColumns
                        If availColumn.Name = columnName Then
                            foundColumn = True
                        End If
                    Next
                ElseIf TypeOf criterion Is DevExpress.Data.Filtering.UnaryOperator Then
                    Dim uo As DevExpress.Data.Filtering.UnaryOperator = CType(criterion, DevExpress.Data.Filtering.UnaryOperator)
                    Dim op As OperandProperty
                    ' A unary wrapped in another unary, such as a negated null test, is unwrapped
                    ' one level to reach its property.
                    If TypeOf uo.Operand Is DevExpress.Data.Filtering.UnaryOperator Then
                        op = CType((CType(uo.Operand, DevExpress.Data.Filtering.UnaryOperator)).Operand, OperandProperty)
                    Else
                        op = CType(uo.Operand, DevExpress.Data.Filtering.OperandProperty)
                    End If

                    columnName = op.PropertyName
                    For Each availColumn As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn In availableColumns
                        If availColumn.Name = columnName Then
                            foundColumn = True
                        End If
                    Next
                ElseIf TypeOf criterion Is DevExpress.Data.Filtering.GroupOperator Then
                    errors &= ConditionColumnsMatchAvailableColumns(criterion, availableColumns)
                    ' The nested group reports its own missing columns, so the group itself is not
                    ' counted as a missing column.
                    foundColumn = True
                End If

                If Not foundColumn Then
                    errors &= "Column '" & columnName & "' exists in a filter condition, but does not exist in the columns."
                End If
            Next

            Return errors
        End If
        Return String.Empty
    End Function

    Private Function ConditionParameterExists(ByVal criteria As CriteriaOperator, ByVal parameterName As String) As Boolean
        If TypeOf criteria Is DevExpress.Data.Filtering.GroupOperator Then
            'The criteria is a group
            Dim rootGroup As DevExpress.Data.Filtering.GroupOperator = CType(criteria, DevExpress.Data.Filtering.GroupOperator)
            For Each criterion As CriteriaOperator In CType(rootGroup.Operands, List(Of CriteriaOperator))
                If TypeOf criterion Is DevExpress.Data.Filtering.BinaryOperator Then
                    Dim thisCondition As DevExpress.Data.Filtering.BinaryOperator = CType(criterion, BinaryOperator)
                    If thisCondition.RightOperand.ToString.Replace("'", "").Replace("%", "") = "@" & parameterName Then
                        Return True
                    End If
                ElseIf TypeOf criterion Is DevExpress.Data.Filtering.BetweenOperator Then
                    Dim thisCondition As DevExpress.Data.Filtering.BetweenOperator = CType(criterion, DevExpress.Data.Filtering.BetweenOperator)
                    Dim firstExpression As String = thisCondition.BeginExpression.ToString.Replace("'", "")
                    Dim secondExpression As String = thisCondition.EndExpression.ToString.Replace("'", "")
                    If firstExpression = "@" & parameterName OrElse secondExpression = "@" & parameterName Then
                        Return True
                    End If
                ElseIf TypeOf criterion Is DevExpress.Data.Filtering.GroupOperator Then
                    If ConditionParameterExists(criterion, parameterName) Then
                        Return True
                    End If
                End If
            Next
            ' Reached when no operand in this group or any group below it refers to the parameter.
            Return False
        ElseIf TypeOf criteria Is DevExpress.Data.Filtering.BinaryOperator Then
            Dim condition As DevExpress.Data.Filtering.BinaryOperator = CType(criteria, DevExpress.Data.Filtering.BinaryOperator)
            If condition.RightOperand.ToString.Replace("'", "").Replace("%", "") = "@" & parameterName Then
                Return True
            End If
        ElseIf TypeOf criteria Is DevExpress.Data.Filtering.BetweenOperator Then
            Dim thisCondition As DevExpress.Data.Filtering.BetweenOperator = CType(criteria, DevExpress.Data.Filtering.BetweenOperator)
            Dim firstExpression As String = thisCondition.BeginExpression.ToString.Replace("'", "")
            Dim secondExpression As String = thisCondition.EndExpression.ToString.Replace("'", "")
            If firstExpression = "@" & parameterName OrElse secondExpression = "@" & parameterName Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Sub btnTestQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestQueryButton.Click
        Try
            ' Shows the exact string OKButton_Click would store, suffix stripping included.
            MessageHandler.ShowMessage(FilterCriteriaToString(FilterControl1.FilterCriteria.ToString), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.ToString, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' String, date and GUID types get the string operator set in the filter control; all other
    ''' types get the generic set.
    ''' </summary>
    Private Function GetFilterColumnClauseClass(ByVal dataType As Enums.DataTypeEnum) As FilterColumnClauseClass
        Select Case dataType
            Case Enums.DataTypeEnum.DT_DATE, Enums.DataTypeEnum.DT_GUID, Enums.DataTypeEnum.DT_STR, Enums.DataTypeEnum.DT_WSTR, Enums.DataTypeEnum.DT_DBDATE, Enums.DataTypeEnum.DT_TEXT, Enums.DataTypeEnum.DT_NTEXT
                Return FilterColumnClauseClass.String
            Case Else
                Return FilterColumnClauseClass.Generic
        End Select
    End Function

    Private Sub TextEdit1_ButtonPressed(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DatabaseFileLocationTextbox.ButtonPressed
        Try
            Dim fbd As New OpenFileDialog()
            fbd.DefaultExt = "s3db"
            fbd.Filter = "SQLite Databases Packages (*.s3db)|*.s3db"
            fbd.Multiselect = False
            ' CheckFileExists is off so a new cache file name can be chosen as well as an existing
            ' one.
            fbd.CheckFileExists = False

            If fbd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                DatabaseFileLocationTextbox.Text = fbd.FileName
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies defaults for the new type before storing it, so a column can pass ValidateForm at
    ''' once. For example, a column of a type in the Case Else group (length 0) switched to DT_WSTR
    ''' gets code page 0 and length 50, while a DT_STR column keeps a non-zero length it already
    ''' had.
    ''' </summary>
    Private Sub DataTypeGridLookupEdit_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataTypeGridLookupEdit.EditValueChanged
        Try
            Dim column As AdvancedLookupCacheConnectionManager.AdvancedLookupColumn = CType(GridView1.GetRow(GridView1.FocusedRowHandle), AdvancedLookupCacheConnectionManager.AdvancedLookupColumn)
            Dim newDataType As Enums.DataTypeEnum = CType(CType(sender, DevExpress.XtraEditors.LookUpEdit).EditValue, Enums.DataTypeEnum)

            Select Case newDataType
                Case Enums.DataTypeEnum.DT_STR
                    column.CodePage = 1252
                    If column.Length = 0 Then
                        column.Length = 50
                    End If
                Case Enums.DataTypeEnum.DT_WSTR
                    column.CodePage = 0
                    If column.Length = 0 Then
                        column.Length = 50
                    End If
                ' Only precision, scale and code page are set here; the existing length is kept.
                Case Enums.DataTypeEnum.DT_NUMERIC
                    column.Precision = 18
                    column.Scale = 0
                    column.CodePage = 0
                Case Enums.DataTypeEnum.DT_BYTES
                    If column.Length = 0 Then
                        column.Length = 50
                    End If
                    column.CodePage = 0
                Case Enums.DataTypeEnum.DT_TEXT
                    column.CodePage = 1252
                    column.Length = 0
                Case Enums.DataTypeEnum.DT_NTEXT
                    column.CodePage = 0
                    column.Length = 0
                Case Else
                    column.Length = 0
                    column.Precision = 0
                    column.Scale = 0
                    column.CodePage = 0
            End Select

            ' The new type is stored after the defaults so the type-specific values above are
            ' already in place.
            column.DataType = newDataType

            ' Each changed cell is refreshed individually, then the whole view, so the grid shows
            ' the new defaults straight away.
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, GridView1.Columns("DataType"))
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, GridView1.Columns("Length"))
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, GridView1.Columns("Precision"))
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, GridView1.Columns("Scale"))
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, GridView1.Columns("CodePage"))
            GridView1.RefreshData()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub FilterControl1_BeforeShowValueEditor(ByVal sender As Object, ByVal e As ShowValueEditorEventArgs) Handles FilterControl1.BeforeShowValueEditor

    End Sub

End Class
