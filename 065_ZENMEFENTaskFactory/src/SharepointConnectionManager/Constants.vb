' Holds two string constants for the SharePoint connection manager: its connection type name and
' the assembly-qualified name of its UI type.
Namespace SharepointConnectionManager
    Public Class Constants

        Public Const SharepointConnectionType As String = "SharePointTF"
        Public Const PropertyFileUiDescription As String = "ZENMEFEN.TaskFactory.SharepointConnectionManager.UI.SharepointConnectionManagerUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"

    End Class
End Namespace
