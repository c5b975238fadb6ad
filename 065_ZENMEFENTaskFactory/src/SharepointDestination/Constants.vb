' Fixed names for the SharePoint destination's icon and its UI type.
Namespace SharepointDestination
Public Class Constants
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.sharepoint_destination.ico"
    ''' <summary>
    ''' Assembly-qualified name, so any change to that assembly's version or signing key must be
    ''' made here too.
    ''' </summary>
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.SharepointDestination.UI.SharepointDestinationUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
End Class
End Namespace
