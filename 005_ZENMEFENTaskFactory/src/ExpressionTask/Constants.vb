' Holds the icon resource, designer UI type name and task type string that the ExpressionTask
' attribute refers to.
Namespace ExpressionTask
Public Class Constants
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.expression-task-icon.ico"
    Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.ExpressionTask.UI.ExpressionTaskUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
    Public Const TASK_TYPE As String = "DTS100"
End Class
End Namespace
