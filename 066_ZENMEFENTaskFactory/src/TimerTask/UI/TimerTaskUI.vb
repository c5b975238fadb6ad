' Supplies the SSIS designer with the editor for a timer task. Initialize stores the task host and
' service provider, takes the connection and variable services from that provider, and caches the
' package's connections. GetView then passes all five stored values to a new TimerTaskForm, so
' Initialize must run before GetView.
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Runtime

Namespace TimerTask.UI
    Public Class TimerTaskUI
        Implements IDtsTaskUI
        Dim CurrentTaskHost As TaskHost
        Dim Connections As Connections
        Dim VariableDispenser As IServiceProvider
        Dim ConnectionService As IDtsConnectionService
        Dim VariableService As IDtsVariableService

        ''' <summary>
        ''' Delete and New are empty, so adding or removing the task needs no extra designer step
        ''' here.
        ''' </summary>
        Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete

        End Sub

        Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView
            ' Each call builds a fresh form, and this class keeps no reference to it.
            Return New TimerTaskForm(CurrentTaskHost, Connections, VariableDispenser, ConnectionService, VariableService)
        End Function

        Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize
            CurrentTaskHost = taskHost
            VariableDispenser = serviceProvider

            Dim srvConn As IDtsConnectionService = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
            VariableService = TryCast(VariableDispenser.GetService(GetType(IDtsVariableService)), IDtsVariableService)

            ConnectionService = srvConn
            Connections = srvConn.GetConnections
        End Sub

        Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.New

        End Sub
    End Class
End Namespace
