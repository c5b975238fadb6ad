' Fixed strings for the surrogate key transform: the assembly-qualified type name of its UI and
' its icon file name.
Namespace SurrogateKeyTransform
Public Class Constants
	Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.SurrogateKeyTransform.UI.SurrogateKeyTransformUI,ZENMEFEN.TaskFactory130.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
	Public Const ICON_FILE as string = "ZENMEFEN.TaskFactory.SurrogateKey.ico"
End Class
End Namespace
