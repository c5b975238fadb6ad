''' <summary>Rows in, dump file out through the Terminator destination.</summary>
Public Class TerminatorDestinationTests

    <Fact>
    Public Sub DataDump_WritesOnlyTheSelectedColumns()
        Dim h As New PipelineHarness(GetType(TerminatorDestination.TerminatorDestination), "Name", "City")
        h.UseColumn("City")
        Dim path = IO.Path.GetTempFileName()
        h.Component.CustomPropertyCollection("EnableDataDump").Value = True
        h.Component.CustomPropertyCollection("DumpFilePath").Value = path

        Try
            h.Run(New Object() {"Ann", "Oslo"})

            Assert.Equal("City" & vbCrLf & "Oslo" & vbCrLf, File.ReadAllText(path))
        Finally
            File.Delete(path)
        End Try
    End Sub
End Class
