' Supplies the SSIS designer with the editing dialog for this task. Initialize stores the task
' host and the service provider, takes the connection and variable services from that provider,
' and reads the package connections. GetView later passes all of these to a new form, so
' Initialize has to run first.
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Runtime
Namespace AdvancedExecuteProcessTask.UI
Public Class AdvancedExecuteProcessTaskUI
    Implements IDtsTaskUI

#Region " Class variables "

    Private m_node As Microsoft.SqlServer.Dts.Runtime.TaskHost 'TaskHost
    Private taskConns As Microsoft.SqlServer.Dts.Runtime.Connections 'Connections
    Private m_serviceprovider As System.IServiceProvider  'IServiceProvider
    Private m_cs As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService 'IDtsConnectionService
    Private m_vs As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService  'IDtsVariableService

#End Region

    Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements IDtsTaskUI.Delete
    End Sub

    Public Function GetView() As System.Windows.Forms.ContainerControl Implements IDtsTaskUI.GetView
        ' A new form is built on each call from the values Initialize stored; before Initialize
        ' runs, every argument is Nothing.
        Return New AdvancedExecuteProcessForm(m_node, taskConns, m_serviceprovider, m_cs, m_vs)
    End Function

    Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements IDtsTaskUI.Initialize
        Me.m_node = taskHost
        Me.m_serviceprovider = serviceProvider
        ' TryCast gives Nothing instead of throwing when the provider returns no matching service.
        Me.m_cs = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
        Me.m_vs = TryCast(Me.m_serviceprovider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
        ' Get connections from the package
        Me.taskConns = CType(Me.m_cs, IDtsConnectionService).GetConnections
    End Sub

    ''' <summary>
    ''' The name is bracketed because New is a Visual Basic keyword; this interface hook does
    ''' nothing, like Delete.
    ''' </summary>
    Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements IDtsTaskUI.New
    End Sub

End Class
End Namespace
