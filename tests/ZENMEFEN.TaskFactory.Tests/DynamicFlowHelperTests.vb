''' <summary>Finding where a dynamic subflow ends: the output that feeds the Terminator Destination.</summary>
Public Class DynamicFlowHelperTests

    <Fact>
    Public Sub FindEndOutput_ReturnsTheOutputConnectedToTheTerminator()
        Dim pipe As New MainPipeClass()
        Dim split = pipe.ComponentMetaDataCollection.New()
        split.OutputCollection.New().Name = "Case 1"
        Dim secondOutput = split.OutputCollection.New()
        secondOutput.Name = "Case 2"
        Dim terminator = pipe.ComponentMetaDataCollection.New()
        terminator.ComponentClassID = "{8DC69D45-2AD5-40C6-AAEC-25722F92D6FC}"
        Dim typeName = terminator.CustomPropertyCollection.New()
        typeName.Name = "UserComponentTypeName"
        typeName.Value = "ZENMEFEN.TaskFactory.TerminatorDestination.TerminatorDestination"
        pipe.PathCollection.New().AttachPathAndPropagateNotifications(secondOutput, terminator.InputCollection.New())

        Assert.Equal(secondOutput.ID, DynamicFlowHelper.FindEndOutput(pipe).ID)
    End Sub

End Class
