Imports System.Runtime.CompilerServices
Imports ZENMEFEN.ExpressionEngine
Imports EngineEnums = ZENMEFEN.ExpressionEngine.Enums

''' <summary>Rows in, rows out through the expression transforms (Filter Rows, Advanced Derived Column, Advanced Conditional Split), whose expressions are compiled at PreExecute.</summary>
Public Class ExpressionTransformTests

    Shared Sub New()
        ' Mono's VB code provider runs "vbnc" from PATH; stubs/vbnc hands it on to the SDK's vbc.
        Dim shimDir As String = Path.GetFullPath(Path.Combine(ThisDirectory(), "..", "..", "stubs", "vbnc"))
        Environment.SetEnvironmentVariable("PATH", shimDir & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    Private Shared Function ThisDirectory(<CallerFilePath> Optional ByVal file As String = "") As String
        Return Path.GetDirectoryName(file)
    End Function

    <Fact>
    Public Sub FilterRows_SendsOnlyMatchingRowsToTheOutput()
        Dim h As New PipelineHarness(GetType(FilterRowsTransform.FilterRowsTransform), "Name", "City")
        h.UseColumn("City")
        SetExpression(h, h.Component.OutputCollection(0).CustomPropertyCollection, "City = 'Oslo'", EngineEnums.SSISDataType.DT_BOOL, "City")

        Dim rows = h.Run(New Object() {"Ann", "Oslo"}, New Object() {"Bob", "Bergen"})

        Assert.Equal(h.OutputID(0), rows.GetRowOutput(0))
        Assert.NotEqual(h.OutputID(0), rows.GetRowOutput(1))
    End Sub

    <Fact>
    Public Sub DerivedColumn_FillsANewColumnFromAnExpression()
        Dim h As New PipelineHarness(GetType(AdvancedDerivedColumnTransform.AdvancedDerivedColumnTransform), "Name")
        h.UseColumn("Name")
        Dim label = h.Component.OutputCollection(0).OutputColumnCollection.New()
        label.Name = "Label"
        label.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 50, 0, 0, 0)
        For Each name In {"Expression", "FriendlyExpression"}
            label.CustomPropertyCollection.New().Name = name
        Next
        SetExpression(h, label.CustomPropertyCollection, "UPPER(Name) || '!'", EngineEnums.SSISDataType.DT_WSTR, "Name")
        Dim labelColumn = h.Pipe.BufferManager.FindColumnByLineageID(h.Component.InputCollection(0).Buffer, label.LineageID)

        Dim rows = h.Run(New Object() {"ann"}, New Object() {"bob"})

        Assert.Equal("ANN!", rows.GetValue(0, labelColumn))
        Assert.Equal("BOB!", rows.GetValue(1, labelColumn))
        Assert.Equal(h.OutputID(0), rows.GetRowOutput(1))
    End Sub

    <Fact>
    Public Sub ConditionalSplit_SendsRowsToTheFirstMatchingOutputOrTheDefault()
        Dim h As New PipelineHarness(GetType(AdvancedConditionalSplitTransform.AdvancedConditionalSplitTransform), "Name", "City")
        h.UseColumn("City")
        Dim input = h.Component.InputCollection(0)
        Dim oslo = h.Component.OutputCollection.New()
        oslo.Name = "Oslo"
        oslo.SynchronousInputID = input.ID
        oslo.ExclusionGroup = 1
        For Each name In {"Expression", "FriendlyExpression"}
            oslo.CustomPropertyCollection.New().Name = name
        Next
        SetExpression(h, oslo.CustomPropertyCollection, "City = 'Oslo'", EngineEnums.SSISDataType.DT_BOOL, "City")

        Dim rows = h.Run(New Object() {"Ann", "Oslo"}, New Object() {"Bob", "Bergen"})

        Assert.Equal(oslo.ID, rows.GetRowOutput(0))
        Assert.Equal(h.OutputID(0), rows.GetRowOutput(1))
    End Sub

    ''' <summary>What the editor stores: the expression as typed and its form with column placeholders.</summary>
    Private Shared Sub SetExpression(h As PipelineHarness, properties As IDTSCustomPropertyCollection100, expression As String, type As EngineEnums.SSISDataType, ParamArray columns As String())
        Dim converter As New PowerCenterToSSISConverter()
        converter.InputPorts = columns.Select(Function(c) New ExpressionFieldInfo(c, h.Component.InputCollection(0).InputColumnCollection(c).LineageID, EngineEnums.SSISDataType.DT_WSTR, 100, 0, 0, "")).ToList()
        Dim field As New ExpressionFieldInfo("Result", 0, type, 100, 0, 0, expression)
        converter.ConvertSyntax(New ExpressionParser(), field, EngineEnums.enumExpressionLanguage.SQL, EngineEnums.enumExpressionLanguage.SSIS)
        properties("FriendlyExpression").Value = expression
        properties("Expression").Value = field.ExpressionWithPlaceholders
    End Sub
End Class
