''' <summary>
''' Does the designer's part for the SalesForce.com Destination: creates the component in a data flow, opens
''' its editor from the UITypeName the component names and reads what the editor shows.
''' </summary>
Public Class SalesForceDestinationEditorTests

    <Fact>
    Public Sub EditorLoadsTheSavedSettingsOfAComponentWhoseObjectNameIsUnset()
        Dim componentType = GetType(ZENMEFEN.TaskFactory.SalesForceDestination.SalesForceDestination)
        Dim component = EditorTests.AddComponent(componentType)
        component.CustomPropertyCollection("DestinationObjectName").Value = Nothing
        component.CustomPropertyCollection("Monitor the bulk batch and wait for results").Value = True
        component.CustomPropertyCollection("DestinationMode").Value = ZENMEFEN.TaskFactory.Enums.SalesForceDestinationMode.Bulk
        Dim editor As New ZENMEFEN.TaskFactory.SalesForceDestination.UI.SalesForceDestinationUI()
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing
        Dim monitorShown As Boolean = False
        Dim modeShown As Object = Nothing

        EditorTests.RunEditor(editor,
            Sub(form)
                monitorShown = EditorTests.Find(Of CheckBox)(form, "MonitorBulkResultsCheckbox").Checked
                modeShown = EditorTests.Find(Of DevExpress.XtraEditors.LookUpEdit)(form, "ProcessModeLookupEdit").EditValue
                form.Close()
            End Sub, messages)

        Assert.True(monitorShown, messages)
        Assert.Equal(ZENMEFEN.TaskFactory.Enums.SalesForceDestinationMode.Bulk, modeShown)
    End Sub

End Class
