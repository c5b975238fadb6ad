' Provides the design-time editor for a task that deletes email messages. Initialize caches the
' task host, the service provider, the connection and variable services, and the package
' connections. GetView hands all of them to a new EmailSourceDeleteMessageForm, so Initialize has
' to run before GetView. Delete and New do nothing.
Imports Microsoft.SqlServer.Dts.Runtime
Imports IDTSConnectionService = Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService

Namespace EmailSourceDeleteMessageTask.UI

    Public Class EmailSourceDeleteMessageTaskUI

        Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI

#Region "Member Variables"

        Private _taskHost As TaskHost
        Private _connections As Connections
        Private _serviceProvider As IServiceProvider
        Private _connectionService As IDTSConnectionService
        Private _dtsVariableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService

#End Region

#Region "Implementation"

        Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete

        End Sub

        Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView

            ' A fresh form is built on each call, and every form shares the state cached by
            ' Initialize.
            Return New EmailSourceDeleteMessageForm(_taskHost, _connections, _serviceProvider, _connectionService, _dtsVariableService)

        End Function

        Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize

            Me._taskHost = taskHost
            Me._serviceProvider = serviceProvider

            ' TryCast gives Nothing for a missing service. The variable service is passed on to
            ' the form even when it is Nothing, while the connection service is used at once to
            ' read the connections.
            Dim connSvc As IDTSConnectionService = TryCast(serviceProvider.GetService(GetType(IDTSConnectionService)), IDTSConnectionService)
            _dtsVariableService = TryCast(_serviceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)

            Me._connectionService = connSvc
            Me._connections = connSvc.GetConnections()

        End Sub

        Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.New

        End Sub

#End Region

    End Class

End Namespace
