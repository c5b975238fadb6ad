Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Design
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
        _component = pipe.ComponentMetaDataCollection.New()
        _component.ComponentClassID = GetType(UpsertDestination).AssemblyQualifiedName
        _component.Instantiate().ProvideComponentProperties()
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
        Dim attribute = DirectCast(GetType(UpsertDestination).GetCustomAttributes(GetType(DtsPipelineComponentAttribute), False).Single(), DtsPipelineComponentAttribute)
        Dim uiType = GetType(ZENMEFEN.TaskFactory.BaseForm).Assembly.GetType(attribute.UITypeName.Split(","c)(0).Trim(), True)
        Dim editor = DirectCast(Activator.CreateInstance(uiType), IDtsComponentUI)
        editor.Initialize(_component, Nothing)

        Dim shown As String = Nothing
        Dim seen As New List(Of String)
        Dim ticks As Integer = 0
        Dim acted As Boolean = False
        Dim editorForm As Form = Nothing
        Using timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    Dim othersOpen = False
                    For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                        If editorForm Is Nothing AndAlso TypeOf open Is ZENMEFEN.TaskFactory.BaseForm Then
                            editorForm = open
                        ElseIf open IsNot editorForm Then
                            seen.Add(open.Text & ": " & AllText(open))
                            othersOpen = othersOpen OrElse open.Visible
                            open.Close()
                        End If
                    Next
                    ' A box shown while the editor loads holds its Load up: act only once no such box is open.
                    If editorForm IsNot Nothing AndAlso Not acted AndAlso Not othersOpen Then
                        acted = True
                        Dim target = editorForm
                        target.BeginInvoke(New MethodInvoker(
                            Sub()
                                If Not target.Visible Then Return
                                shown = target.Controls.Find(controlName, True).Single().Text
                                DirectCast(target.Controls.Find("btnCancelNew", True).Single(), DevExpress.XtraEditors.SimpleButton).PerformClick()
                            End Sub))
                    ElseIf ticks > 30 Then
                        For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                            open.Close()
                        Next
                    End If
                End Sub
            timer.Start()
            editor.Edit(Nothing, _package.Variables, _package.Connections)
            timer.Stop()
        End Using
        messages = String.Join(Environment.NewLine, seen)
        Return shown
    End Function

    Private Shared Function AllText(ByVal control As Control) As String
        Return String.Join(" ", control.Controls.Cast(Of Control)().Select(Function(c) c.Text & " " & AllText(c)))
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
