' Supplies the SSIS designer UI for the timer task. The designer is expected to call Initialize
' first, which stores the task host and service provider and reads the connection service,
' variable service and the package's connections into fields. GetView then passes all five to a
' new TimerTaskForm. Delete and New do nothing.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace TimerTask.UI
Public Class TimerTaskUI : Implements IDtsTaskUI

#Region "Class Variables"

    Private _taskHost As TaskHost
    Private _connections As Connections
    Private _serviceProvider As IServiceProvider
    Private _connectionService As IDtsConnectionService
    Private _dtsVariableService As IDtsVariableService

#End Region

#Region "IDTSTaskUI Implementation"

    Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete
        ' Probably where we could do cleanup.
    End Sub

    Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView

        ' A fresh form is built on each call. If Initialize has not run yet, every argument passed
        ' here is Nothing.
        Return New TimerTaskForm(_TaskHost, _connections, _serviceProvider, _connectionService, _dtsVariableService)

    End Function

    Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize
        'Receive references.
        _TaskHost = taskHost
        _serviceProvider = serviceProvider

        ' The provider must supply IDtsConnectionService, because its result is used below to read
        ' the package connections with no Nothing check.
        Dim connections As IDtsConnectionService = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
        _dtsVariableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)

        ' Assign services to local variables.
        _connectionService = connections

        ' Get connections from the package.
        _connections = connections.GetConnections()

    End Sub

    Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.New
        ' Creating a new task. Validate? Nothing to validate.
    End Sub

#End Region

End Class
End Namespace
