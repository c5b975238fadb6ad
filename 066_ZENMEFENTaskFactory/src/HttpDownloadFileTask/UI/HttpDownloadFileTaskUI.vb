' Serves as the SSIS designer entry point for the HTTP download task's editor. Initialize stores
' the task host and service provider, looks up the connection and variable services, and takes the
' connection collection from the connection service. GetView then passes all five stored values to
' a new editor form, so Initialize has to run before GetView. Delete and New are empty.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace HttpDownloadFileTask.UI
Public Class HttpDownloadFileTaskUI
    Implements IDtsTaskUI

    Private m_taskHost As TaskHost
    Private m_connections As Connections
    Private m_serviceProvider As IServiceProvider
    Private m_connectionService As IDtsConnectionService
    Private m_variableDispenser As IDtsVariableService

    Public Sub Delete(parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete

    End Sub

    Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView
        ' A new form is built on each call, and all of them share the values Initialize stored.
        Return New HttpDownloadFileTaskForm(m_taskHost, m_connections, m_serviceProvider, m_connectionService, m_variableDispenser)
    End Function

    Public Sub Initialize(taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize
        m_taskHost = taskHost
        m_serviceProvider = serviceProvider
        Dim connectionService As IDtsConnectionService
        connectionService = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
        m_variableDispenser = TryCast(m_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
        m_connectionService = connectionService
        ' The same service object is cast to its base service interface to read the package's
        ' connections.
        m_connections = CType(connectionService, IDtsConnectionBaseService).GetConnections
    End Sub

    Public Sub [New](parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.New

    End Sub


End Class
End Namespace ' ZENMEFEN.TaskFactory.HttpDownloadFileTask.UI
