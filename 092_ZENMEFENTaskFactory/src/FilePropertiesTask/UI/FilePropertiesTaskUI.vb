' Supplies the SSIS designer's editor for the File Properties task. Initialize stores the task
' host and service provider, looks up the connection and variable services, and reads the
' package's connection collection. GetView then passes those five stored values into a new
' FilePropertiesForm, so Initialize must run before GetView or the form receives Nothing. Delete
' and New do nothing.
Imports Microsoft.SqlServer.Dts.Runtime
Imports DevExpress.XtraEditors
Namespace FilePropertiesTask.UI
Public Class FilePropertiesTaskUI
    Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI


#Region "Declarations"
    
    Private _taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost
    Private _connections As Microsoft.SqlServer.Dts.Runtime.Connections
    Private _serviceProvider As System.IServiceProvider
    Private _connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService
    Private _dtsVariableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService

#End Region


#Region "IDtsTaskUI Methods"
    Public Sub New()
    End Sub

    Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Runtime.Design.IDtsTaskUI.Delete

    End Sub

    Public Function GetView() As System.Windows.Forms.ContainerControl Implements Runtime.Design.IDtsTaskUI.GetView

        ' A new form is built on each call and reads only what Initialize stored.
        Return New FilePropertiesForm(_taskHost, _connections, _serviceProvider, _connectionService, _dtsVariableService)

    End Function


    Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Runtime.Design.IDtsTaskUI.Initialize
        _taskHost = taskHost
        _serviceProvider = serviceProvider

        ' The connection service is required, since GetConnections is called on it below without a
        ' check.
        Dim connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(serviceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)

        ' If the provider lacks a variable service, TryCast leaves Nothing, and that is stored and
        ' handed to the form as is.
        _dtsVariableService = TryCast(_serviceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)

        _connectionService = connectionService
        _connections = connectionService.GetConnections()

    End Sub

    Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Runtime.Design.IDtsTaskUI.New

    End Sub

#End Region


End Class
End Namespace
