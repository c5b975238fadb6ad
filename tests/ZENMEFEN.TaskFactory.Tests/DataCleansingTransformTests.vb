Imports ZENMEFEN.TaskFactory.Enums

''' <summary>Rows in, rows out through the data cleansing transforms (Null Handler, Trim Plus, Case, RegEx Replace, Replace Unwanted Characters, Data Cleansing).</summary>
Public Class DataCleansingTransformTests

    <Fact>
    Public Sub NullHandler_ReplacesNullsWithTheGivenValue()
        Dim h As New PipelineHarness(GetType(NullHandlerTransform.NullHandlerTransform), "Name", "City")
        h.SetAction("City", DataCleansingActionEnum.ConvertNULLToUserDefinedValue, "unknown")

        Dim rows = h.Run(New Object() {"Ann", Nothing}, New Object() {"Bob", "Oslo"})

        Assert.Equal("unknown", rows.GetValue(0, 1))
        Assert.Equal("Oslo", rows.GetValue(1, 1))
        Assert.Equal(h.OutputID(0), rows.GetRowOutput(0))
    End Sub

    <Fact>
    Public Sub TrimPlus_TrimsWhitespaceAndTheGivenCharacter()
        Dim h As New PipelineHarness(GetType(TrimPlusTransform.TrimPlusTransform), "A", "B")
        h.SetAction("A", DataCleansingActionEnum.TrimEx)
        h.SetAction("B", DataCleansingActionEnum.TrimCharacters, "*")

        Dim rows = h.Run(New Object() {"  padded" & vbTab, "**starred*"})

        Assert.Equal("padded", rows.GetValue(0, 0))
        Assert.Equal("starred", rows.GetValue(0, 1))
    End Sub

    <Fact>
    Public Sub TrimPlus_RedirectsAFailingRowToTheErrorOutput()
        ' Trimming with a column-bound character needs exactly one character in that column.
        Dim h As New PipelineHarness(GetType(TrimPlusTransform.TrimPlusTransform), "A", "TrimChar")
        h.UseColumn("TrimChar")
        Dim lineage = h.Component.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection("TrimChar").LineageID
        h.SetAction("A", DataCleansingActionEnum.TrimCharacters)
        h.Component.InputCollection(0).InputColumnCollection("A").CustomPropertyCollection("ActionParameters").Value =
            "<ParameterList><Parameter><Name>P1</Name><BindingType>Column</BindingType><Value>" & lineage & "</Value></Parameter></ParameterList>"
        h.Component.InputCollection(0).ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow

        Dim rows = h.Run(New Object() {"xax", "x"}, New Object() {"yby", "too long"})

        Assert.Equal("a", rows.GetValue(0, 0))
        Assert.Equal(h.OutputID(0), rows.GetRowOutput(0))
        Assert.Equal(h.OutputID(1), rows.GetRowOutput(1))
    End Sub

    <Fact>
    Public Sub Case_SimpleProperCase()
        Dim h As New PipelineHarness(GetType(CaseAndStandardizationTransform.CaseAndStandardizationTransform), "Name")
        h.SetAction("Name", DataCleansingActionEnum.ProperCase, "SimpleProperCase", "False", "False", "False", "False", "False", "False")

        Dim rows = h.Run(New Object() {"jOHN o'SMITH"})

        Assert.Equal("John O'smith", rows.GetValue(0, 0))
    End Sub

    <Fact>
    Public Sub RegExReplace_ReplacesMatches()
        Dim h As New PipelineHarness(GetType(RegExReplaceTransform.RegExReplaceTransform), "Phone")
        h.SetAction("Phone", DataCleansingActionEnum.RegXReplace, "[^0-9]", "", "False", "-1")

        Dim rows = h.Run(New Object() {"(555) 123-4567"}, New Object() {Nothing})

        Assert.Equal("5551234567", rows.GetValue(0, 0))
        Assert.Null(rows.GetValue(1, 0))
    End Sub

    <Fact>
    Public Sub ReplaceUnwantedCharacters_ReplacesCharactersAndWords()
        Dim h As New PipelineHarness(GetType(ReplaceUnwantedCharactersTransform.ReplaceUnwantedCharactersTransform), "Text")
        h.SetAction("Text", DataCleansingActionEnum.ReplaceSpecifiedCharactersOrWords, "#!", "darn", "_", "True", "-1")

        Dim rows = h.Run(New Object() {"a#b DARN!"})

        Assert.Equal("a_b __", rows.GetValue(0, 0))
    End Sub

    <Fact>
    Public Sub DataCleansing_RunsEachColumnsOwnAction()
        Dim h As New PipelineHarness(GetType(DataCleansingTransform.DataCleansingTransform), "Phone", "City")
        h.SetAction("Phone", DataCleansingActionEnum.RegXReplace, "[^0-9]", "", "False", "-1")
        h.SetAction("City", DataCleansingActionEnum.ConvertNULLToUserDefinedValue, "unknown")

        Dim rows = h.Run(New Object() {"(555) 123-4567", Nothing}, New Object() {"555", "Oslo"})

        Assert.Equal({"5551234567", "unknown"}, {rows.GetValue(0, 0), rows.GetValue(0, 1)})
        Assert.Equal({"555", "Oslo"}, {rows.GetValue(1, 0), rows.GetValue(1, 1)})
        Assert.Equal(h.OutputID(0), rows.GetRowOutput(1))
    End Sub

    <Fact>
    Public Sub DataCleansing_ReplacesWordsWhenNoCharactersAreGiven()
        Dim h As New PipelineHarness(GetType(DataCleansingTransform.DataCleansingTransform), "Text")
        h.SetAction("Text", DataCleansingActionEnum.ReplaceSpecifiedCharactersOrWords, "", "darn", "_", "True", "-1")

        Dim rows = h.Run(New Object() {"a darn b"})

        Assert.Equal("a _ b", rows.GetValue(0, 0))
    End Sub

    <Fact>
    Public Sub Validate_StopsAtTheLicenceCheck()
        Dim h As New PipelineHarness(GetType(NullHandlerTransform.NullHandlerTransform), "Name")

        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() h.Wrapper.Validate())

        Assert.Contains("license", ex.Message)
    End Sub
End Class
