' Holds one shared constant, an assembly-qualified type name string; the private constructor keeps
' the class from being instantiated.
Namespace SFTPConnectionManager
Public NotInheritable Class Constants
    Public Const PropertyFileUiDescription As String = "ZENMEFEN.TaskFactory.SFTPConnectionManager.UI.SFTPConnectionManagerUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"

    Private Sub New()
    End Sub
End Class
End Namespace
