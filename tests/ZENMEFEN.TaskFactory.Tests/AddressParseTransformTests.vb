''' <summary>Rows in, rows out through the Address Parse transform (one address column parsed into its parts).</summary>
Public Class AddressParseTransformTests

    <Fact>
    Public Sub ParsesASingleAddressColumnIntoItsParts()
        Dim h As New PipelineHarness(GetType(AddressParseTransform.AddressParseTransform), "Address")
        h.Wrapper.SetUsageType(h.Component.InputCollection(0).ID, h.Component.InputCollection(0).GetVirtualInput(),
                               h.Component.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection("Address").LineageID, DTSUsageType.UT_READONLY)
        h.Component.CustomPropertyCollection("ColumnsSource").Value = "SingleColumn"
        h.Component.CustomPropertyCollection("Address1Source").Value = "Address"
        Dim output = h.Component.OutputCollection(0)
        Dim at = Function(column As String) h.Pipe.BufferManager.FindColumnByLineageID(h.Component.InputCollection(0).Buffer, output.OutputColumnCollection(column).LineageID)

        Dim rows = h.Run(New Object() {"123 north main street apt 4, springfield illinois 62704"})

        Assert.Equal(h.OutputID(0), rows.GetRowOutput(0))
        Assert.Equal("123", rows.GetValue(0, at("StreetNumber")))
        Assert.Equal("Main", rows.GetValue(0, at("StreetName")))
        Assert.Equal("Springfield", rows.GetValue(0, at("City")))
        Assert.Equal("IL", rows.GetValue(0, at("State")))
        Assert.Equal("62704", rows.GetValue(0, at("PostalCode")))
    End Sub

    <Fact>
    Public Sub KeepsAStreetNameThatContainsTheLettersNull()
        Dim h As New PipelineHarness(GetType(AddressParseTransform.AddressParseTransform), "Address")
        h.Wrapper.SetUsageType(h.Component.InputCollection(0).ID, h.Component.InputCollection(0).GetVirtualInput(),
                               h.Component.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection("Address").LineageID, DTSUsageType.UT_READONLY)
        h.Component.CustomPropertyCollection("ColumnsSource").Value = "SingleColumn"
        h.Component.CustomPropertyCollection("Address1Source").Value = "Address"
        Dim output = h.Component.OutputCollection(0)
        Dim at = Function(column As String) h.Pipe.BufferManager.FindColumnByLineageID(h.Component.InputCollection(0).Buffer, output.OutputColumnCollection(column).LineageID)

        Dim rows = h.Run(New Object() {"45 nullarbor street, springfield illinois 62704"})

        Assert.Equal("Nullarbor", rows.GetValue(0, at("StreetName")))
    End Sub
End Class
