''' <summary>Rows in, rows out through the Surrogate Key transform.</summary>
Public Class SurrogateKeyTransformTests

    <Fact>
    Public Sub NumbersRowsFromTheSeedByTheIncrement()
        Dim h As New PipelineHarness(GetType(SurrogateKeyTransform.SurrogateKeyTransform), "Name")
        h.Component.CustomPropertyCollection("KeySeed").Value = "100"
        h.Component.CustomPropertyCollection("KeyIncrement").Value = "5"
        Dim keyColumn = h.Pipe.BufferManager.FindColumnByLineageID(h.Component.InputCollection(0).Buffer,
                                                                   h.Component.OutputCollection(0).OutputColumnCollection("SK_COLUMN").LineageID)

        Dim rows = h.Run(New Object() {"a"}, New Object() {"b"}, New Object() {"c"})

        Assert.Equal({100, 105, 110}, Enumerable.Range(0, 3).Select(Function(r) Convert.ToInt32(rows.GetValue(r, keyColumn))).ToArray())
        Assert.Equal(h.OutputID(0), rows.GetRowOutput(2))
    End Sub

    <Fact>
    Public Sub StampsAKeyEqualToTheMaxValueBeforeCycling()
        Dim h As New PipelineHarness(GetType(SurrogateKeyTransform.SurrogateKeyTransform), "Name")
        h.Component.CustomPropertyCollection("KeySeed").Value = "10"
        h.Component.CustomPropertyCollection("KeyIncrement").Value = "1"
        h.Component.CustomPropertyCollection("MaxValue").Value = 10
        h.Component.CustomPropertyCollection("CycleValue").Value = True
        h.Component.CustomPropertyCollection("CycleStartValue").Value = 1
        Dim keyColumn = h.Pipe.BufferManager.FindColumnByLineageID(h.Component.InputCollection(0).Buffer,
                                                                   h.Component.OutputCollection(0).OutputColumnCollection("SK_COLUMN").LineageID)

        Dim rows = h.Run(New Object() {"a"})

        Assert.Equal(10, Convert.ToInt32(rows.GetValue(0, keyColumn)))
    End Sub
End Class
