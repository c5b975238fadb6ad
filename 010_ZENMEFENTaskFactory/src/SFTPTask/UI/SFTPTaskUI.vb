' Connects the Integration Services designer to the SFTP task's editor form. Initialize stores the
' task host and fetches the connection and variable services from the supplied provider, then
' caches the package connections. GetView passes all of these to a new SFTPTaskForm, so Initialize
' must run first. Delete and New do nothing.
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports ZENMEFEN.TaskFactory.SFTPTask

Namespace SFTPTask.UI
Public Class SFTPTaskUI
    Implements IDtsTaskUI

#Region "Global Variables"
    ''' <summary>
    ''' Set only by Initialize and read only by GetView.
    ''' </summary>
    Private _taskHost As TaskHost
    Private _connections As Connections
    Private _serviceProvider As IServiceProvider
    Private _connectionService As IDtsConnectionService
    Private _dtsVariableService As IDtsVariableService

#End Region

#Region "Interface Methods Implementation"
    Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete
        'Not implementing this method at this time
    End Sub

    Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView
        ' Each call builds a fresh form; before Initialize runs, every argument is still Nothing.
        Return New SFTPTaskForm(_taskHost, _connections, _serviceProvider, _connectionService, _dtsVariableService)
    End Function

    Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize
        'Assign global variables
        _taskHost = taskHost
        _serviceProvider = serviceProvider
        ' TryCast yields Nothing rather than throwing when the provider returns no service of this
        ' type.
        _connectionService = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
        _dtsVariableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
        ' The collection is read once here, and every form later created by GetView gets this same
        ' reference.
        _connections = _connectionService.GetConnections()
    End Sub

    Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.[New]
        'Not implementing this method at this time
    End Sub
#End Region
End Class
End Namespace
