''' <summary>
''' The Surrogate Key editor opened as the designer opens it, on a component it is dropped on.
''' </summary>
Public Class SurrogateKeyEditorTests

    <Fact>
    Public Sub SurrogateKeyEditorKeepsTheMaxValueAndCycleOfAComponentWhoseIncrementHasNoValue()
        Dim component = EditorTests.AddComponent(GetType(ZENMEFEN.TaskFactory.SurrogateKeyTransform.SurrogateKeyTransform))
        component.CustomPropertyCollection("KeyIncrement").Value = Nothing
        component.CustomPropertyCollection("MaxValue").Value = 500
        component.CustomPropertyCollection("CycleValue").Value = True
        Dim editor As New ZENMEFEN.TaskFactory.SurrogateKeyTransform.UI.SurrogateKeyTransformUI()
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = EditorTests.RunEditor(editor,
            Sub(form)
                EditorTests.Find(Of Control)(form, "IncrementTextbox").Text = "1"
                EditorTests.Find(Of Button)(form, "SaveButton").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.Equal(500L, Convert.ToInt64(component.CustomPropertyCollection("MaxValue").Value))
        Assert.Equal(True, Convert.ToBoolean(component.CustomPropertyCollection("CycleValue").Value))
        Assert.Equal("1", Convert.ToString(component.CustomPropertyCollection("KeyIncrement").Value))
    End Sub

End Class
