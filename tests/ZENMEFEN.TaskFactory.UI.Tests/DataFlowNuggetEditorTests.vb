''' <summary>
''' The Data Flow Nugget editor opened as the designer opens it, on a component that names a nugget package saved as
''' a .dtsx file.
''' </summary>
Public Class DataFlowNuggetEditorTests

    ''' <summary>Adds a component that the managed component host runs, naming its class as the designer does.</summary>
    Private Shared Function AddHostedComponent(ByVal pipe As MainPipe, ByVal name As String, ByVal typeName As String) As IDTSComponentMetaData100
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.Name = name
        component.ComponentClassID = "{2E42D45B-F83C-400F-8D77-61DDE6A7DF29}"
        Dim userType = component.CustomPropertyCollection.New()
        userType.Name = "UserComponentTypeName"
        userType.Value = typeName & ", ZENMEFEN.TaskFactory140, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
        Return component
    End Function

    <Fact>
    Public Sub TheEditorRestoresTheSavedDataFlowOfAPackageThatAlsoHoldsASequenceContainer()
        ' The nugget package: a sequence container beside the data flow that runs from a Placeholder Source to a
        ' Terminator Destination.
        Dim nugget As New Package()
        DirectCast(nugget.Executables.Add("STOCK:SEQUENCE"), DtsContainer).Name = "Prepare"
        Dim dataFlow = DirectCast(nugget.Executables.Add("STOCK:PipelineTask"), TaskHost)
        dataFlow.Name = "Load Rows"
        Dim flow = DirectCast(dataFlow.InnerObject, MainPipe)
        Dim source = AddHostedComponent(flow, "Placeholder Source", "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource")
        Dim sourceOutput = source.OutputCollection.New()
        Dim id = sourceOutput.OutputColumnCollection.New()
        id.Name = "Id"
        id.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4, 0, 0, 0, 0)
        Dim terminator = AddHostedComponent(flow, "Terminator Destination", "ZENMEFEN.TaskFactory.TerminatorDestination.TerminatorDestination")
        Dim terminatorInput = terminator.InputCollection.New()
        flow.PathCollection.New().AttachPathAndPropagateNotifications(sourceOutput, terminatorInput)
        terminatorInput.InputColumnCollection.New().LineageID = id.LineageID
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "nugget-" & Guid.NewGuid().ToString("N") & ".dtsx")
        Dim app As New Microsoft.SqlServer.Dts.Runtime.Application()
        app.SaveToXml(path, nugget, Nothing)
        Try
            ' The Data Flow Nugget component as saved with that package and its data flow chosen.
            Dim component = EditorTests.AddComponent(GetType(ZENMEFEN.TaskFactory.DynamicData.DataFlowNugget))
            component.CustomPropertyCollection("DataFlowNuggetPackage").Value = path
            component.CustomPropertyCollection("DataFlowTaskID").Value = dataFlow.ID
            Dim editor As New ZENMEFEN.TaskFactory.DynamicData.UI.DynamicDataUI()
            editor.Initialize(component, Nothing)
            Dim messages As String = Nothing
            Dim offered As New List(Of String)
            Dim chosen As Object = Nothing

            EditorTests.RunEditor(editor,
                Sub(form)
                    Dim tasks = EditorTests.Find(Of DevExpress.XtraEditors.LookUpEdit)(form, "ChooseDataFlowTaskLookupEdit")
                    If tasks.Properties.DataSource IsNot Nothing Then offered.AddRange(DirectCast(tasks.Properties.DataSource, IEnumerable(Of ZENMEFEN.TaskFactory.ListItem)).Select(Function(item) item.Text))
                    chosen = tasks.EditValue
                    form.Close()
                End Sub, messages)

            Assert.True(offered.Contains("Load Rows"), messages)
            Assert.DoesNotContain("Prepare", offered)
            Assert.Equal(dataFlow.ID, Convert.ToString(chosen))
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a data flow that runs from a Placeholder Source through a component with an asynchronous output, whose
    ''' one column the Terminator Destination takes.
    ''' </summary>
    Private Shared Function AddNuggetDataFlow(ByVal nugget As Package, ByVal name As String, ByVal columnName As String) As TaskHost
        Dim dataFlow = DirectCast(nugget.Executables.Add("STOCK:PipelineTask"), TaskHost)
        dataFlow.Name = name
        Dim flow = DirectCast(dataFlow.InnerObject, MainPipe)
        Dim sourceOutput = AddHostedComponent(flow, "Placeholder Source", "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource").OutputCollection.New()
        Dim aggregate = flow.ComponentMetaDataCollection.New()
        aggregate.Name = "Aggregate"
        flow.PathCollection.New().AttachPathAndPropagateNotifications(sourceOutput, aggregate.InputCollection.New())
        Dim aggregateOutput = aggregate.OutputCollection.New()
        Dim column = aggregateOutput.OutputColumnCollection.New()
        column.Name = columnName
        column.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4, 0, 0, 0, 0)
        Dim terminatorInput = AddHostedComponent(flow, "Terminator Destination", "ZENMEFEN.TaskFactory.TerminatorDestination.TerminatorDestination").InputCollection.New()
        flow.PathCollection.New().AttachPathAndPropagateNotifications(aggregateOutput, terminatorInput)
        Dim taken = terminatorInput.InputColumnCollection.New()
        taken.LineageID = column.LineageID
        taken.Name = columnName
        Return dataFlow
    End Function

    <Fact>
    Public Sub ChoosingAnotherDataFlowSavesTheOutputColumnsOfItsTerminator()
        Dim nugget As New Package()
        Dim first = AddNuggetDataFlow(nugget, "Load Totals", "Total")
        Dim second = AddNuggetDataFlow(nugget, "Load Codes", "Code")
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "nugget-" & Guid.NewGuid().ToString("N") & ".dtsx")
        Dim app As New Microsoft.SqlServer.Dts.Runtime.Application()
        app.SaveToXml(path, nugget, Nothing)
        Try
            Dim component = EditorTests.AddComponent(GetType(ZENMEFEN.TaskFactory.DynamicData.DataFlowNugget))
            component.CustomPropertyCollection("DataFlowNuggetPackage").Value = path
            component.CustomPropertyCollection("DataFlowTaskID").Value = first.ID
            Dim editor As New ZENMEFEN.TaskFactory.DynamicData.UI.DynamicDataUI()
            editor.Initialize(component, Nothing)
            Dim messages As String = Nothing

            Dim saved = EditorTests.RunEditor(editor,
                Sub(form)
                    EditorTests.Find(Of DevExpress.XtraEditors.LookUpEdit)(form, "ChooseDataFlowTaskLookupEdit").EditValue = second.ID
                    EditorTests.Find(Of Button)(form, "OKButton").PerformClick()
                End Sub, messages)

            Assert.True(saved, messages)
            Assert.Equal({"Code"}, component.OutputCollection(0).OutputColumnCollection.Cast(Of IDTSOutputColumn100)().Select(Function(c) c.Name).ToArray())
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

End Class
