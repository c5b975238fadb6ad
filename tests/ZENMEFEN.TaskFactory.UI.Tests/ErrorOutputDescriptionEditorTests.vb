Imports Microsoft.SqlServer.Dts.Pipeline.Design

''' <summary>
''' The Error Output Description editor opened as the designer opens it, on a component whose input is attached to an
''' upstream error output in a data flow.
''' </summary>
Public Class ErrorOutputDescriptionEditorTests

    ''' <summary>The designer's data flow service, which the editor asks for in Initialize.</summary>
    Private NotInheritable Class Services
        Implements IServiceProvider, Microsoft.SqlServer.Dts.Design.IDtsPipelineEnvironmentService
        Private ReadOnly _dataFlow As TaskHost
        Public Sub New(ByVal dataFlow As TaskHost)
            _dataFlow = dataFlow
        End Sub
        Public ReadOnly Property PipelineTaskHost As TaskHost Implements Microsoft.SqlServer.Dts.Design.IDtsPipelineEnvironmentService.PipelineTaskHost
            Get
                Return _dataFlow
            End Get
        End Property
        Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
            If serviceType Is GetType(Microsoft.SqlServer.Dts.Design.IDtsPipelineEnvironmentService) Then Return Me
            Return Nothing
        End Function
    End Class

    ''' <summary>A data flow in which an upstream output with an "Amount" column feeds the component.</summary>
    Private Shared Function AddComponent(ByRef dataFlow As TaskHost) As IDTSComponentMetaData100
        Dim package As New Package()
        dataFlow = DirectCast(package.Executables.Add("STOCK:PipelineTask"), TaskHost)
        Dim pipe = DirectCast(dataFlow.InnerObject, MainPipe)
        Dim upstream = pipe.ComponentMetaDataCollection.New()
        upstream.Name = "Source"
        Dim upstreamOutput = upstream.OutputCollection.New()
        Dim amount = upstreamOutput.OutputColumnCollection.New()
        amount.Name = "Amount"
        amount.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4, 0, 0, 0, 0)
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.ComponentClassID = GetType(ZENMEFEN.TaskFactory.ErrorOutputDescription.ErrorOutputDescription).AssemblyQualifiedName
        component.Instantiate().ProvideComponentProperties()
        pipe.PathCollection.New().AttachPathAndPropagateNotifications(upstreamOutput, component.InputCollection(0))
        Return component
    End Function

    ''' <summary>
    ''' Runs Edit and, once the editor shows, the user's part on it; any other form that comes up (a message box) is
    ''' recorded in messages and closed, so that the test never hangs.
    ''' </summary>
    Private Shared Function RunEditor(ByVal component As IDTSComponentMetaData100, ByVal dataFlow As TaskHost, ByVal userPart As Action(Of Form), ByRef messages As String) As Boolean
        Dim editor As New ZENMEFEN.TaskFactory.ErrorOutputDescription.UI.ErrorOutputDescriptionUI()
        editor.Initialize(component, New Services(dataFlow))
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

    Private Shared Function OutputColumnNames(ByVal component As IDTSComponentMetaData100) As List(Of String)
        Return component.OutputCollection(0).OutputColumnCollection.Cast(Of IDTSOutputColumn100)().Select(Function(c) c.Name).ToList()
    End Function

    <Fact>
    Public Sub CancellingTheEditorReportsNoChange()
        Dim dataFlow As TaskHost = Nothing
        Dim component = AddComponent(dataFlow)
        Dim messages As String = Nothing

        Dim edited = RunEditor(component, dataFlow,
            Sub(form) Find(Of Button)(form, "btnCancel").PerformClick(), messages)

        Assert.False(edited, messages)
    End Sub

    <Fact>
    Public Sub CheckingAColumnLinksItsNewOutputColumnToTheInputColumn()
        Dim dataFlow As TaskHost = Nothing
        Dim component = AddComponent(dataFlow)
        Dim messages As String = Nothing

        Dim saved = RunEditor(component, dataFlow,
            Sub(form)
                Find(Of DataGridView)(form, "dataInputOutput").Rows(0).Cells(0).Value = True
                Find(Of Button)(form, "btnOK").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Dim output = component.OutputCollection(0).OutputColumnCollection.Cast(Of IDTSOutputColumn100)().Single(Function(c) c.Name = "Amount")
        ' The runtime finds the output column of each input column through this property.
        Dim link = component.InputCollection(0).InputColumnCollection.Cast(Of IDTSInputColumn100)().Single(Function(c) c.Name = "Amount").CustomPropertyCollection("Output Lineage ID")
        Assert.Equal("#" & output.LineageID, Convert.ToString(link.Value))
    End Sub

    <Fact>
    Public Sub UncheckingAColumnWhoseAliasWasEditedRemovesItsOutputColumn()
        Dim dataFlow As TaskHost = Nothing
        Dim component = AddComponent(dataFlow)
        Dim messages As String = Nothing
        ' The column is first taken into the output under its own name.
        Dim saved = RunEditor(component, dataFlow,
            Sub(form)
                Find(Of DataGridView)(form, "dataInputOutput").Rows(0).Cells(0).Value = True
                Find(Of Button)(form, "btnOK").PerformClick()
            End Sub, messages)
        Assert.True(saved, messages)
        Assert.Contains("Amount", OutputColumnNames(component))

        ' Then its alias is changed and the column is left out again, in one session.
        saved = RunEditor(component, dataFlow,
            Sub(form)
                Dim row = Find(Of DataGridView)(form, "dataInputOutput").Rows(0)
                row.Cells(2).Value = "Amount Paid"
                row.Cells(0).Value = False
                Find(Of Button)(form, "btnOK").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.DoesNotContain("Amount", OutputColumnNames(component))
        Assert.DoesNotContain("Amount Paid", OutputColumnNames(component))
    End Sub

End Class
