''' <summary>Error rows in, described rows out through the Error Output Description transform (an asynchronous output).</summary>
Public Class ErrorOutputDescriptionTests

    <Fact>
    Public Sub AddsTheErrorCodeColumnNameAndFailingComponent()
        ' The editor clears "Show warning"; the designer's validation then builds the component's column cache,
        ' which attaching the error path fills (this component has no licence check).
        Dim h As New PipelineHarness(GetType(ErrorOutputDescription.ErrorOutputDescription),
                                     Sub(c)
                                         c.Component.CustomPropertyCollection("Show warning").Value = False
                                         c.Wrapper.Validate()
                                     End Sub, "Name", "ErrorCode", "ErrorColumn")
        Dim nameLineage = h.Component.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection("Name").LineageID
        ' What the editor stores: the columns an error can point at, "#lineage:name:type:length;".
        h.Component.CustomPropertyCollection("Input Lineage ID").Value = "#" & nameLineage & ":Name:DT_WSTR:100;"

        h.Run(New Object() {"Ann", -1071607694, nameLineage}, New Object() {"Bob", -1071607676, 0})

        Dim rows = h.AsyncBuffers(0)
        Dim output = h.Component.OutputCollection(0)
        Dim at = Function(column As String) h.Pipe.BufferManager.FindColumnByLineageID(output.Buffer, output.OutputColumnCollection(column).LineageID)
        Assert.Equal(2, rows.RowCount)
        Assert.Equal(-1071607694, Convert.ToInt32(rows.GetValue(0, at("EOD_ErrorCode"))))
        Assert.Equal("Name", rows.GetValue(0, at("EOD_ColumnName")))
        Assert.Equal("Source", rows.GetValue(0, at("EOD_ComponentName")))
        Assert.False(String.IsNullOrEmpty(CStr(rows.GetValue(0, at("EOD_ErrorDescription")))))
        Assert.Equal("[NonColumnSpecificError]", rows.GetValue(1, at("EOD_ColumnName")))
    End Sub
End Class
