Imports ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager
Imports WrapperDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType

''' <summary>The Advanced Lookup Cache transform fills the cache connection's in-memory cache; the Advanced Lookup transform looks rows up in it.</summary>
Public Class AdvancedLookupTransformTests

    <Fact>
    Public Sub LooksRowsUpInTheCacheFilledUpstream()
        ' What the connection manager's editor stores, as the package saves it and the run loads it.
        Dim edited As New AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager()
        edited.Columns = New List(Of AdvancedLookupColumn) From {
            New AdvancedLookupColumn With {.Name = "Code", .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_WSTR, .Length = 100, .UseAsInput = True},
            New AdvancedLookupColumn With {.Name = "Country", .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_WSTR, .Length = 100, .UseAsOutput = True}}
        edited.FilterCriteria = "[Code] = @Code"
        Dim saved As New Xml.XmlDocument()
        edited.SaveToXML(saved, Nothing)
        Dim package As New Package()
        Dim cm = package.Connections.Add(GetType(AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager).AssemblyQualifiedName)
        DirectCast(cm.InnerObject, AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager).LoadFromXML(saved.DocumentElement, Nothing)

        Dim fill As New PipelineHarness(GetType(AdvancedLookupCacheTransform.AdvancedLookupCacheTransform), "Code", "Country")
        fill.Component.RuntimeConnectionCollection("ConnectionManager").ConnectionManager = cm
        For Each column As IDTSInputColumn100 In fill.Component.InputCollection(0).InputColumnCollection
            column.CustomPropertyCollection.New().Name = "CacheColumnName"
            column.CustomPropertyCollection("CacheColumnName").Value = column.Name
        Next
        fill.Wrapper.AcquireConnections(Nothing)
        fill.Run(New Object() {"NO", "Norway"}, New Object() {"SE", "Sweden"})

        Dim lookup As New PipelineHarness(GetType(AdvancedLookupTransform.AdvancedLookupTransform), "Code")
        lookup.UseColumn("Code").CustomPropertyCollection.New().Name = "InputParameterName"
        lookup.Component.InputCollection(0).InputColumnCollection("Code").CustomPropertyCollection("InputParameterName").Value = "Code"
        Dim country = lookup.Component.OutputCollection(0).OutputColumnCollection.New()
        country.Name = "Country"
        country.SetDataTypeProperties(WrapperDataType.DT_WSTR, 100, 0, 0, 0)
        country.CustomPropertyCollection.New().Name = "CacheColumnName"
        country.CustomPropertyCollection("CacheColumnName").Value = "Country"
        lookup.Component.RuntimeConnectionCollection("CacheConnection").ConnectionManager = cm
        lookup.Wrapper.AcquireConnections(Nothing)
        Dim at = lookup.Pipe.BufferManager.FindColumnByLineageID(lookup.Component.InputCollection(0).Buffer, country.LineageID)

        Dim rows = lookup.Run(New Object() {"SE"}, New Object() {"DK"})

        Assert.Equal("Sweden", rows.GetValue(0, at))
        Assert.Equal(lookup.OutputID(0), rows.GetRowOutput(0))
        Assert.Equal(lookup.OutputID(1), rows.GetRowOutput(1))
    End Sub

    <Fact>
    Public Sub SearchesTheCacheByTwoParametersJoinedByAnd()
        Dim edited As New AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager()
        edited.Columns = New List(Of AdvancedLookupColumn) From {
            New AdvancedLookupColumn With {.Name = "Code", .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_WSTR, .Length = 100, .UseAsInput = True},
            New AdvancedLookupColumn With {.Name = "Region", .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_WSTR, .Length = 100, .UseAsInput = True},
            New AdvancedLookupColumn With {.Name = "Country", .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_WSTR, .Length = 100, .UseAsOutput = True}}
        edited.InputParameters = New List(Of InputParameter) From {New InputParameter With {.ParameterName = "Code"}, New InputParameter With {.ParameterName = "Region"}}
        edited.FilterCriteria = "[Code] = '@Code' And [Region] = '@Region'"
        Dim cache = FillCache(edited, Function(name) name, New Object() {"SE", "N", "Norrland"}, New Object() {"SE", "S", "Svealand"})

        Assert.Equal("Svealand", cache.ExecuteSearchByColumn("Country", "SE", "S"))
    End Sub

    <Fact>
    Public Sub CachesAColumnMappedToACacheColumnNameInOtherLetterCase()
        Dim edited As New AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager()
        edited.Columns = New List(Of AdvancedLookupColumn) From {
            New AdvancedLookupColumn With {.Name = "Code", .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_WSTR, .Length = 100, .UseAsInput = True},
            New AdvancedLookupColumn With {.Name = "Country", .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_WSTR, .Length = 100, .UseAsOutput = True}}
        edited.InputParameters = New List(Of InputParameter) From {New InputParameter With {.ParameterName = "Code"}}
        edited.FilterCriteria = "[Code] = '@Code'"
        Dim cache = FillCache(edited, Function(name) name.ToLowerInvariant(), New Object() {"SE", "Sweden"})

        Assert.Equal("Sweden", cache.ExecuteSearchByColumn("Country", "SE"))
    End Sub

    <Fact>
    Public Sub ReportsAnErrorWhenTwoRowsMatchUnderTheReportErrorPolicy()
        Dim edited As New AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager()
        edited.Columns = New List(Of AdvancedLookupColumn) From {
            New AdvancedLookupColumn With {.Name = "Code", .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_WSTR, .Length = 100, .UseAsInput = True},
            New AdvancedLookupColumn With {.Name = "Country", .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_WSTR, .Length = 100, .UseAsOutput = True}}
        edited.InputParameters = New List(Of InputParameter) From {New InputParameter With {.ParameterName = "Code"}}
        edited.FilterCriteria = "[Code] = '@Code'"
        edited.MultipleMatchPolicy = ZENMEFEN.TaskFactory.Enums.LookupCacheMultipleMatchPolicy.Report_Error
        Dim cache = FillCache(edited, Function(name) name, New Object() {"SE", "Sweden"}, New Object() {"SE", "Svealand"})

        Assert.Throws(Of Exception)(Function() cache.ExecuteSearch("SE"))
    End Sub

    <Fact>
    Public Sub LooksUpARowByADateTimeOffsetKey()
        Dim edited As New AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager()
        edited.Columns = New List(Of AdvancedLookupColumn) From {
            New AdvancedLookupColumn With {.Name = "Stamp", .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_DBTIMESTAMPOFFSET, .UseAsInput = True},
            New AdvancedLookupColumn With {.Name = "Country", .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_WSTR, .Length = 100, .UseAsOutput = True}}
        edited.FilterCriteria = "[Stamp] = @Stamp"
        Dim saved As New Xml.XmlDocument()
        edited.SaveToXML(saved, Nothing)
        Dim cm = New Package().Connections.Add(GetType(AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager).AssemblyQualifiedName)
        DirectCast(cm.InnerObject, AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager).LoadFromXML(saved.DocumentElement, Nothing)
        Dim offsetKey As Action(Of PipelineHarness) = Sub(h) h.Pipe.ComponentMetaDataCollection(0).OutputCollection(0).OutputColumnCollection("Stamp").SetDataTypeProperties(WrapperDataType.DT_DBTIMESTAMPOFFSET, 0, 0, 7, 0)
        Dim stamp As New DateTimeOffset(2020, 1, 2, 10, 0, 0, TimeSpan.FromHours(2))

        Dim fill As New PipelineHarness(GetType(AdvancedLookupCacheTransform.AdvancedLookupCacheTransform), offsetKey, "Stamp", "Country")
        fill.Component.RuntimeConnectionCollection("ConnectionManager").ConnectionManager = cm
        For Each column As IDTSInputColumn100 In fill.Component.InputCollection(0).InputColumnCollection
            column.CustomPropertyCollection.New().Name = "CacheColumnName"
            column.CustomPropertyCollection("CacheColumnName").Value = column.Name
        Next
        fill.Wrapper.AcquireConnections(Nothing)
        fill.Run(New Object() {stamp, "Norway"})

        Dim lookup As New PipelineHarness(GetType(AdvancedLookupTransform.AdvancedLookupTransform), offsetKey, "Stamp")
        lookup.UseColumn("Stamp").CustomPropertyCollection.New().Name = "InputParameterName"
        lookup.Component.InputCollection(0).InputColumnCollection("Stamp").CustomPropertyCollection("InputParameterName").Value = "Stamp"
        Dim country = lookup.Component.OutputCollection(0).OutputColumnCollection.New()
        country.Name = "Country"
        country.SetDataTypeProperties(WrapperDataType.DT_WSTR, 100, 0, 0, 0)
        country.CustomPropertyCollection.New().Name = "CacheColumnName"
        country.CustomPropertyCollection("CacheColumnName").Value = "Country"
        lookup.Component.RuntimeConnectionCollection("CacheConnection").ConnectionManager = cm
        lookup.Wrapper.AcquireConnections(Nothing)

        Dim rows = lookup.Run(New Object() {stamp})

        Assert.Equal("Norway", rows.GetValue(0, lookup.Pipe.BufferManager.FindColumnByLineageID(lookup.Component.InputCollection(0).Buffer, country.LineageID)))
    End Sub

    ''' <summary>Loads the connection manager as a package does, and fills it through the cache transform, each input column mapped to the cache column that mapName gives.</summary>
    Private Shared Function FillCache(ByVal edited As AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager, ByVal mapName As Func(Of String, String), ByVal ParamArray rows As Object()()) As AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager
        Dim saved As New Xml.XmlDocument()
        edited.SaveToXML(saved, Nothing)
        Dim cm = New Package().Connections.Add(GetType(AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager).AssemblyQualifiedName)
        Dim cache = DirectCast(cm.InnerObject, AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)
        cache.LoadFromXML(saved.DocumentElement, Nothing)

        Dim fill As New PipelineHarness(GetType(AdvancedLookupCacheTransform.AdvancedLookupCacheTransform), edited.Columns.Select(Function(c) c.Name).ToArray())
        fill.Component.RuntimeConnectionCollection("ConnectionManager").ConnectionManager = cm
        For Each column As IDTSInputColumn100 In fill.Component.InputCollection(0).InputColumnCollection
            column.CustomPropertyCollection.New().Name = "CacheColumnName"
            column.CustomPropertyCollection("CacheColumnName").Value = mapName(column.Name)
        Next
        fill.Wrapper.AcquireConnections(Nothing)
        fill.Run(rows)
        Return cache
    End Function
End Class
