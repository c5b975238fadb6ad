''' <summary>The Timer Task's editor, made from the task as the designer makes it and shown modally.</summary>
Public Class TimerTaskEditorTests

    <Fact>
    Public Sub PickingCreateNewVariableCreatesTheVariableInTheTask()
        Dim package As New Package()
        Dim host = DirectCast(package.Executables.Add(GetType(ZENMEFEN.TaskFactory.TimerTask.TimerTask).AssemblyQualifiedName), TaskHost)
        Dim before = host.Variables.Cast(Of Variable)().Count(Function(v) v.Namespace = "User")
        Dim editor As New ZENMEFEN.TaskFactory.TimerTask.UI.TimerTaskUI()
        editor.Initialize(host, New EditorTests.Services(package))
        Dim messages As String = Nothing

        EditorTests.RunForm(DirectCast(editor.GetView(), Form),
            Sub(form)
                Dim variables = DirectCast(form.Controls.Find("DateTimeVariableComboBox", True).Single(), DevExpress.XtraEditors.ComboBoxEdit)
                variables.SelectedItem = "<Create New Variable...>"
                form.Close()
            End Sub, messages)

        ' Boxes that come up (here the licence manager's error while the editor loads) are only reported.
        Assert.True(before + 1 = host.Variables.Cast(Of Variable)().Count(Function(v) v.Namespace = "User"), messages)
    End Sub

End Class
