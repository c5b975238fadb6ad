Imports ZENMEFEN.TaskFactory.UpsertDestinationTask

''' <summary>
''' Does the designer's part for the Upsert Destination: puts the component behind an upstream column in a data
''' flow, with a destination connection, table and column saved on it, opens its editor from the UITypeName and
''' reads what the editor shows of the saved settings.
''' </summary>
Public Class UpsertDestinationEditorTests

    Private ReadOnly _package As New Package()
    Private ReadOnly _component As IDTSComponentMetaData100

    Public Sub New()
        Dim target = _package.Connections.Add("ADO.NET:SQL")
        target.Name = "Target"
        Dim pipe As New MainPipeClass()
        Dim upstream = pipe.ComponentMetaDataCollection.New().OutputCollection.New()
        Dim id = upstream.OutputColumnCollection.New()
        id.Name = "Id"
        id.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4, 0, 0, 0, 0)
        _component = EditorTests.AddComponent(GetType(UpsertDestination), pipe)
        pipe.PathCollection.New().AttachPathAndPropagateNotifications(upstream, _component.InputCollection(0))
        _component.RuntimeConnectionCollection("DestinationConnection").ConnectionManagerID = target.ID
        _component.CustomPropertyCollection("DESTINATION_TABLE_NAME").Value = "dbo.Target"
        Dim destination = _component.InputCollection(0).ExternalMetadataColumnCollection.New()
        destination.Name = "Id"
        destination.DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4
    End Sub

    ''' <summary>
    ''' Opens the editor from the UITypeName as the designer does and, once it shows, reads the text of the named
    ''' control and cancels; returns that text (Nothing if the editor closed first) and the texts of any other form
    ''' that came up (closed so that the test never hangs).
    ''' </summary>
    Private Function ShownText(ByVal controlName As String, ByRef messages As String) As String
        Dim editor = EditorTests.EditorFor(GetType(UpsertDestination))
        editor.Initialize(_component, Nothing)
        Dim shown As String = Nothing
        EditorTests.Run(Function() editor.Edit(Nothing, _package.Variables, _package.Connections),
            Sub(form)
                If Not form.Visible Then Return
                shown = EditorTests.Find(Of Control)(form, controlName).Text
                EditorTests.Find(Of DevExpress.XtraEditors.SimpleButton)(form, "btnCancelNew").PerformClick()
            End Sub, messages)
        Return shown
    End Function

    <Fact>
    Public Sub EditorOpensWithTheSavedSettingsWhenTheBeforeScriptHoldsNoValue()
        _component.CustomPropertyCollection("Before Script").Value = Nothing
        _component.CustomPropertyCollection("COMMAND_TIMEOUT").Value = 45
        Dim messages As String = Nothing

        Dim timeout = ShownText("CommandTimeoutTextbox", messages)

        Assert.True("45" = timeout, messages)
    End Sub

    <Fact>
    Public Sub EditorOpensWithTheSavedSettingsWhenTheTableVariableNoLongerExists()
        _component.CustomPropertyCollection("AccessMode").Value = ZENMEFEN.TaskFactory.Enums.UpsertAccessModeEnum.TableFromVariable
        _component.CustomPropertyCollection("OpenRowsetVariable").Value = "User::TableName"
        _component.CustomPropertyCollection("UPSERT_METHOD").Value = ZENMEFEN.TaskFactory.Enums.UpsertMethod.RowFlagCompare
        Dim messages As String = Nothing

        Dim upsertMethod = ShownText("UpsertMethodCombobox", messages)

        Assert.True("Row Flag Compare - Upsert based on a column flag data" = upsertMethod, messages)
    End Sub

End Class
