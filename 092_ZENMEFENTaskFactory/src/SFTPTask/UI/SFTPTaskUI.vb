' Provides the SSIS designer editor for the task. Initialize stores the task host and gets the
' connection and variable services from the service provider. GetView later passes these stored
' objects to a new SFTPTaskForm. Initialize must run before GetView, or the form receives Nothing.
Imports System
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Windows.Forms

Namespace SFTPTask.UI
    Public Class SFTPTaskUI
        Implements IDtsTaskUI

        Private _taskHost As TaskHost
        Private _connections As Connections
        Private _serviceProvider As System.IServiceProvider
        Private _connectionService As IDtsConnectionService
        Private _dtsVariableService As IDtsVariableService

#Region "IDtsTaskUI interface"
        ''' <summary>
        ''' Empty body, so deleting the task in the designer runs no extra logic here.
        ''' </summary>
        Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete

        End Sub
        Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView

            ' A new form is built on each call, so no form state carries between views.
            Return New SFTPTaskForm(_taskHost, _connections, _serviceProvider, _connectionService, _dtsVariableService)
        End Function

        Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize
            _taskHost = taskHost
            _serviceProvider = serviceProvider

            ' TryCast returns Nothing if the service is missing, which makes GetConnections throw,
            ' while a missing variable service is simply stored as Nothing.
            Dim connectionService = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
            _dtsVariableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
            _connectionService = connectionService
            _connections = connectionService.GetConnections()
        End Sub

        Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.New

        End Sub
#End Region
    End Class
End Namespace
