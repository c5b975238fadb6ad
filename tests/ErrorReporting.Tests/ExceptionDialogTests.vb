Imports ErrorReporting

Public Class ExceptionDialogTests

    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub DialogOpensAndShowsEachInnerMessageIndented()
        Dim ex As New InvalidOperationException("outer", New ArgumentException("middle", New FormatException("inner")))
        Using dialog As New ExceptionDialog(ex, "Task failed")
            dialog.Show()
            Application.DoEvents()
            Assert.True(dialog.Visible)
            Assert.Equal("Task failed", dialog.Text)
            Dim expected As String = "outer" & Environment.NewLine & "   middle" & Environment.NewLine & "      inner"
            Assert.Equal(expected, Find(Of TextBox)(dialog, "txtMessage").Text)
            dialog.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ShowExceptionOpensModalDialogWithoutSubmitButtonWhenAsked()
        Dim seen As Form = Nothing
        Dim submitVisible As Boolean = True
        Dim timer As New Timer() With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   seen = Application.OpenForms.OfType(Of ExceptionDialog)().FirstOrDefault()
                                   If seen IsNot Nothing Then
                                       submitVisible = Find(Of Button)(seen, "cmdSendError").Visible
                                       Find(Of Button)(seen, "cmdOK").PerformClick()
                                   End If
                               End Sub
        timer.Start()
        ExceptionDialog.ShowException(New ExceptionArgs("Disk full", "Error", "App", "1.0", "Pro", False, "SN", "Me", False))
        timer.Dispose()
        Assert.NotNull(seen)
        Assert.False(submitVisible)
        Assert.True(seen.IsDisposed)
    End Sub

End Class
