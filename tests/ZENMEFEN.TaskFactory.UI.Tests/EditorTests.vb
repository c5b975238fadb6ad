Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Design

''' <summary>
''' Does the designer's part for one pipeline component: creates it in a data flow, makes its editor from the
''' UITypeName the component names, opens it, changes one field, saves, and reads what the component now holds.
''' </summary>
Public Class EditorTests

    ''' <summary>Creates the component in a data flow, as the designer does when it is dropped on the surface.</summary>
    Private Shared Function AddComponent(ByVal componentType As Type) As IDTSComponentMetaData100
        Dim pipe As New MainPipeClass()
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.ComponentClassID = componentType.AssemblyQualifiedName
        component.Instantiate().ProvideComponentProperties()
        Return component
    End Function

    ''' <summary>The editor class the component's DtsPipelineComponent attribute names, made in the UI assembly.</summary>
    Private Shared Function EditorFor(ByVal componentType As Type) As IDtsComponentUI
        Dim attribute = DirectCast(componentType.GetCustomAttributes(GetType(DtsPipelineComponentAttribute), False).Single(), DtsPipelineComponentAttribute)
        Dim parts = attribute.UITypeName.Split(","c)
        Assert.Equal("ZENMEFEN.TaskFactory140.UI", parts(1).Trim())
        Dim uiAssembly = GetType(ZENMEFEN.TaskFactory.BaseForm).Assembly
        Return DirectCast(Activator.CreateInstance(uiAssembly.GetType(parts(0).Trim(), True)), IDtsComponentUI)
    End Function

    ''' <summary>
    ''' Opens the editor modally and, once it shows, lets the user's part run on it; returns what Edit returns and
    ''' the texts of any message box that came up (closed so that the test never hangs).
    ''' </summary>
    Private Shared Function RunEditor(ByVal editor As IDtsComponentUI, ByVal userPart As Action(Of Form), ByRef messages As String) As Boolean
        Dim package As New Package()
        Dim seen As New List(Of String)
        Dim ticks As Integer = 0
        Dim acted As Boolean = False
        Dim editorForm As Form = Nothing
        Using timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                        If editorForm Is Nothing AndAlso TypeOf open Is ZENMEFEN.TaskFactory.BaseForm Then
                            editorForm = open
                        ElseIf open IsNot editorForm Then
                            seen.Add(open.Text & ": " & AllText(open))
                            open.Close()
                        End If
                    Next
                    If editorForm IsNot Nothing AndAlso Not acted Then
                        acted = True
                        ' Posted, not called: a message box the user's part opens then runs its own loop, in which
                        ' this timer still ticks and closes it.
                        Dim target = editorForm
                        target.BeginInvoke(New MethodInvoker(Sub() userPart(target)))
                    ElseIf ticks > 30 Then
                        For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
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

    Private Shared Function AllText(ByVal control As Control) As String
        Return String.Join(" ", control.Controls.Cast(Of Control)().Select(Function(c) c.Text & " " & AllText(c)))
    End Function

    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return DirectCast(form.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub SurrogateKeyEditorSavesTheKeyColumnNameIntoTheComponent()
        Dim componentType = GetType(ZENMEFEN.TaskFactory.SurrogateKeyTransform.SurrogateKeyTransform)
        Dim component = AddComponent(componentType)
        Dim editor = EditorFor(componentType)
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = RunEditor(editor,
            Sub(form)
                Find(Of Control)(form, "OutputColumnName").Text = "CustomerKey"
                Find(Of Button)(form, "SaveButton").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.Equal("CustomerKey", component.CustomPropertyCollection("KeyColumnName").Value)
        Assert.Equal("CustomerKey", component.OutputCollection(0).OutputColumnCollection(0).Name)
    End Sub

    <Fact>
    Public Sub SurrogateKeyEditorRefusesABlankKeyColumnNameAndSavesNothing()
        Dim componentType = GetType(ZENMEFEN.TaskFactory.SurrogateKeyTransform.SurrogateKeyTransform)
        Dim component = AddComponent(componentType)
        Dim before = component.CustomPropertyCollection("KeyColumnName").Value
        Dim editor = EditorFor(componentType)
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = RunEditor(editor,
            Sub(form)
                Find(Of Control)(form, "OutputColumnName").Text = " "
                Find(Of Button)(form, "SaveButton").PerformClick()
            End Sub, messages)

        Assert.False(saved)
        ' The validation message comes up in an "Information" box (its text is drawn, not held in a control).
        Assert.Contains("Information:", messages)
        Assert.Equal(before, component.CustomPropertyCollection("KeyColumnName").Value)
    End Sub

End Class
