''' <summary>Dynamic subflows: finding where one ends (the output that feeds the Terminator Destination), and copying the clone's variables into the main package.</summary>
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

    <Fact>
    Public Sub CopyingCloneVariables_ThrowsWhenBothPassesFail()
        Dim package As New Package()
        Dim task = DirectCast(package.Executables.Add("SSIS.Pipeline"), TaskHost)
        Dim clone As New Package()
        Dim cloneTask = DirectCast(clone.Executables.Add("SSIS.Pipeline"), TaskHost)
        cloneTask.Variables.Add("Rows", False, "User", 0)
        Dim builderType = GetType(DynamicFlowHelper).Assembly.GetType("ZENMEFEN.TaskFactory.DynamicFlowProtoPackageBuilder")
        Dim builder = Activator.CreateInstance(builderType, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {package, task}, Nothing)
        ' The clone's variable maps to a root variable that the main package lacks.
        Dim context = Activator.CreateInstance(builderType.GetNestedType("ProtoPackageContext"), {Nothing, clone, cloneTask, Nothing, Nothing, Nothing, Nothing, Nothing, New Dictionary(Of String, String) From {{"User::Rows", "User::Count"}}, Nothing, Nothing, Nothing})

        Dim thrown = Assert.Throws(Of Reflection.TargetInvocationException)(Sub() builderType.GetMethod("AssignReEngineeredPackageVariables", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(builder, {context}))
        Assert.IsType(Of DtsRuntimeException)(thrown.InnerException)
    End Sub

End Class
