Imports System.Runtime.CompilerServices
Imports ZENMEFEN.ExpressionEngine
Imports EngineEnums = ZENMEFEN.ExpressionEngine.Enums

''' <summary>Rows in, one row a group out through the Advanced Aggregator (an asynchronous output).</summary>
Public Class AdvancedAggregatorTransformTests

    Shared Sub New()
        ' Mono's VB code provider runs "vbnc" from PATH; stubs/vbnc hands it on to the SDK's vbc.
        Dim shimDir As String = Path.GetFullPath(Path.Combine(ThisDirectory(), "..", "..", "stubs", "vbnc"))
        Environment.SetEnvironmentVariable("PATH", shimDir & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    Private Shared Function ThisDirectory(<CallerFilePath> Optional ByVal file As String = "") As String
        Return Path.GetDirectoryName(file)
    End Function

    <Fact>
    Public Sub GroupsSortedRowsAndCountsEachGroup()
        Dim h As New PipelineHarness(GetType(AdvancedAggregatorTransform.AdvancedAggregatorTransform), "Name", "City")
        h.UseColumn("Name")
        h.UseColumn("City")
        Dim output = h.Component.OutputCollection(0)
        Dim city = AddColumn(h, output, "City", Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, "City", EngineEnums.SSISDataType.DT_WSTR, True)
        Dim count = AddColumn(h, output, "People", Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4, "COUNT(Name)", EngineEnums.SSISDataType.DT_I4, False)

        h.Run(New Object() {"Ann", "Bergen"}, New Object() {"Bob", "Bergen"}, New Object() {"Cid", "Oslo"})

        Dim rows = h.AsyncBuffers(0)
        Dim cityAt = h.Pipe.BufferManager.FindColumnByLineageID(output.Buffer, city.LineageID)
        Dim countAt = h.Pipe.BufferManager.FindColumnByLineageID(output.Buffer, count.LineageID)
        Assert.Equal(2, rows.RowCount)
        Assert.Equal({"Bergen", "Oslo"}, {rows.GetValue(0, cityAt), rows.GetValue(1, cityAt)})
        Assert.Equal({2, 1}, {Convert.ToInt32(rows.GetValue(0, countAt)), Convert.ToInt32(rows.GetValue(1, countAt))})
    End Sub

    <Fact>
    Public Sub ASecondRunWithNoRowsEmitsNoGroup()
        Dim h As New PipelineHarness(GetType(AdvancedAggregatorTransform.AdvancedAggregatorTransform), "Name", "City")
        h.UseColumn("Name")
        h.UseColumn("City")
        AddColumn(h, h.Component.OutputCollection(0), "City", Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, "City", EngineEnums.SSISDataType.DT_WSTR, True)
        h.Run(New Object() {"Ann", "Bergen"})

        h.Run()

        Assert.Equal(0, h.AsyncBuffers(0).RowCount)
    End Sub

    <Fact>
    Public Sub ARowWithANullGroupKeyStartsItsOwnGroup()
        Dim h As New PipelineHarness(GetType(AdvancedAggregatorTransform.AdvancedAggregatorTransform), "Name", "City")
        h.UseColumn("Name")
        h.UseColumn("City")
        Dim output = h.Component.OutputCollection(0)
        Dim city = AddColumn(h, output, "City", Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, "City", EngineEnums.SSISDataType.DT_WSTR, True)

        h.Run(New Object() {"Ann", Nothing}, New Object() {"Bob", "Oslo"})

        Dim rows = h.AsyncBuffers(0)
        Assert.Equal(2, rows.RowCount)
        Assert.Equal("Oslo", rows.GetValue(1, h.Pipe.BufferManager.FindColumnByLineageID(output.Buffer, city.LineageID)))
    End Sub

    Private Shared Function AddColumn(h As PipelineHarness, output As IDTSOutput100, name As String, type As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, expression As String, engineType As EngineEnums.SSISDataType, groupBy As Boolean) As IDTSOutputColumn100
        Dim column = output.OutputColumnCollection.New()
        column.Name = name
        column.SetDataTypeProperties(type, If(type = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 100, 0), 0, 0, 0)
        For Each propertyName In {"Expression", "FriendlyExpression", "IsGroupBy"}
            column.CustomPropertyCollection.New().Name = propertyName
        Next
        column.CustomPropertyCollection("IsGroupBy").Value = groupBy
        ' What the editor stores: the expression as typed and its form with column placeholders.
        Dim converter As New PowerCenterToSSISConverter()
        converter.InputPorts = {"Name", "City"}.Select(Function(c) New ExpressionFieldInfo(c, h.Component.InputCollection(0).InputColumnCollection(c).LineageID, EngineEnums.SSISDataType.DT_WSTR, 100, 0, 0, "")).ToList()
        Dim field As New ExpressionFieldInfo("Result", 0, engineType, 100, 0, 0, expression)
        converter.ConvertSyntax(New ExpressionParser(), field, EngineEnums.enumExpressionLanguage.SQL, EngineEnums.enumExpressionLanguage.SSIS)
        column.CustomPropertyCollection("FriendlyExpression").Value = expression
        column.CustomPropertyCollection("Expression").Value = field.ExpressionWithPlaceholders
        Return column
    End Function
End Class
