''' <summary>
''' Message boxes for callers that show their messages through this assembly
''' (AdvancedExpressionControl, AdvancedLookupCacheConnectionView).
''' </summary>
Public Class MessageHandler

    Public Shared Function ShowMessage(ByVal prompt As String, Optional ByVal title As String = "Information", _
                                       Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                       Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Information) As DialogResult
        Return MessageBox.Show(prompt, title, buttons, icon)
    End Function

    Public Shared Sub ShowErrorMessage(ByVal prompt As Object, Optional ByVal title As String = "Error")
        ExceptionDialog.ShowException(prompt, title)
    End Sub

End Class
