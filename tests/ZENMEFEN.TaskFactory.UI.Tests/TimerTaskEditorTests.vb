''' <summary>The Timer Task's editor, made from the task as the designer makes it and shown modally.</summary>
Public Class TimerTaskEditorTests

    ''' <summary>The designer's services: the package's connections and variables.</summary>
    Private NotInheritable Class Services
        Implements IServiceProvider
        Private ReadOnly _connections As Microsoft.SqlServer.Dts.Runtime.Design.DtsConnectionService
        Public Sub New(ByVal package As Package)
            _connections = New Microsoft.SqlServer.Dts.Runtime.Design.DtsConnectionService(package.Connections)
        End Sub
        Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
            If serviceType Is GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService) Then Return _connections
            If serviceType Is GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService) Then Return New Microsoft.SqlServer.Dts.Runtime.Design.DtsVariableService()
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Shows the editor modally, lets the user's part run on it once it is up, then closes it; returns the texts
    ''' of any other window that came up (closed so that the test never hangs).
    ''' </summary>
    Private Shared Function Run(ByVal editor As Form, ByVal userPart As Action(Of Form)) As String
        Dim seen As New List(Of String)
        Dim ticks As Integer = 0
        Dim acted As Boolean = False
        Using timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    Dim othersOpen = False
                    For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                        If open IsNot editor Then
                            seen.Add(open.Text & ": " & AllText(open))
                            othersOpen = othersOpen OrElse open.Visible
                            open.Close()
                        End If
                    Next
                    If editor.Visible AndAlso Not acted AndAlso Not othersOpen Then
                        acted = True
                        ' Posted, not called: a box that the user's part opens runs its own loop, in which this
                        ' timer still ticks and closes it.
                        editor.BeginInvoke(New MethodInvoker(Sub()
                                                                  userPart(editor)
                                                                  editor.Close()
                                                              End Sub))
                    ElseIf ticks > 50 Then
                        editor.Close()
                    End If
                End Sub
            timer.Start()
            editor.ShowDialog()
            timer.Stop()
        End Using
        Return String.Join(Environment.NewLine, seen)
    End Function

    Private Shared Function AllText(ByVal control As Control) As String
        Return String.Join(" ", control.Controls.Cast(Of Control)().Select(Function(c) c.Text & " " & AllText(c)))
    End Function

    <Fact>
    Public Sub PickingCreateNewVariableCreatesTheVariableInTheTask()
        Dim package As New Package()
        Dim host = DirectCast(package.Executables.Add(GetType(ZENMEFEN.TaskFactory.TimerTask.TimerTask).AssemblyQualifiedName), TaskHost)
        Dim before = host.Variables.Cast(Of Variable)().Count(Function(v) v.Namespace = "User")
        Dim editor As New ZENMEFEN.TaskFactory.TimerTask.UI.TimerTaskUI()
        editor.Initialize(host, New Services(package))

        Dim messages = Run(DirectCast(editor.GetView(), Form),
            Sub(form)
                Dim variables = DirectCast(form.Controls.Find("DateTimeVariableComboBox", True).Single(), DevExpress.XtraEditors.ComboBoxEdit)
                variables.SelectedItem = "<Create New Variable...>"
            End Sub)

        ' Boxes that come up (here the licence manager's error while the editor loads) are only reported.
        Assert.True(before + 1 = host.Variables.Cast(Of Variable)().Count(Function(v) v.Namespace = "User"), messages)
    End Sub

End Class
