' Holds two fixed strings: the transform's icon resource name and the assembly-qualified type name
' of its user interface class.
Namespace SurrogateKeyTransform
Public Class Constants

#Region "Constants"

    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.SurrogateKey.ico"
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.SurrogateKeyTransform.UI.SurrogateKeyTransformUI,ZENMEFEN.TaskFactory110.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

#End Region

End Class
End Namespace
