''' <summary>Saving a task's or connection manager's tagged properties as a "name=value;" connection string.</summary>
Public Class PropertyPersisterTests

    <Fact>
    Public Sub PersistObjectToConnectionString_LeavesThePasswordOut()
        Dim task As New ZENMEFEN.TaskFactory.PGPTask.PGPTask() With {.SourceFile = "in.txt", .Password = "s3cret"}

        Dim connectionString = PropertyPersister.PersistObjectToConnectionString(task)

        Assert.Contains("SourceFile=in.txt;", connectionString)
        Assert.DoesNotContain("s3cret", connectionString)
    End Sub

End Class
