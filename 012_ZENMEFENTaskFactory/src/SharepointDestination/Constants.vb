' Holds fixed strings for the SharePoint destination: the name of its icon resource and the type
' name of its user interface.
Namespace SharepointDestination

    Public Class Constants

        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.sharepoint_destination.ico"
        ''' <summary>
        ''' Assembly-qualified name, giving the type first and then the assembly's name, version,
        ''' culture and public key token.
        ''' </summary>
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.SharepointDestination.UI.SharepointDestinationUI,ZENMEFEN.TaskFactory110.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

    End Class

End Namespace
