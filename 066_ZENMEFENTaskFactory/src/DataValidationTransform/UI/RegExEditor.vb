' Lets the user pick, add, edit, delete and test the regular-expression definitions used to
' validate a column's data. On load, stored definitions are read as XML from ValidationHelper into
' a DataSet, turned into RegularExpressionDefinition objects in _regExDefinitions, overlaid with
' any caller-supplied custom definitions, and bound to the list box. The Load handler reads the
' values given through CustomExpressions and LoadInitialValues, so they take effect only when set
' before the form loads. Selecting an item fills the text boxes, the buttons change the shared
' list and rebind it, and the test button highlights matches. Save returns OK only with a
' selection, after which the caller reads CustomExpressions.
Imports System
Imports DevExpress.XtraEditors
Imports ZENMEFEN.Framework
Imports System.Text.RegularExpressions

Namespace DataValidationTransform.UI
Public Class RegExEditor
    Inherits ZENMEFEN.TaskFactory.BaseForm

#Region "Member Variables"
    ''' <summary>
    ''' Holds the loaded expressions XML; while it is non-Nothing, LoadExpressionsListbox skips
    ''' reloading unless forced.
    ''' </summary>
    Private mDS As DataSet
    ''' <summary>
    ''' Set after a test paints the highlights, so the next edit of the test text resets the
    ''' formatting once.
    ''' </summary>
    Private hasTestRun As Boolean = False
    ''' <summary>
    ''' Initial selection and expression text from LoadInitialValues, applied in the Load handler.
    ''' </summary>
    Private mCurrentID As Guid
    Private mCurrentExpression As String
    ''' <summary>
    ''' The list bound to the list box and the one every add, edit, delete and lookup works on.
    ''' </summary>
    Private _regExDefinitions As New List(Of RegularExpressionDefinition)
    ''' <summary>
    ''' Caller-supplied definitions, merged in during load and checked by delete to decide whether
    ''' an item may be removed.
    ''' </summary>
    Private _customExpressions As New List(Of RegularExpressionDefinition)
#End Region
   
#Region "Constructors"
    Public Sub New()
        MyBase.New()
       
        ' Skin setup failures are swallowed so the form is still built.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
            'We don't need to land here.
        End Try

        InitializeComponent()
        Me.IsFreeTask = True
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' The getter returns True and the setter discards its value, so the assignment in the
    ''' constructor does not change what this reads.
    ''' </summary>
    Protected Overrides Property IsFreeTask As Boolean
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property

    Public Property CustomExpressions As List(Of RegularExpressionDefinition)
        Get
            ' Does not return what the setter stored: it filters the bound list down to
            ' definitions flagged dirty or custom, including custom ones merged in at load.
            Return _regExDefinitions.Where(Function(x) x.IsDirty Or x.IsCustom).ToList()
        End Get
        Set(value As List(Of RegularExpressionDefinition))
            ' Stored only; LoadCustomExpressions consumes it during Load.
            _customExpressions = value
        End Set
    End Property

    ''' <summary>
    ''' Each of these adds its RegexOptions flag to Multiline when the test button runs.
    ''' </summary>
    Public Property IgnoreCase As Boolean
    Public Property InvariantCulture As Boolean
    Public Property IgnoreWhitespace As Boolean



#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Must be called before the form loads, since only the Load handler reads these values.
    ''' </summary>
    Public Sub LoadInitialValues(ByVal currentId As Guid, ByVal currentExpression As String)
        mCurrentID = currentId
        mCurrentExpression = currentExpression
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As EventArgs) Handles btnCancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Replaces any loaded definition whose ID matches a custom one, flags it custom and appends
    ''' it; for example loaded A, B, C with custom B' and D gives A, C, B', D.
    ''' </summary>
    Private Sub LoadCustomExpressions(ByRef expressions As List(Of RegularExpressionDefinition))
        If _customExpressions Is Nothing Then Exit Sub
        For Each exp As RegularExpressionDefinition In _customExpressions
            Dim customExp As RegularExpressionDefinition = expressions.FirstOrDefault(Function(x) x.ID = exp.ID)
            If customExp IsNot Nothing Then
                expressions.Remove(customExp)
            End If

            exp.IsCustom = True
            expressions.Add(exp)
        Next
    End Sub

    ''' <summary>
    ''' Reads and binds only once unless forceRefresh is passed.
    ''' </summary>
    Private Sub LoadExpressionsListbox(Optional ByVal forceRefresh As Boolean = False)

        If mDS Is Nothing OrElse forceRefresh = True Then
            mDS = New DataSet()
            ' Each row must supply Name, Expression, ID, NonMatches and Matches; an ID that is not
            ' a GUID string throws, and the Load handler reports it.
            Dim readMode As XmlReadMode = mDS.ReadXml(ValidationHelper.GetExpressionsXMLStreamFromRegistry)
            If mDS.Tables.Count > 0 Then
                For Each row As DataRow In mDS.Tables(0).Rows
                    Dim x As RegularExpressionDefinition = _
                        New RegularExpressionDefinition(row("Name").ToString(), _
                                                        row("Expression").ToString(), _
                                                        New Guid(row("ID").ToString()), _
                                                        row("NonMatches").ToString(), _
                                                        row("Matches").ToString())
                    _regExDefinitions.Add(x)
                Next

                LoadCustomExpressions(_regExDefinitions)

                ' Display and value members are set before the data source so the control binds to
                ' Name and ID.
                ExpressionsListBox.DisplayMember = "Name"
                ExpressionsListBox.ValueMember = "ID"
                ExpressionsListBox.DataSource = _regExDefinitions
            Else
                ' With no table in the XML, defaults are written to the registry and the load is
                ' retried with forceRefresh so the new XML is read.
                MessageHandler.ShowMessage("There were no expressions found. The default expressions will be loaded.", "Expressions not found", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                ValidationHelper.LoadDefaultExpressionsIntoRegistry()
                LoadExpressionsListbox(True)
            End If

        End If
    End Sub

    'This is needed because the regular expression definition is not a part of the xml information and we needed a way to match one to the other.
    Private Function GetRowIndexFromDataTable(ByVal dt As DataTable, ByVal columnName As String, ByVal value As String) As Integer

        For i As Integer = 0 To dt.Rows.Count - 1
            ' Case-insensitive via ToUpper on both sides; 0 is returned when nothing matches, the
            ' same as a match on the first row.
            If dt.Rows(i)(columnName).ToString().ToUpper = value.ToUpper() Then
                Return i
            End If
        Next

        Return 0
    End Function

    Private Sub RebindExpressionsListBox()
        ' Clearing the data source first makes the control re-read the same list instance after
        ' items were added or removed.
        ExpressionsListBox.DataSource = Nothing
        ExpressionsListBox.DisplayMember = "Name"
        ExpressionsListBox.ValueMember = "ID"
        ExpressionsListBox.DataSource = _regExDefinitions
    End Sub

#End Region

#Region "Form Event Methods"

    Private Sub RegExEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            LoadExpressionsListbox()

            ' Runs only when an ID was supplied. The expression text is set after the selection
            ' because selecting fills the text box from the definition, and this overwrites it
            ' with the caller's text.
            If mCurrentID <> Guid.Empty Then
                Dim regExDefinition As RegularExpressionDefinition = _regExDefinitions.FirstOrDefault(Function(x) x.ID = mCurrentID)
                If regExDefinition IsNot Nothing Then
                    Me.ExpressionsListBox.SelectedItem = regExDefinition
                End If


                ExpressionTextbox.Text = mCurrentExpression
            End If

            AddNewExpressionButton.Image = My.Resources._81
            EditExpressionButton.Image = My.Resources._91
            DeleteExpressionButton.Image = My.Resources._85
            TaskNameLabel.Text = "Regular Expression Editor"
            TaskDescriptionLabel.Text = "Select or Add an expression to be used to validate the data for the selected column"
            IconPictureBox.Image = My.Resources.DataValidation_small


        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
       
    End Sub

    Private Sub ExpressionsListBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ExpressionsListBox.SelectedIndexChanged
        Try
            If ExpressionsListBox.SelectedItem IsNot Nothing Then
                ' Looks the selected item up by ID in the bound list, which finds the same
                ' definition object.
                Dim regExDefinition As RegularExpressionDefinition = _regExDefinitions.FirstOrDefault(Function(x) x.ID = CType(Me.ExpressionsListBox.SelectedItem, RegularExpressionDefinition).ID)

                If regExDefinition IsNot Nothing Then Me.ExpressionTextbox.Text = regExDefinition.Expression
                If regExDefinition IsNot Nothing Then MatchesTextbox.Text = regExDefinition.Matches
                If regExDefinition IsNot Nothing Then NonMatchesTextbox.Text = regExDefinition.NonMatches

            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
       
    End Sub

    Private Sub TestExpressionButton_Click(sender As Object, e As EventArgs) Handles TestExpressionButton.Click
        Try
            ' A blank pattern skips the test entirely.
            If ExpressionTextbox.Text.Trim.Length > 0 Then
                ' Paints all test text red and bold first, so any part not later turned green
                ' marks text with no match.
                TestTextbox.SelectAll()
                TestTextbox.SelectionColor = Color.Red
                TestTextbox.SelectionFont = New Font(TestTextbox.SelectionFont, FontStyle.Bold)
                TestTextbox.DeselectAll()

                ' Multiline is always on so ^ and $ match at each line.
                Dim options As RegexOptions = RegexOptions.Multiline
                If IgnoreCase Then options = options Or RegexOptions.IgnoreCase
                If InvariantCulture Then options = options Or RegexOptions.CultureInvariant
                If IgnoreWhitespace Then options = options Or RegexOptions.IgnorePatternWhitespace

                ' Matching runs on the trimmed text but positions come from Find on the box
                ' itself. Find returns the first occurrence of each trimmed match value, so text
                ' "ab ab" with pattern "ab" yields two matches, both located at 0.
                Dim matches As MatchCollection = Regex.Matches(TestTextbox.Text.Trim, ExpressionTextbox.Text, options)
                If matches IsNot Nothing Then
                    For Each mtch As Match In matches
                        Dim loc As Integer = TestTextbox.Find(mtch.Value.Trim)
                        If loc >= 0 Then
                            ' Find has already selected the found text, so the colour and font
                            ' apply to that match.
                            TestTextbox.SelectionStart = loc
                            TestTextbox.SelectionColor = Color.Green
                            TestTextbox.SelectionFont = New Font(TestTextbox.SelectionFont, FontStyle.Bold)
                        End If
                    Next
                End If

                ' Arms TestTextbox_TextChanged to clear the highlights on the next edit.
                hasTestRun = True
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
       
    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click

        ' A selection is required; setting DialogResult to OK closes the modal form.
        If Me.ExpressionsListBox.SelectedItem Is Nothing Then
            MessageBox.Show("Please select an expression.")
            Exit Sub
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub TestTextbox_TextChanged(sender As Object, e As EventArgs) Handles TestTextbox.TextChanged
        Try
            If hasTestRun Then
                ' Resets all formatting to black regular once after a test, then restores the
                ' caret so typing continues where it was.
                Dim currentPosition As Integer = TestTextbox.SelectionStart

                TestTextbox.SelectAll()
                TestTextbox.SelectionColor = Color.Black
                TestTextbox.SelectionFont = New Font(TestTextbox.SelectionFont, FontStyle.Regular)
                TestTextbox.DeselectAll()
                hasTestRun = False

                TestTextbox.SelectionStart = currentPosition
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
       
    End Sub

    ''' <summary>
    ''' Opens the add/edit dialog preloaded with the selection. A returned definition with an empty
    ''' ID is appended; otherwise its fields are copied into the existing object, which keeps the
    ''' bound instance so Refresh repaints it.
    ''' </summary>
    Private Sub EditExpressionButton_Click(sender As Object, e As EventArgs) Handles EditExpressionButton.Click
        Try
            If ExpressionsListBox.SelectedItem IsNot Nothing Then
                Dim newExp As New AddNewExpression()
                newExp.SetupEdit(CType(Me.ExpressionsListBox.SelectedItem, RegularExpressionDefinition))

                If newExp.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Dim exp As RegularExpressionDefinition = newExp.Expression
                    'Is this a new item
                    If exp.ID = Guid.Empty Then
                        _regExDefinitions.Add(exp)
                    Else
                        Dim regExDefinition As RegularExpressionDefinition = _regExDefinitions.FirstOrDefault(Function(x) x.ID = exp.ID)
                        If regExDefinition IsNot Nothing Then
                            regExDefinition.Name = exp.Name
                            regExDefinition.Expression = exp.Expression
                            regExDefinition.Matches = exp.Matches
                            regExDefinition.NonMatches = exp.NonMatches
                        End If

                        ExpressionsListBox.Refresh()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
       
    End Sub

    ''' <summary>
    ''' Appends the new definition, rebinds, and selects it as the last item.
    ''' </summary>
    Private Sub AddNewExpressionButton_Click(sender As Object, e As EventArgs) Handles AddNewExpressionButton.Click
        Try
            Dim newExp As New AddNewExpression()

            If newExp.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                _regExDefinitions.Add(newExp.Expression)
                RebindExpressionsListBox()
                ExpressionsListBox.SelectedIndex = _regExDefinitions.Count - 1
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
       
    End Sub

    ''' <summary>
    ''' Removes the selection only when its ID is in _customExpressions; in every confirmed case the
    ''' list is rebound and the first item selected.
    ''' </summary>
    Private Sub DeleteExpressionButton_Click(sender As Object, e As EventArgs) Handles DeleteExpressionButton.Click
        Try
            If ExpressionsListBox.SelectedItem IsNot Nothing Then
                Dim result As DialogResult = MessageHandler.ShowMessage("Are you sure you want to delete this expression?", "Delete Expression?", MessageBoxButtons.YesNo, MessageBoxIcon.Information, Nothing)

                If result = System.Windows.Forms.DialogResult.Yes Then
                    Dim x As RegularExpressionDefinition = CType(Me.ExpressionsListBox.SelectedItem, RegularExpressionDefinition)
                    Dim customExpression As RegularExpressionDefinition = _customExpressions.FirstOrDefault(Function(y) y.ID = x.ID)

                    If customExpression IsNot Nothing Then
                        _customExpressions.Remove(customExpression)
                        _regExDefinitions.Remove(x)
                    End If

                    RebindExpressionsListBox()
                    ExpressionsListBox.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
       
    End Sub


#End Region


   
End Class
End Namespace
