' Connects the SSIS designer to this task's editor. The designer calls Initialize with the task
' host and a service provider, and Initialize stores them together with the package connections
' taken from the connection service. GetView then builds the editor form from that stored state.
' Delete and New do nothing.
Imports System
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace AdvancedExecutePackageTask.UI
    Public Class AdvancedExecutePackageUI
        Implements IDtsTaskUI

        Dim _taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost
        Dim _connections As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService
        Dim _cons As Microsoft.SqlServer.Dts.Runtime.Connections
        Dim _serviceProvider As IServiceProvider

        Public Sub New()

        End Sub
        Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete
        End Sub
        Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView
            ' A new form is built on every call from the fields set in Initialize, so Initialize
            ' has to run first.
            Return New AdvancedExecutePackageForm(_taskHost, _cons, _serviceProvider)
        End Function
        Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize
            _taskHost = taskHost
            _connections = CType(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
            _cons = CType(_connections, IDtsConnectionBaseService).GetConnections()
            _serviceProvider = serviceProvider
        End Sub
        Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.[New]

        End Sub

    End Class

End Namespace
