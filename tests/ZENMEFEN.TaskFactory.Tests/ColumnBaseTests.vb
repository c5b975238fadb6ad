Imports ZENMEFEN.TaskFactory.Enums

''' <summary>The SQL Server types that the Upsert Destination's "create table" picks for pipeline columns.</summary>
Public Class ColumnBaseTests

    <Fact>
    Public Sub DoublesAndDatesWithATimeGetTypesThatKeepTheirValues()
        Assert.Equal("float", ColumnBase.GetSQLServerDataType(New ColumnBase("Amount", DataTypeEnum.DT_R8, 0, 0, 0, 0)))
        Assert.Equal("datetime", ColumnBase.GetSQLServerDataType(New ColumnBase("Stamp", DataTypeEnum.DT_DATE, 0, 0, 0, 0)))
    End Sub
End Class
