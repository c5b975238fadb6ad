' String constants for the expression task: a task type identifier, an embedded icon resource name
' and an assembly-qualified UI type name.
Namespace ExpressionTask
    Public Class Constants
        Public Const TASK_TYPE As String = "DTS100"
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.expression-task-icon.ico"
        Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.ExpressionTask.UI.ExpressionTaskUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
    End Class
End Namespace
