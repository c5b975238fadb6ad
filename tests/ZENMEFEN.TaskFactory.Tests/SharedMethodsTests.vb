''' <summary>The shared helpers that the tasks and components use to fill in variables and store settings.</summary>
Public Class SharedMethodsTests

    <Fact>
    Public Sub ReplaceVariablesInMessage_KeepsADollarSignInTheValue()
        Dim package As New Package()
        package.Variables.Add("Price", False, "User", "$0.99")

        Dim message = SharedMethods.ReplaceVariablesInMessage("Total: {{User::Price}}", package.VariableDispenser)

        Assert.Equal("Total: $0.99", message)
    End Sub

    <Fact>
    Public Sub SerializeListObject_StoresASequenceThatIsNotAList()
        Dim names As IEnumerable(Of String) = New String() {"Id", "Name"}

        Dim xml = SharedMethods.SerializeListObject(names)

        Assert.Equal(names, SharedMethods.DeserializeListObject(Of String)(xml))
    End Sub

End Class
