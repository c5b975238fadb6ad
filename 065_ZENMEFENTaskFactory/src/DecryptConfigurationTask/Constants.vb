' Shared string constants giving this task's type code and icon file name.
Namespace DecryptConfigurationTask
Public Class Constants
    Public Const TASK_TYPE As String = "DTS100"
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.secrecy.ico"
End Class
End Namespace
