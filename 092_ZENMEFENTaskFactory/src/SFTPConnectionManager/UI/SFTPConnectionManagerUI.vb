' Connects the SSIS designer to a modal editing form for an SFTP connection manager. The designer
' calls Initialize first to hand over the connection manager and service provider. It then calls
' New or Edit, and both open SFTPConnectionManagerForm and report whether the user accepted it.
' Initialize must run before New or Edit, because New reads the stored service provider and the
' form receives both stored objects. Delete does nothing.
Imports System.ComponentModel
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Design

Namespace SFTPConnectionManager.UI
<EditorBrowsable(EditorBrowsableState.Never)> _
Public Class SFTPConnectionManagerUI
    Implements IDtsConnectionManagerUI

    Private mConnectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager
    ''' <summary>
    ''' Looked up in New to find the designer's clipboard service, and passed on to the form.
    ''' </summary>
    Private mServiceProvider As IServiceProvider

    Public Sub New()
    End Sub

    Public Sub Delete(ByVal parentWindow As IWin32Window) Implements IDtsConnectionManagerUI.Delete
    End Sub

    Public Function Edit(ByVal parentWindow As IWin32Window, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal connectionUIArg As ConnectionManagerUIArgs) As Boolean Implements IDtsConnectionManagerUI.Edit
        Return EditSFTPConnection(parentWindow, connections)
    End Function

    Public Sub Initialize(ByVal connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal serviceProvider As IServiceProvider) Implements IDtsConnectionManagerUI.Initialize
        mConnectionManager = connectionManager
        mServiceProvider = serviceProvider
    End Sub

    Public Function [New](ByVal parentWindow As IWin32Window, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal connectionUIArg As ConnectionManagerUIArgs) As Boolean Implements IDtsConnectionManagerUI.[New]
        Dim result As Boolean
        Dim clipboardService As IDtsClipboardService = CType(mServiceProvider.GetService(GetType(IDtsClipboardService)), IDtsClipboardService)
        ' During a paste the copied connection is kept as it is, so True is returned without
        ' showing the form.
        If clipboardService IsNot Nothing AndAlso clipboardService.IsPasteActive Then
            result = True
        Else
            result = EditSFTPConnection(parentWindow, connections)
        End If
        Return result
    End Function

    Private Function EditSFTPConnection(ByVal parentWindow As IWin32Window, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections) As Boolean
        Dim result As Boolean
        Using connectionForm As New SFTPConnectionManagerForm()
            connectionForm.Initialize(mConnectionManager, mServiceProvider, connections)
            ' True only when the form closes with OK; any other close reports False, and Using
            ' disposes the form either way.
            result = CType(connectionForm, Form).ShowDialog(parentWindow) = DialogResult.OK
        End Using
        Return result
    End Function

End Class
End Namespace
