' Dialog for creating or editing one regular expression definition, which the caller reads back
' through the public Expression field. The constructor applies a DevExpress skin and ignores any
' failure before it builds the controls. To edit an existing definition, the caller first calls
' SetupEdit, which fills the text boxes and retitles the form. On Save, that same object is
' changed in place; otherwise a new custom definition with a fresh Guid is created. DialogResult
' is set to OK only once the name and expression checks pass.
Namespace DataValidationTransform.UI
    Public Class AddNewExpression

        ''' <summary>
        ''' Nothing means add mode; after OK it holds the edited or newly created definition.
        ''' </summary>
        Public Expression As RegularExpressionDefinition

        Public Sub New()
            Try
                DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
                DevExpress.Skins.SkinManager.EnableFormSkins()
                DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
            Catch ex As Exception
            End Try

            InitializeComponent()
        End Sub

        Public Sub SetupEdit(ByVal expression As RegularExpressionDefinition)
            Try

                LoadExpressionForEdit(expression)

            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

        Private Sub LoadExpressionForEdit(ByVal currentExpression As RegularExpressionDefinition)
            ' A Nothing argument leaves the form in add mode, so Save creates a new definition.
            If Not IsNothing(currentExpression) Then
                Expression = currentExpression

                ExpressionNameTextbox.Text = currentExpression.Name
                ExpressionTextbox.Text = currentExpression.Expression
                MatchExamplesTextbox.Text = currentExpression.Matches
                NonMatchesTextbox.Text = currentExpression.NonMatches

                Me.Text = "Edit Expression"
                GroupControl1.Text = "Edit Expression"
            End If
        End Sub


        Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
            Try

                ' A name or expression of only whitespace counts as empty; the match and non-match
                ' examples may stay blank.
                If ExpressionNameTextbox.Text.Trim.Length = 0 OrElse ExpressionTextbox.Text.Trim.Length = 0 Then
                    MessageHandler.ShowMessage("You must enter a name and expression before saving!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                End If

                If Not IsNothing(Expression) Then
                    'Edit the existing expression
                    Expression.Name = ExpressionNameTextbox.Text
                    Expression.Expression = ExpressionTextbox.Text
                    Expression.Matches = MatchExamplesTextbox.Text
                    Expression.NonMatches = NonMatchesTextbox.Text
                Else
                    'Insert a new instance
                    Expression = New RegularExpressionDefinition(ExpressionNameTextbox.Text, ExpressionTextbox.Text, Guid.NewGuid, NonMatchesTextbox.Text, MatchExamplesTextbox.Text)
                    Expression.IsCustom = True
                End If

                Me.DialogResult = Windows.Forms.DialogResult.OK

            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub
    End Class
End Namespace
