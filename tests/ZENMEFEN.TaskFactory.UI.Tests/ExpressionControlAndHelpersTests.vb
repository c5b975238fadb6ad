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

    <Fact>
    Public Sub DerivedColumnEditorKeepsAStoredWarningLimitOfZero()
        Dim component = EditorTests.AddComponent(GetType(ZENMEFEN.TaskFactory.AdvancedDerivedColumnTransform.AdvancedDerivedColumnTransform))
        Dim label = component.OutputCollection(0).OutputColumnCollection.New()
        label.Name = "Label"
        label.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 50, 0, 0, 0)
        For Each setting In {({"Expression", "'A'"}), ({"FriendlyExpression", "'A'"}), ({"LastError", ""})}
            Dim expression = label.CustomPropertyCollection.New()
            expression.Name = setting(0)
            expression.Value = setting(1)
        Next
        ' 0 stands for "show all warnings", as the runtime reads it.
        Dim maxWarnings = component.CustomPropertyCollection.New()
        maxWarnings.Name = "MaxWarnings"
        maxWarnings.Value = 0
        ' The editor compiles its expressions on OK with stubs/vbnc, which EditorTests' shared constructor puts on the PATH.
        Dim editor As IDtsComponentUI = New ZENMEFEN.TaskFactory.AdvancedDerivedColumnTransform.UI.AdvancedDerivedColumnUI()
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = EditorTests.RunEditor(editor,
            Sub(form) DirectCast(form.Controls.Find("OKButton", True).Single(), DevExpress.XtraEditors.SimpleButton).PerformClick(),
            messages)

        Assert.True(saved, messages)
        Assert.Equal(0D, Convert.ToDecimal(component.CustomPropertyCollection("MaxWarnings").Value))
    End Sub

End Class
