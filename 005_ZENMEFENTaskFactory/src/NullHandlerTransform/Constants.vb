' Holds the editor UI type name and icon resource name that the Null Handler transform's component
' attribute refers to.
Imports Microsoft.VisualBasic

Namespace NullHandlerTransform
Public Class Constants
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.NullHandlerTransform.UI.NullHandlerTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.NULLHandler.ico"
End Class
End Namespace
