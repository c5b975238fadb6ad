' Holds fixed strings for the SharePoint destination: an icon resource name and an
' assembly-qualified UI type name.
Namespace SharepointDestination
Public Class Constants
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.sharepoint_destination.ico"
    ''' <summary>
    ''' Assembly-qualified name, so the version and public key token must match the UI assembly for
    ''' the type to load.
    ''' </summary>
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.SharepointDestination.UI.SharepointDestinationUI,ZENMEFEN.TaskFactory130.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
End Class
End Namespace
