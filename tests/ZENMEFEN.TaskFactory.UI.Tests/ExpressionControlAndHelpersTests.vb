Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Design

''' <summary>
''' The expression control and editor and the shared UI helpers they and the other editors rest on: the column
''' browser, the output columns editor and the typed value editor.
''' </summary>
Public Class ExpressionControlAndHelpersTests

    Shared Sub New()
        ' The expression control compiles its expressions on OK; Mono's VB code provider runs "vbnc", which stubs/vbnc
        ' hands on to the SDK's compiler.
        Dim shim = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "stubs", "vbnc"))
        Environment.SetEnvironmentVariable("PATH", shim & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    <Fact>
    Public Sub ColumnBrowserShowsTheUsedColumnsAfterALoadWithNoColumnList()
        Dim package As New Package()
        Using browser As New ZENMEFEN.TaskFactory.ColumnBrowser()
            browser.LoadUI(Nothing, package.Variables, package.Connections)

            browser.RefreshTreeForUsedCols(New List(Of ZENMEFEN.ExpressionEngine.ExpressionFieldInfo) From {
                New ZENMEFEN.ExpressionEngine.ExpressionFieldInfo() With {.Name = "Amount", .IsUsed = True}})

            Assert.Equal("Amount", browser.GetColumnRootNode().Nodes.Cast(Of TreeNode)().Single().Text)
        End Using
    End Sub

    <Fact>
    Public Sub ColumnsEditorRefusesABinaryColumnLongerThan8000Bytes()
        Using editor As New ZENMEFEN.TaskFactory.ColumnsEditor()
            editor.SetColumns(New List(Of ZENMEFEN.TaskFactory.OutputColumnForPlaceholder) From {
                New ZENMEFEN.TaskFactory.OutputColumnForPlaceholder() With {.Name = "Photo", .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_BYTES, .Length = 9000}})

            Assert.Contains("Photo has an invalid length", editor.ValidateColumns())
        End Using
    End Sub

    <Fact>
    Public Sub ValueEditGivesNoDateForAnEmptyDateText()
        Assert.Null(ZENMEFEN.TaskFactory.ValueEdit.GetTypedValue("", "System.DateTime"))
    End Sub

    Private Shared Function AllText(ByVal control As Control) As String
        Return String.Join(" ", control.Controls.Cast(Of Control)().Select(Function(c) c.Text & " " & AllText(c)))
    End Function

    ''' <summary>
    ''' Opens the Advanced Derived Column editor on the component as the designer does, lets userPart act on the open
    ''' form, and returns what Edit returns with the texts of any other form that came up (closed so that the test
    ''' never hangs).
    ''' </summary>
    Private Shared Function EditDerivedColumn(ByVal component As IDTSComponentMetaData100, ByVal userPart As Action(Of Form), ByRef messages As String) As Boolean
        Dim editor As IDtsComponentUI = New ZENMEFEN.TaskFactory.AdvancedDerivedColumnTransform.UI.AdvancedDerivedColumnUI()
        editor.Initialize(component, Nothing)
        Dim package As New Package()
        Dim seen As New List(Of String)
        Dim editorForm As Form = Nothing
        Dim acted As Boolean = False
        Dim ticks As Integer = 0
        Using timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    Dim othersOpen = False
                    For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                        If editorForm Is Nothing AndAlso TypeOf open Is ZENMEFEN.TaskFactory.BaseForm Then
                            editorForm = open
                        ElseIf open IsNot editorForm Then
                            seen.Add(open.Text & ": " & AllText(open))
                            othersOpen = othersOpen OrElse open.Visible
                            open.Close()
                        End If
                    Next
                    If editorForm IsNot Nothing AndAlso Not acted AndAlso Not othersOpen Then
                        acted = True
                        Dim target = editorForm
                        target.BeginInvoke(New MethodInvoker(Sub() userPart(target)))
                    ElseIf ticks > 30 Then
                        For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                            open.Close()
                        Next
                    End If
                End Sub
            timer.Start()
            Dim saved = editor.Edit(Nothing, package.Variables, package.Connections)
            timer.Stop()
            messages = String.Join(Environment.NewLine, seen)
            Return saved
        End Using
    End Function

    <Fact>
    Public Sub DerivedColumnEditorKeepsAStoredWarningLimitOfZero()
        Dim pipe As New MainPipeClass()
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.ComponentClassID = GetType(ZENMEFEN.TaskFactory.AdvancedDerivedColumnTransform.AdvancedDerivedColumnTransform).AssemblyQualifiedName
        component.Instantiate().ProvideComponentProperties()
        Dim label = component.OutputCollection(0).OutputColumnCollection.New()
        label.Name = "Label"
        label.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 50, 0, 0, 0)
        For Each setting In {({"Expression", "'A'"}), ({"FriendlyExpression", "'A'"}), ({"LastError", ""})}
            Dim expression = label.CustomPropertyCollection.New()
            expression.Name = setting(0)
            expression.Value = setting(1)
        Next
        ' 0 stands for "show all warnings", as the runtime reads it.
        Dim maxWarnings = component.CustomPropertyCollection.New()
        maxWarnings.Name = "MaxWarnings"
        maxWarnings.Value = 0
        Dim messages As String = Nothing

        Dim saved = EditDerivedColumn(component,
            Sub(form) DirectCast(form.Controls.Find("OKButton", True).Single(), DevExpress.XtraEditors.SimpleButton).PerformClick(),
            messages)

        Assert.True(saved, messages)
        Assert.Equal(0D, Convert.ToDecimal(component.CustomPropertyCollection("MaxWarnings").Value))
    End Sub

End Class
