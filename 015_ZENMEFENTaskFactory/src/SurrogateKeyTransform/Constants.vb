' Holds the fixed names of the component's icon resource and its user-interface type.
Namespace SurrogateKeyTransform
Public Class Constants
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.SurrogateKey.ico"
    ''' <summary>
    ''' Assembly-qualified, so the type can be resolved by name from a separate assembly.
    ''' </summary>
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.SurrogateKeyTransform.UI.SurrogateKeyTransformUI,ZENMEFEN.TaskFactory120.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
End Class
End Namespace
