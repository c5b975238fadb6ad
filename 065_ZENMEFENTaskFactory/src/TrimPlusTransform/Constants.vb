' Holds the editor's assembly-qualified type name and the icon resource name referenced by the
' trim plus transform's component attribute.
Namespace TrimPlusTransform
Public Class Constants

    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.TrimPlusTransform.UI.TrimPlusTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.trimplus.ico"

End Class
End Namespace
