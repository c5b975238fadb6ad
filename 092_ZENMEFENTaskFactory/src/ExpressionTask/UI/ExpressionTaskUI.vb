' Connects the expression task to the package designer. Initialize must run before GetView: it
' stores the task host and service provider and fetches the connection and variable services.
' GetView then builds a new editor form from those stored values.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports System.Windows.Forms


Namespace ExpressionTask.UI
Public Class ExpressionTaskUI
    Implements IDtsTaskUI
#Region "Private Variables"
    Private _taskHost As TaskHost
    Private _connections As Connections
    Private _serviceProvider As IServiceProvider
    Private _connectionService As IDtsConnectionService
    Private _dtsVariableService As IDtsVariableService
#End Region

#Region "IDtsTaskUI Members"
#Region "Load/Unload Task UI Methods"

    Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements IDtsTaskUI.New

    End Sub


    Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements IDtsTaskUI.Delete

    End Sub
#End Region

    Public Function GetView() As System.Windows.Forms.ContainerControl Implements IDtsTaskUI.GetView
        ' A new form is built on each call, using the values captured by the last Initialize.
        Return New ExpressionTaskForm(Me._taskHost, Me._connections, Me._serviceProvider, Me._connectionService, Me._dtsVariableService)

    End Function

    Public Sub Initialize(ByVal taskHost As TaskHost, ByVal serviceProvider As IServiceProvider) Implements IDtsTaskUI.Initialize
        _taskHost = taskHost
        _serviceProvider = serviceProvider
        ' TryCast yields Nothing when the service is missing or of another type. The
        ' GetConnections call below depends on this service being present.
        Dim connectionService As IDtsConnectionService = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
        _dtsVariableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)

        _connectionService = connectionService
        _connections = connectionService.GetConnections()

    End Sub
#End Region
End Class
End Namespace
