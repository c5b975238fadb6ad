' Holds two string constants for the SharePoint destination component: its icon file name and the
' assembly-qualified type name of its user interface class.
Imports System
Imports ZENMEFEN.TaskFactory.DTS.Component.Interfaces.v110
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Dts.Pipeline

Namespace SharepointDestination
''' <summary>
''' UI_TYPE_NAME must match that class's namespace, assembly, version and public key token exactly,
''' or loading the type from this string fails.
''' </summary>
Public Class Constants

#Region "Constants"

    ''' <summary>
    ''' The icon file
    ''' </summary>
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.sharepoint_destination.ico"

    ''' <summary>
    ''' The type name for the UI.
    ''' </summary>
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.SharepointDestination.UI.SharepointDestinationUI,ZENMEFEN.TaskFactory120.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

#End Region

End Class
End Namespace
