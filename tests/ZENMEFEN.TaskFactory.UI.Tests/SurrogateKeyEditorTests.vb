Imports Microsoft.SqlServer.Dts.Pipeline.Design

''' <summary>
''' The Surrogate Key editor opened as the designer opens it, on a component it is dropped on.
''' </summary>
Public Class SurrogateKeyEditorTests

    ''' <summary>
    ''' Runs Edit and, once the editor shows, the user's part on it; any other form that comes up (a message box) is
    ''' recorded in messages and closed, so that the test never hangs.
    ''' </summary>
    Private Shared Function RunEditor(ByVal editor As IDtsComponentUI, ByVal userPart As Action(Of Form), ByRef messages As String) As Boolean
        Dim package As New Package()
        Dim seen As New List(Of String)
        Dim ticks As Integer = 0
        Dim editorForm As Form = Nothing
        Dim acted As Boolean = False
        Using timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    Dim othersOpen = False
                    For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                        If editorForm Is Nothing AndAlso TypeOf open Is ZENMEFEN.TaskFactory.BaseForm Then
                            editorForm = open
                        ElseIf open IsNot editorForm Then
                            seen.Add(open.Text)
                            othersOpen = othersOpen OrElse open.Visible
                            open.Close()
                        End If
                    Next
                    ' The user's part waits until no box that came up while the editor loads is open.
                    If editorForm IsNot Nothing AndAlso Not acted AndAlso Not othersOpen Then
                        acted = True
                        Dim target = editorForm
                        target.BeginInvoke(New MethodInvoker(Sub() userPart(target)))
                    ElseIf ticks > 30 Then
                        ' A dialog result ends a modal loop even where Close alone does not.
                        For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                            open.DialogResult = DialogResult.Cancel
                            open.Close()
                        Next
                    End If
                End Sub
            timer.Start()
            Dim result = editor.Edit(Nothing, package.Variables, package.Connections)
            timer.Stop()
            messages = String.Join(Environment.NewLine, seen)
            Return result
        End Using
    End Function

    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return DirectCast(form.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub SurrogateKeyEditorKeepsTheMaxValueAndCycleOfAComponentWhoseIncrementHasNoValue()
        Dim pipe As New MainPipeClass()
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.ComponentClassID = GetType(ZENMEFEN.TaskFactory.SurrogateKeyTransform.SurrogateKeyTransform).AssemblyQualifiedName
        component.Instantiate().ProvideComponentProperties()
        component.CustomPropertyCollection("KeyIncrement").Value = Nothing
        component.CustomPropertyCollection("MaxValue").Value = 500
        component.CustomPropertyCollection("CycleValue").Value = True
        Dim editor As New ZENMEFEN.TaskFactory.SurrogateKeyTransform.UI.SurrogateKeyTransformUI()
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = RunEditor(editor,
            Sub(form)
                Find(Of Control)(form, "IncrementTextbox").Text = "1"
                Find(Of Button)(form, "SaveButton").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.Equal(500L, Convert.ToInt64(component.CustomPropertyCollection("MaxValue").Value))
        Assert.Equal(True, Convert.ToBoolean(component.CustomPropertyCollection("CycleValue").Value))
        Assert.Equal("1", Convert.ToString(component.CustomPropertyCollection("KeyIncrement").Value))
    End Sub

End Class
