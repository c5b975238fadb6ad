' Holds the designer UI type name and icon resource name for the filter rows transform.
Namespace FilterRowsTransform
Public Class Constants

    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.FilterRowsTransform.UI.FilterRowsTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.filter-rows-icon.ico"

End Class
End Namespace
