''' <summary>Rows in, rows out through the Data Validation transform, which flags each value against its column's regular expression.</summary>
Public Class DataValidationTransformTests

    <Fact>
    Public Sub AddsAnIsValidColumnForEachColumnWithAPattern()
        Dim h As New PipelineHarness(GetType(DataValidationTransform.DataValidation), "Name", "Email")
        h.Component.InputCollection(0).InputColumnCollection("Email").CustomPropertyCollection("RegEx").Value = "^[^@\s]+@[^@\s]+\.\w+$"
        ' The editor rebuilds the output columns once the patterns are set.
        h.Wrapper.ReinitializeMetaData()
        Dim isValid = h.Component.OutputCollection(0).OutputColumnCollection("Email_IsValid")
        Dim at = h.Pipe.BufferManager.FindColumnByLineageID(h.Component.InputCollection(0).Buffer, isValid.LineageID)

        Dim rows = h.Run(New Object() {"Ann", "ann@example.org"}, New Object() {"Bob", "bob at example"}, New Object() {"Cid", Nothing})

        Assert.Equal({True, False, False}, Enumerable.Range(0, 3).Select(Function(r) CBool(rows.GetValue(r, at))).ToArray())
        Assert.Equal(h.OutputID(0), rows.GetRowOutput(1))
    End Sub
End Class
