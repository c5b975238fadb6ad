' Supplies the design-time editing dialog for a SalesForce connection manager. The host calls
' Initialize first to store the connection manager and service provider. It then calls New or
' Edit, and both open SalesForceConnectionForm through EditConnection, so the stored references
' must already be set. New skips the form while a clipboard paste is active, and Delete does
' nothing.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.SFTP
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace SalesForceConnectionManager.UI

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Class SalesForceConnectionManagerUI
        Implements IDtsConnectionManagerUI

        ''' <summary>
        ''' Both fields are assigned only in Initialize, and EditConnection and New read them
        ''' without checks.
        ''' </summary>
        Private mConnectionManager As ConnectionManager
        Private mServiceProvider As IServiceProvider

        Private Function EditConnection(ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal connections As Connections) As Boolean
            Dim res As Boolean = False
            ' The Using block disposes the form once the dialog closes, whatever the user chose.
            Using dlg As New SalesForceConnectionForm
                dlg.Initialize(mConnectionManager, mServiceProvider, connections)
                ' Only an OK close yields True; Cancel or closing the window yields False.
                res = dlg.ShowDialog(parentWindow) = DialogResult.OK
            End Using
            Return res
        End Function

        ''' <summary>
        ''' Deletion needs no extra work because this class keeps nothing beyond the two references
        ''' from Initialize.
        ''' </summary>
        Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI.Delete

        End Sub

        Public Function Edit(ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal connectionUIArg As Microsoft.SqlServer.Dts.Runtime.Design.ConnectionManagerUIArgs) As Boolean Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI.Edit

            ' The connectionUIArg argument is ignored, so editing and creating open the same form.
            Return EditConnection(parentWindow, connections)

        End Function

        Public Sub Initialize(ByVal connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI.Initialize
            mConnectionManager = connectionManager
            mServiceProvider = serviceProvider
        End Sub

        Public Function [New](ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal connectionUIArg As Microsoft.SqlServer.Dts.Runtime.Design.ConnectionManagerUIArgs) As Boolean Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI.New
            ' The service provider may not offer a clipboard service, so the result can be Nothing
            ' and is checked before use.
            Dim clipboardSvc As Microsoft.SqlServer.Dts.Design.IDtsClipboardService = CType(Me.mServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Design.IDtsClipboardService)), Microsoft.SqlServer.Dts.Design.IDtsClipboardService)
            ' During a paste, the pasted connection manager is accepted as it is, and no form is
            ' shown.
            If (Not clipboardSvc Is Nothing) AndAlso clipboardSvc.IsPasteActive Then
                Return True
            Else
                Return EditConnection(parentWindow, connections)
            End If

        End Function

    End Class

End Namespace
