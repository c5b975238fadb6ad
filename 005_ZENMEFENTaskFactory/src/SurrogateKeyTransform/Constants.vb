' Shared string constants naming the transform's embedded icon resource and the assembly-qualified
' type of its user interface class.
Namespace SurrogateKeyTransform
Public Class Constants

    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.SurrogateKey.ico"

    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.SurrogateKeyTransform.UI.SurrogateKeyTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

End Class
End Namespace
