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

    <Fact>
    Public Sub ExecuteQueryWithParamsDB_ClosesTheReaderAfterReadingAColumn()
        Using conn As New System.Data.SQLite.SQLiteConnection("Data Source=:memory:")
            conn.Open()
            Using cmd = conn.CreateCommand()
                cmd.CommandText = "create table t (a integer); insert into t values (7);"
                cmd.ExecuteNonQuery()
            End Using

            Assert.Equal(7L, SharedMethods.ExecuteQueryWithParamsDB(conn, False, "select a from t", 0, "a", Nothing))

            ' The next command on the connection needs the table that the reader read.
            Using cmd = conn.CreateCommand()
                cmd.CommandText = "drop table t"
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Class
