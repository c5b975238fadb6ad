Imports Microsoft.SqlServer.Dts.Pipeline.Design

''' <summary>
''' The Error Output Description editor opened as the designer opens it, on a component whose input is attached to an
''' upstream error output in a data flow.
''' </summary>
Public Class ErrorOutputDescriptionEditorTests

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
        Dim component = EditorTests.AddComponent(GetType(ZENMEFEN.TaskFactory.ErrorOutputDescription.ErrorOutputDescription), pipe)
        pipe.PathCollection.New().AttachPathAndPropagateNotifications(upstreamOutput, component.InputCollection(0))
        Return component
    End Function

    ''' <summary>Makes the editor with the designer's data flow service and runs it as EditorTests.RunEditor does.</summary>
    Private Shared Function RunEditor(ByVal component As IDTSComponentMetaData100, ByVal dataFlow As TaskHost, ByVal userPart As Action(Of Form), ByRef messages As String) As Boolean
        Dim editor As New ZENMEFEN.TaskFactory.ErrorOutputDescription.UI.ErrorOutputDescriptionUI()
        editor.Initialize(component, New EditorTests.Services(DirectCast(dataFlow.Parent, Package), dataFlow))
        Return EditorTests.RunEditor(editor, userPart, messages)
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
            Sub(form) EditorTests.Find(Of Button)(form, "btnCancel").PerformClick(), messages)

        Assert.False(edited, messages)
    End Sub

    <Fact>
    Public Sub CheckingAColumnLinksItsNewOutputColumnToTheInputColumn()
        Dim dataFlow As TaskHost = Nothing
        Dim component = AddComponent(dataFlow)
        Dim messages As String = Nothing

        Dim saved = RunEditor(component, dataFlow,
            Sub(form)
                EditorTests.Find(Of DataGridView)(form, "dataInputOutput").Rows(0).Cells(0).Value = True
                EditorTests.Find(Of Button)(form, "btnOK").PerformClick()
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
                EditorTests.Find(Of DataGridView)(form, "dataInputOutput").Rows(0).Cells(0).Value = True
                EditorTests.Find(Of Button)(form, "btnOK").PerformClick()
            End Sub, messages)
        Assert.True(saved, messages)
        Assert.Contains("Amount", OutputColumnNames(component))

        ' Then its alias is changed and the column is left out again, in one session.
        saved = RunEditor(component, dataFlow,
            Sub(form)
                Dim row = EditorTests.Find(Of DataGridView)(form, "dataInputOutput").Rows(0)
                row.Cells(2).Value = "Amount Paid"
                row.Cells(0).Value = False
                EditorTests.Find(Of Button)(form, "btnOK").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.DoesNotContain("Amount", OutputColumnNames(component))
        Assert.DoesNotContain("Amount Paid", OutputColumnNames(component))
    End Sub

End Class
