' Holds the UI type name and icon resource for the case transform, the same values its attribute
' lists inline.
Namespace CaseAndStandardizationTransform
    Public Class Constants
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.CaseAndStandardizationTransform.UI.CaseAndStandardizationTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.casetransform.ico"
    End Class
End Namespace
