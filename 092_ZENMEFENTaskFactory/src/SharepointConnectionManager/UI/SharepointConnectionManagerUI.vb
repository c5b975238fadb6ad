#Region "Imports"
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Design
#End Region
Namespace SharepointConnectionManager.UI
''' <summary>
''' Provides the design-time editing UI for an SSIS connection manager. Initialize must run first:
''' it stores the connection manager and service provider that New and Edit later hand to a modal
''' SharePointConnectionForm through EditConnection. New skips the dialog while a paste is in
''' progress. Each method returns True only when a paste is active or the user closes the form with
''' OK.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Class SharepointConnectionManagerUI
    Implements IDtsConnectionManagerUI
#Region "Private variables"

    Private mConnectionManager As ConnectionManager
    ''' <summary>
    ''' New calls GetService on this without a null check, so calling New before Initialize throws.
    ''' </summary>
    Private mServiceProvider As IServiceProvider

#End Region
#Region "Public Methods"
    Public Sub Delete(ByVal parentWindow As IWin32Window) Implements IDtsConnectionManagerUI.Delete

    End Sub

    ''' <summary>
    ''' The connectionUIArg argument is ignored; editing and creating open the same form.
    ''' </summary>
    Public Function Edit(ByVal parentWindow As IWin32Window, ByVal connections As Connections, ByVal connectionUIArg As ConnectionManagerUIArgs) As Boolean Implements IDtsConnectionManagerUI.Edit
        Return EditConnection(parentWindow, connections)
    End Function

    Public Sub Initialize(ByVal connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal serviceProvider As System.IServiceProvider) Implements IDtsConnectionManagerUI.Initialize
        mConnectionManager = connectionManager
        mServiceProvider = serviceProvider
    End Sub

    Public Function [New](ByVal parentWindow As IWin32Window, ByVal connections As Connections, ByVal connectionUIArg As ConnectionManagerUIArgs) As Boolean Implements IDtsConnectionManagerUI.New
        ' If the service is unavailable, svc is Nothing and the dialog is shown as usual.
        Dim svc As IDtsClipboardService = CType(mServiceProvider.GetService(GetType(IDtsClipboardService)), IDtsClipboardService)
        If svc IsNot Nothing AndAlso svc.IsPasteActive Then
            ' During a paste, True accepts the connection without showing the form.
            Return True
        Else
            Return EditConnection(parentWindow, connections)
        End If
    End Function

#End Region

#Region "Private Methods"

    Private Function EditConnection(ByVal parentWindow As IWin32Window, ByVal connections As Connections) As Boolean
        Dim result As Boolean
        ' Using disposes the form even if ShowDialog throws.
        Using dialog As New SharePointConnectionForm()
            dialog.Initialize(mConnectionManager, mServiceProvider, connections)
            ' Cancel or any result other than OK yields False.
            result = (dialog.ShowDialog(parentWindow) = DialogResult.OK)
        End Using
        Return result
    End Function

#End Region

End Class
End Namespace
