' Supplies the design-time editor for a file properties task. The host calls Initialize with the
' task host and a service provider, which caches the connection and variable services and the
' package's connection collection. GetView then passes all of these to a new FilePropertiesForm,
' so Initialize must run before GetView. The New and Delete hooks take no action.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace FilePropertiesTask.UI
Public Class FilePropertiesTaskUI
    Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI

    Private _taskHost As TaskHost
    Private _connections As Microsoft.SqlServer.Dts.Runtime.Connections
    Private _serviceProvider As IServiceProvider
    Private _connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService
    Private _variableDispenser As IDtsVariableService

    Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize
        _taskHost = taskHost
        _serviceProvider = serviceProvider
        ' The connection service is cast to its base interface to read the connection collection,
        ' so the provider must supply it for Initialize to complete.
        Dim connectionService As IDtsConnectionService = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
        _variableDispenser = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
        _connectionService = connectionService
        _connections = CType(connectionService, IDtsConnectionBaseService).GetConnections()
    End Sub

    Public Sub New()
    End Sub

    Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView
        ' Each call builds a new form from the values Initialize cached.
        Return New FilePropertiesForm(_taskHost, _connections, _serviceProvider, _connectionService, _variableDispenser)
    End Function

    Public Sub [New](parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.New

    End Sub

    Public Sub Delete(parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete

    End Sub
End Class
End Namespace
