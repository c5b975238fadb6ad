' Holds the UI type name and icon resource name constants for the unwanted-characters replace
' transform.
Namespace ReplaceUnwantedCharactersTransform
Public Class Constants
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.ReplaceUnwantedCharactersTransform.UI.ReplaceUnwantedCharactersTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.CharReplace.ico"
End Class
End Namespace
