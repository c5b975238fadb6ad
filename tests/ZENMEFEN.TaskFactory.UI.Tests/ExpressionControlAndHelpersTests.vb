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

End Class
