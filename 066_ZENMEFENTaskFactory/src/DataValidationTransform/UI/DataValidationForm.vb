' Provides the design-time editor in which each input column of a SQL Server Integration Services
' data flow component gets a regular expression to be checked against. The constructor reads the
' component's saved regex option flags into checkboxes. On load, the form rebuilds one mapping per
' column of the first input from that column's custom properties, binds the mappings to the grid
' and reads the custom expression list. Grid buttons open a RegExEditor to assign an expression to
' the selected rows, or clear it; clearing also removes the matching Boolean output column at
' once. Saving writes each assigned mapping back to its input column, adds a "<column>_IsValid"
' DT_BOOL output column where none exists, and stores the flags and custom expressions through the
' design-time wrapper.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory140.SharedCode
Imports ZENMEFEN.TaskFactory.UI


Namespace DataValidationTransform.UI

Public Class DataValidationForm
    Inherits ZENMEFEN.TaskFactory.BaseForm
    ''' <summary>
    ''' Writes through the design-time wrapper and swallows failures, so SaveButton_Click still runs
    ''' its later SetValue calls. Each failure is raised as error 50 on the component and also shown
    ''' in a message box.
    ''' </summary>
    Private Sub SetValue(name As String, value As Object)
        Try
            _designTimeComponent.SetComponentProperty(name, value)
        Catch exp As Exception
            Dim cancel As Boolean
            _metaData.FireError(50, "DataValidationForm", String.Format("Failed to set property value for {0}", name), "", 0, cancel)
            MessageHandler.ShowMessage(String.Format("Failed to set property value for {0}: Error: {1}", name, exp.Message), "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Reads straight from the metadata, whereas SetValue writes through the design-time wrapper.
    ''' </summary>
    Private Function GetProperty(name As String) As IDTSCustomProperty100
        Return _metaData.CustomPropertyCollection(name)
    End Function

    ''' <summary>
    ''' Data source of the grid. The button handlers edit its rows in place, and SaveButton_Click
    ''' reads them back. LoadSavedProperties may fill it from COLUMN_MAPPINGS, but Form1_Load clears
    ''' and rebuilds it from the input columns, so the input column properties decide what the grid
    ''' shows.
    ''' </summary>
    Private _columnMappings As List(Of ColumnMapping) = New List(Of ColumnMapping)
    Private ReadOnly _metaData As IDTSComponentMetaData100 = Nothing
    Private ReadOnly _designTimeComponent As CManagedComponentWrapper = Nothing
    ''' <summary>
    ''' User-defined expressions. The list is handed to each RegExEditor, replaced by the editor's
    ''' list on OK, and serialized into "CustomExpressions" on save.
    ''' </summary>
    Private _customExpressions As List(Of RegularExpressionDefinition)


    Public Sub New(connections As Microsoft.SqlServer.Dts.Runtime.Connections, variables As Microsoft.SqlServer.Dts.Runtime.Variables, _
                   ByVal metaData As IDTSComponentMetaData100, _
                   serviceProvider As IServiceProvider)

        ' The loading indicator is hidden at the end of the constructor on every path, because
        ' both the skin setup and the property loading catch their own exceptions.
        BaseForm.ShowLoading("DevExpress.XtraGrid", "")
        ' A skin failure is ignored so the form still opens with its default look.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            _metaData = metaData
            ' The metadata must be assigned before LoadSavedProperties, which reads it. The
            ' wrapper returned by Instantiate is what SetValue writes through.
            _designTimeComponent = _metaData.Instantiate()

            LoadSavedProperties()
        Catch exp As Exception
            MessageHandler.ShowErrorMessage(exp.Message, "Error", Me, False)
        End Try

        BaseForm.HideLoading()
    End Sub

    ''' <summary>
    ''' The property is fixed at True, and any value set is ignored.
    ''' </summary>
    Protected Overrides Property IsFreeTask() As Boolean
        Get
            Return True
        End Get
        Set(value As Boolean)
            'Do nothing
        End Set
    End Property

    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-datavalidation"
        End Get
        Set(value As String)
            'do nothing
        End Set
    End Property

    ''' <summary>
    ''' The guard closes the form when there is no input or the first input has no columns, because
    ''' LoadColumnMappingsFromInput indexes InputCollection(0) directly.
    ''' </summary>
    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try

            'Make sure a column has been added.
            If _metaData.InputCollection.Count = 0 OrElse _
                _metaData.InputCollection(0).InputColumnCollection.Count = 0 Then
                MessageHandler.ShowMessage("You need to add an input to the data validation transform before you can edit the properties.", "Add Input", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, Nothing)
                Me.Close()
                Exit Sub
            End If

            TaskNameLabel.Text = "Data Validation"
            TaskDescriptionLabel.Text = "Configure the data cleansing actions below"
            IconPictureBox.Image = My.Resources.DataValidation_small

            ' When the property has no value, an empty list is used, so the editors and
            ' SerializeListObject are given a list rather than Nothing.
            If DoesPropertyHaveValue(_metaData.CustomPropertyCollection("CustomExpressions")) = True Then
                _customExpressions = DeserializeListObject(Of RegularExpressionDefinition)(_metaData.CustomPropertyCollection("CustomExpressions").Value.ToString)
            Else
                _customExpressions = New List(Of RegularExpressionDefinition)
            End If

            LoadListWithMappings()

        Catch exp As Exception
            MessageHandler.ShowErrorMessage(exp.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the in-cell editor for the unbound button column (empty FieldName): the Add button
    ''' when the row has no expression name, and the Edit button (edit and delete) otherwise. For
    ''' example, a name of "  " trims to length 0 and gets Add.
    ''' </summary>
    Private Sub GridView1_CustomRowCellEdit(sender As System.Object, e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs) Handles GridView1.CustomRowCellEdit
        Try
            If e.Column.FieldName = "" Then
                Dim view As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)
                Dim expression As String = Nothing

                expression = view.GetRowCellValue(e.RowHandle, view.Columns("ExpressionName")).ToString

                ' In Visual Basic an empty string also matches Case Nothing, so an empty name
                ' takes Add here; the Else branch handles names made only of whitespace.
                Select Case expression
                    Case Nothing
                        e.RepositoryItem = RepositoryItemAddButton
                    Case Else
                        If expression.Trim.Length > 0 Then
                            e.RepositoryItem = RepositoryItemEditButton
                        Else
                            e.RepositoryItem = RepositoryItemAddButton
                        End If
                End Select 'Column name
            End If
        Catch exp As Exception
            MessageHandler.ShowErrorMessage(exp.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the editor seeded with the custom expressions and three of the five flags (multiline
    ''' and single-line are not passed). On OK, the chosen expression is applied to every selected
    ''' row, not only the row whose button was clicked.
    ''' </summary>
    Private Sub RepositoryItemAddButton_ButtonClick(sender As System.Object, _
                                                    e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemAddButton.ButtonClick
        Try

            Dim regexEditor As New RegExEditor
            regexEditor.CustomExpressions = _customExpressions
            regexEditor.IgnoreCase = IgnoreCaseCheckbox.Checked
            regexEditor.InvariantCulture = CultureInvariantCheckbox.Checked
            regexEditor.IgnoreWhitespace = IgnoreWhiteSpaceCheckbox.Checked

            If regexEditor.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Dim selectedRowHandles As Integer() = GridView1.GetSelectedRows
                For Each handle As Integer In selectedRowHandles
                    Dim row As ColumnMapping = CType(GridView1.GetRow(handle), ColumnMapping)
                    row.RegularExpression = regexEditor.ExpressionTextbox.Text
                    ' The list's SelectedValue must be a Guid string, or the Guid constructor
                    ' throws and the handler shows the error.
                    row.RegExID = New Guid(regexEditor.ExpressionsListBox.SelectedValue.ToString)
                    row.ExpressionName = CType(regexEditor.ExpressionsListBox.SelectedItem, RegularExpressionDefinition).Name
                Next
                _customExpressions = regexEditor.CustomExpressions
                GridView1.RefreshData()

            End If

        Catch exp As Exception
            MessageHandler.ShowErrorMessage(exp.Message, "Error", Me, False)
        End Try
    End Sub

    Private Sub RepositoryItemEditButton_ButtonClick(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemEditButton.ButtonClick
        Try
            ' The position of the pressed button within the ButtonEdit decides the action: index 1
            ' edits, and any other index deletes.
            Dim buttonIndex As Integer = CType(sender, DevExpress.XtraEditors.ButtonEdit).Properties.Buttons.IndexOf(e.Button)


            Dim existingExpressionID As Guid = Guid.Empty
            Dim existingRegExpression As String = String.Empty
            'Check is edit button is clicked.
            Const INDEXFOREDIT As Integer = 1
            If buttonIndex = INDEXFOREDIT Then

                ' The last selected row that has an expression wins. For example, if rows A
                ' (expression X) and B (expression Y) are both selected, the editor opens on Y.
                Dim selectedRowHandles As Integer() = GridView1.GetSelectedRows
                For Each handle As Integer In selectedRowHandles
                    Dim row As ColumnMapping = CType(GridView1.GetRow(handle), ColumnMapping)
                    If row.RegExID <> Guid.Empty Then
                        existingExpressionID = row.RegExID
                        existingRegExpression = row.RegularExpression
                    End If
                Next

                Dim regexEditor As New RegExEditor
                regexEditor.CustomExpressions = _customExpressions
                regexEditor.CustomExpressions = _customExpressions

                regexEditor.IgnoreCase = IgnoreCaseCheckbox.Checked
                regexEditor.InvariantCulture = CultureInvariantCheckbox.Checked
                regexEditor.IgnoreWhitespace = IgnoreWhiteSpaceCheckbox.Checked

                ' Preloading happens only when some selected row already has an expression;
                ' otherwise the editor opens empty, as for Add.
                If existingExpressionID <> Guid.Empty Then
                    regexEditor.LoadInitialValues(existingExpressionID, existingRegExpression)
                End If

                If regexEditor.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                    ' The selection is read again after the dialog closes and applied to every row
                    ' in it.
                    Dim updatedRowHandles As Integer() = GridView1.GetSelectedRows
                    For Each handle As Integer In updatedRowHandles
                        Dim row As ColumnMapping = CType(GridView1.GetRow(handle), ColumnMapping)
                        row.RegularExpression = regexEditor.ExpressionTextbox.Text
                        row.RegExID = New Guid(regexEditor.ExpressionsListBox.SelectedValue.ToString)
                        row.ExpressionName = CType(regexEditor.ExpressionsListBox.SelectedItem, RegularExpressionDefinition).Name
                    Next
                    _customExpressions = regexEditor.CustomExpressions
                    GridView1.RefreshData()
                End If

            Else

                ' Clearing resets the grid row. For rows that have a validator output column, it
                ' also updates the metadata here rather than at save, so Cancel does not undo
                ' these changes.
                If MessageHandler.ShowMessage("Are you sure you want to delete the expression for this column?", "Confirm Delete?", _
                                              MessageBoxButtons.YesNo, MessageBoxIcon.Information, Nothing) = System.Windows.Forms.DialogResult.Yes Then

                    Dim selectedRowHandles As Integer() = GridView1.GetSelectedRows
                    For Each handle As Integer In selectedRowHandles
                        Dim row As ColumnMapping = CType(GridView1.GetRow(handle), ColumnMapping)
                        row.RegExID = Guid.Empty
                        row.RegularExpression = String.Empty
                        row.ExpressionName = String.Empty

                        ' A positive ValidatorColumnOutputID means SaveButton_Click created or
                        ' recorded an output column for this row. Rows without one are only
                        ' cleared in the grid, and since saving skips rows whose RegExID is empty,
                        ' their input properties stay as they were.
                        If row.ValidatorColumnOutputID > 0 Then
                            Dim columnToRemove As IDTSOutputColumn100 = _metaData.OutputCollection(0).OutputColumnCollection.GetOutputColumnByLineageID(row.ValidatorColumnOutputID)
                            If columnToRemove IsNot Nothing Then

                                ' The input column is found through the LineageID copied into the
                                ' mapping by LoadColumnMappingsFromInput.
                                Dim inputColumn As IDTSInputColumn100 = _metaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(row.LineageID)
                                inputColumn.CustomPropertyCollection("RegEx").Value = String.Empty
                                inputColumn.CustomPropertyCollection("RegExID").Value = Guid.Empty
                                inputColumn.CustomPropertyCollection("RegExName").Value = String.Empty
                                inputColumn.CustomPropertyCollection("ValidatorColumnOutputID").Value = 0
                                _metaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(columnToRemove.ID)
                            End If
                        End If
                    Next
                    GridView1.RefreshData()
                End If


            End If
        Catch exp As Exception
            MessageHandler.ShowErrorMessage(exp.Message, "Error", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each flag is applied only when its property exists and holds a value; otherwise the checkbox
    ''' keeps its designer default. Values go through Convert.ToBoolean, so a stored "True" string
    ''' also works.
    ''' </summary>
    Private Sub LoadSavedProperties()
        Dim columnMappingsProperty As IDTSCustomProperty100 = GetProperty("COLUMN_MAPPINGS")
        If columnMappingsProperty IsNot Nothing AndAlso columnMappingsProperty.Value Is Nothing = False Then
            ' This result is discarded when Form1_Load rebuilds the mappings from the input
            ' columns.
            _columnMappings = ValidationHelper.ConvertXMLIntoMappings(columnMappingsProperty.Value.ToString)
        End If

        Dim expIgnoreCase As IDTSCustomProperty100 = GetProperty("EXPRESSION_IGNORE_CASE")
        If expIgnoreCase IsNot Nothing AndAlso expIgnoreCase.Value Is Nothing = False Then
            IgnoreCaseCheckbox.Checked = Convert.ToBoolean(expIgnoreCase.Value)
        End If

        Dim expIgnoreWhitespace As IDTSCustomProperty100 = GetProperty("EXPRESSION_IGNORE_WHITESPACE")
        If expIgnoreWhitespace IsNot Nothing AndAlso expIgnoreWhitespace.Value Is Nothing = False Then
            IgnoreWhiteSpaceCheckbox.Checked = Convert.ToBoolean(expIgnoreWhitespace.Value)
        End If

        Dim expMultiline As IDTSCustomProperty100 = GetProperty("EXPRESSION_MULTILINE")
        If expMultiline IsNot Nothing AndAlso expMultiline.Value Is Nothing = False Then
            MultilineCheckbox.Checked = Convert.ToBoolean(expMultiline.Value)
        End If

        Dim expSingleLine As IDTSCustomProperty100 = GetProperty("EXPRESSION_SINGLELINE")
        If expSingleLine IsNot Nothing AndAlso expSingleLine.Value Is Nothing = False Then
            SingleLineCheckbox.Checked = Convert.ToBoolean(expSingleLine.Value)
        End If

        Dim expCultureInvariant As IDTSCustomProperty100 = GetProperty("EXPRESSION_CULTURE_INVARIANT")
        If expCultureInvariant IsNot Nothing AndAlso expCultureInvariant.Value Is Nothing = False Then
            CultureInvariantCheckbox.Checked = Convert.ToBoolean(expCultureInvariant.Value)
        End If
    End Sub

    ''' <summary>
    ''' Builds one mapping per column of the first input, in collection order. LineageID ties each
    ''' grid row back to its input column for saving and deleting.
    ''' </summary>
    Private Sub LoadColumnMappingsFromInput()
        _columnMappings.Clear()

        For Each column As IDTSInputColumn100 In _metaData.InputCollection(0).InputColumnCollection
            Dim currentMapping As New ColumnMapping
            currentMapping.ColumnName = column.Name

            If DoesPropertyHaveValue(column.CustomPropertyCollection("RegEx")) Then
                ' With only Case Else, this Select always assigns the stored expression text.
                Select Case True
                    Case Else
                        currentMapping.RegularExpression = column.CustomPropertyCollection("RegEx").Value.ToString
                End Select
            Else
                currentMapping.RegularExpression = String.Empty
            End If

            If DoesPropertyHaveValue(column.CustomPropertyCollection("RegExID")) Then
                ' SaveButton_Click stores the id as a Guid string, which is parsed back here. When
                ' the property is empty, RegExID keeps whatever value ColumnMapping gives it.
                currentMapping.RegExID = New Guid(column.CustomPropertyCollection("RegExID").Value.ToString)
            End If

            If DoesPropertyHaveValue(column.CustomPropertyCollection("RegExName")) Then
                currentMapping.ExpressionName = column.CustomPropertyCollection("RegExName").Value.ToString
            End If

            If DoesPropertyHaveValue(column.CustomPropertyCollection("ValidatorColumnOutputID")) Then
                currentMapping.ValidatorColumnOutputID = Convert.ToInt32(column.CustomPropertyCollection("ValidatorColumnOutputID").Value)
            End If

            currentMapping.LineageID = column.LineageID
            _columnMappings.Add(currentMapping)
        Next

    End Sub

    Private Sub LoadListWithMappings()
        LoadColumnMappingsFromInput()
        ' The list object itself is bound, so in-place row edits appear after
        ' GridView1.RefreshData.
        GridControl1.DataSource = _columnMappings
    End Sub

    Private Sub CancelButton_Click(sender As System.Object, e As System.EventArgs) Handles btnCancelButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only mappings with a non-empty RegExID are written; cleared rows are skipped.
    ''' </summary>
    Private Sub SaveButton_Click(sender As System.Object, e As System.EventArgs) Handles SaveButton.Click
        Try
            Dim output As IDTSOutput100 = _metaData.OutputCollection(0)

            For Each column As ColumnMapping In _columnMappings
                If column.RegExID <> Guid.Empty Then
                    ' Existence is checked case-insensitively. For example, column "City" needs
                    ' "City_IsValid"; if "CITY_ISVALID" already exists, no column is added and
                    ' ValidatorColumnOutputID keeps its loaded value.
                    If DoesColumnExist(column.ColumnName & "_IsValid", output) = False Then
                        Dim objColumnNew As IDTSOutputColumn100 = output.OutputColumnCollection.New()
                        objColumnNew.Name = column.ColumnName & "_IsValid"
                        objColumnNew.Description = "*Validation for " & column.ColumnName & " column"
                        objColumnNew.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL, 0, 0, 0, 0)
                        ' The LineageID is recorded so that the delete path can later find this
                        ' output column with GetOutputColumnByLineageID.
                        column.ValidatorColumnOutputID = objColumnNew.LineageID
                    End If

                    Dim inputColumn As IDTSInputColumn100 = _metaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(column.LineageID)
                    inputColumn.CustomPropertyCollection("RegEx").Value = column.RegularExpression
                    inputColumn.CustomPropertyCollection("RegExID").Value = column.RegExID.ToString
                    inputColumn.CustomPropertyCollection("RegExName").Value = column.ExpressionName
                    inputColumn.CustomPropertyCollection("ValidatorColumnOutputID").Value = column.ValidatorColumnOutputID

                End If
            Next

            ' Flags and expressions are written after the column loop. Because SetValue catches
            ' its own errors, one failing property does not stop the rest, and DialogResult still
            ' becomes OK.
            SetValue("EXPRESSION_IGNORE_CASE", IgnoreCaseCheckbox.Checked)
            SetValue("EXPRESSION_IGNORE_WHITESPACE", IgnoreWhiteSpaceCheckbox.Checked)
            SetValue("EXPRESSION_MULTILINE", MultilineCheckbox.Checked)
            SetValue("EXPRESSION_SINGLELINE", SingleLineCheckbox.Checked)
            SetValue("EXPRESSION_CULTURE_INVARIANT", CultureInvariantCheckbox.Checked)
            SetValue("CustomExpressions", SerializeListObject(_customExpressions))

            ' This is reached only when the column loop throws nothing. Setting DialogResult on a
            ' modally shown form closes it with OK.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Catch exp As Exception
            MessageHandler.ShowErrorMessage(exp.Message, "Error", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Performs a linear scan comparing upper-cased names, so "a_IsValid" matches "A_ISVALID".
    ''' </summary>
    Private Function DoesColumnExist(ByVal columnName As String, output As IDTSOutput100) As Boolean
        For Each column As IDTSOutputColumn100 In output.OutputColumnCollection
            If column.Name.ToUpper = columnName.ToUpper Then
                Return True
            End If
        Next

        Return False
    End Function

End Class
End Namespace
