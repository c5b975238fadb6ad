' Shows the product version of the running assembly in an About dialog, read from the version
' resource of the assembly's file, and closes the dialog on OK.
Imports System.Reflection

Namespace FilePropertiesTask.UI
Public NotInheritable Class AboutForm

    Private Sub AboutForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim AppPath As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        ' The version comes from the assembly file on disk, not from assembly metadata, so the
        ' text shown is the file's ProductVersion string.
        Dim ver As FileVersionInfo = FileVersionInfo.GetVersionInfo(AppPath)
        lblVersion.Text = ver.ProductVersion
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        Me.Close()
    End Sub

End Class
End Namespace
