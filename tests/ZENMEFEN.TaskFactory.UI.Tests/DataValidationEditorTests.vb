Imports ZENMEFEN.TaskFactory.DataValidationTransform.UI

''' <summary>
''' The Data Validation editor's expression library: the dialog that adds an expression and the regular expression
''' editor that lists the library.
''' </summary>
Public Class DataValidationEditorTests

    ''' <summary>
    ''' Shows a dialog and, as each form of the steps' types opens (in order), runs that step on it; any other form
    ''' (a message box) is recorded in messages and closed, so that the test never hangs.
    ''' </summary>
    Private Shared Sub ShowWithSteps(ByVal showDialog As Action, ByVal steps As List(Of KeyValuePair(Of Type, Action(Of Form))), ByRef messages As String)
        Dim seen As New List(Of String)
        Dim handled As New List(Of Form)
        Dim ticks As Integer = 0
        Using timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    Dim strayOpen = False
                    For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                        If handled.Contains(open) Then Continue For
                        If handled.Count < steps.Count AndAlso steps(handled.Count).Key.IsInstanceOfType(open) AndAlso Not strayOpen Then
                            Dim target = open
                            Dim stepAction = steps(handled.Count).Value
                            handled.Add(target)
                            ' Posted, so that a dialog the step opens runs its own loop while this timer still ticks.
                            target.BeginInvoke(New MethodInvoker(Sub() stepAction(target)))
                        Else
                            seen.Add(open.Text)
                            strayOpen = strayOpen OrElse open.Visible
                            open.Close()
                        End If
                    Next
                    If ticks > 100 Then
                        For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                            open.Close()
                        Next
                    End If
                End Sub
            timer.Start()
            showDialog()
            timer.Stop()
        End Using
        messages = String.Join(Environment.NewLine, seen)
    End Sub

    Private Shared Sub FillAndSave(ByVal form As Form)
        EditorTests.Find(Of Control)(form, "ExpressionNameTextbox").Text = "Digits only"
        EditorTests.Find(Of Control)(form, "ExpressionTextbox").Text = "^\d+$"
        EditorTests.Find(Of Control)(form, "MatchExamplesTextbox").Text = "12345"
        EditorTests.Find(Of Control)(form, "NonMatchesTextbox").Text = "12a45"
        EditorTests.Find(Of Button)(form, "SaveButton").PerformClick()
    End Sub

    <Fact>
    Public Sub AddingAnExpressionKeepsTheMatchExamplesAndTheNonMatchesApart()
        Dim dialog As New AddNewExpression()
        Dim messages As String = Nothing

        ShowWithSteps(Sub() dialog.ShowDialog(),
            New List(Of KeyValuePair(Of Type, Action(Of Form))) From {
                New KeyValuePair(Of Type, Action(Of Form))(GetType(AddNewExpression), AddressOf FillAndSave)}, messages)

        Assert.Equal(DialogResult.OK, dialog.DialogResult)
        Assert.Equal("12345", dialog.Expression.Matches)
        Assert.Equal("12a45", dialog.Expression.NonMatches)
    End Sub

    <Fact>
    Public Sub RegExEditorListsAndSelectsAnExpressionJustAdded()
        Dim editor As New RegExEditor()
        Dim messages As String = Nothing
        Dim selected As String = Nothing
        Dim listed As New List(Of String)

        ShowWithSteps(Sub() editor.ShowDialog(),
            New List(Of KeyValuePair(Of Type, Action(Of Form))) From {
                New KeyValuePair(Of Type, Action(Of Form))(GetType(RegExEditor),
                    Sub(form)
                        EditorTests.Find(Of Button)(form, "AddNewExpressionButton").PerformClick()
                        Dim list = EditorTests.Find(Of ListBox)(form, "ExpressionsListBox")
                        selected = list.GetItemText(list.SelectedItem)
                        listed.AddRange(list.Items.Cast(Of Object)().Select(Function(item) list.GetItemText(item)))
                        form.Close()
                    End Sub),
                New KeyValuePair(Of Type, Action(Of Form))(GetType(AddNewExpression), AddressOf FillAndSave)}, messages)

        Assert.True(selected = "Digits only", "Selected: " & selected & Environment.NewLine & messages)
        Assert.Contains("Digits only", listed)
    End Sub

End Class
