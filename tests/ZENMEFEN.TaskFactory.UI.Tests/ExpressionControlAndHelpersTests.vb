Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Design

''' <summary>
''' The expression control and editor and the shared UI helpers they and the other editors rest on: the column
''' browser, the output columns editor and the typed value editor.
''' </summary>
Public Class ExpressionControlAndHelpersTests

    <Fact>
    Public Sub ColumnBrowserShowsTheUsedColumnsAfterALoadWithNoColumnList()
        Dim package As New Package()
        Using browser As New ZENMEFEN.TaskFactory.ColumnBrowser()
            browser.LoadUI(Nothing, package.Variables, package.Connections)

            browser.RefreshTreeForUsedCols(New List(Of ZENMEFEN.ExpressionEngine.ExpressionFieldInfo) From {
                New ZENMEFEN.ExpressionEngine.ExpressionFieldInfo() With {.Name = "Amount", .IsUsed = True}})

            Assert.Equal("Amount", browser.GetColumnRootNode().Nodes.Cast(Of TreeNode)().Single().Text)
        End Using
    End Sub

    <Fact>
    Public Sub ColumnsEditorRefusesABinaryColumnLongerThan8000Bytes()
        Using editor As New ZENMEFEN.TaskFactory.ColumnsEditor()
            editor.SetColumns(New List(Of ZENMEFEN.TaskFactory.OutputColumnForPlaceholder) From {
                New ZENMEFEN.TaskFactory.OutputColumnForPlaceholder() With {.Name = "Photo", .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_BYTES, .Length = 9000}})

            Assert.Contains("Photo has an invalid length", editor.ValidateColumns())
        End Using
    End Sub

    <Fact>
    Public Sub ValueEditGivesNoDateForAnEmptyDateText()
        Assert.Null(ZENMEFEN.TaskFactory.ValueEdit.GetTypedValue("", "System.DateTime"))
    End Sub

End Class
