' Supplies the design-time editor for an email connection manager in an SSIS package. The host
' calls Initialize first to hand over the connection manager and service provider, which are kept
' in fields for later calls. New and Edit both end in EditEmailConnection, which opens a modal
' EmailSourceConnectionManagerForm set up with those fields and the package connections. It
' reports success only when the form closes with OK. Delete does nothing.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Design

Namespace EmailConnectionManager.UI
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Class EmailConnectionManagerUI

        Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI

#Region "Members"

        ''' <summary>
        ''' Both fields stay Nothing until Initialize runs, and New reads the service provider
        ''' straight away, so Initialize must come before New or Edit.
        ''' </summary>
        Private mConnectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager
        Private mServiceProvider As IServiceProvider

#End Region

#Region "Interface Implementation"

        Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI.Delete
            'Not Implemented
        End Sub

        Public Function Edit(ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal connectionUIArg As Microsoft.SqlServer.Dts.Runtime.Design.ConnectionManagerUIArgs) As Boolean Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI.Edit
            Return EditEmailConnection(parentWindow, connections)
        End Function

        Public Sub Initialize(ByVal connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI.Initialize
            Me.mConnectionManager = connectionManager
            Me.mServiceProvider = serviceProvider
        End Sub

        Public Function [New](ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal connectionUIArg As Microsoft.SqlServer.Dts.Runtime.Design.ConnectionManagerUIArgs) As Boolean Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI.New
            ' During a paste, the new connection manager is accepted without opening the form; if
            ' the host offers no clipboard service, the dialog is shown as for any other new
            ' connection.
            Dim clipboardService As IDtsClipboardService = Me.mServiceProvider.GetService(GetType(IDtsClipboardService))
            If Not clipboardService Is Nothing AndAlso clipboardService.IsPasteActive Then
                Return True
            End If

            Return EditEmailConnection(parentWindow, connections)
        End Function

#End Region 'Interface Implementation

#Region "Properties"

#End Region

#Region "Methods"

        Private Function EditEmailConnection(ByVal parentWindow As IWin32Window, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections) As Boolean
            ' The form is disposed when the Using block ends, whatever the outcome; any result
            ' other than OK, such as Cancel or closing the window, yields False.
            Using cmf As New EmailSourceConnectionManagerForm
                cmf.Initialize(mConnectionManager, Me.mServiceProvider, connections)
                Return cmf.ShowDialog(parentWindow) = DialogResult.OK
            End Using
        End Function

#End Region

    End Class
End Namespace
