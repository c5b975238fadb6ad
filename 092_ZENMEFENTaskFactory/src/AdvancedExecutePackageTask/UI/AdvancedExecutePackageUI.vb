Imports System.Windows.Forms
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace AdvancedExecutePackageTask.UI

    Public Class AdvancedExecutePackageUI
        Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI

        Private _taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost
        Dim cnnService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService
        Dim connections As Microsoft.SqlServer.Dts.Runtime.Connections
        Dim _serviceProvider As IServiceProvider

        ''' <summary>
        ''' Does nothing: deleting the task needs no extra work from this UI.
        ''' </summary>
        Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete
        End Sub

        ''' <summary>
        ''' Must run after Initialize, otherwise the form receives Nothing for the host, connections
        ''' and service provider.
        ''' </summary>
        Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView
            ' Each call builds a new form, and every form gets the same stored host, connections
            ' collection and service provider.
            Return New AdvancedExecutePackageForm(_taskHost, connections, _serviceProvider)
        End Function

        ''' <summary>
        ''' Stores the host and service provider, and takes the connections once, so later GetView
        ''' calls reuse that snapshot.
        ''' </summary>
        Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize
            _taskHost = taskHost
            ' The service provider has to supply an IDtsConnectionService, because the next line
            ' calls it straight away.
            cnnService = CType(serviceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)
            connections = cnnService.GetConnections()
            _serviceProvider = serviceProvider
        End Sub

        ''' <summary>
        ''' Does nothing: a newly added task needs no setup from this UI.
        ''' </summary>
        Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.[New]
        End Sub

    End Class
End Namespace
