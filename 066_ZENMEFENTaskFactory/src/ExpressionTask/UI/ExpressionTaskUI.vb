' Connects the expression task to the package designer. Initialize caches the task host and
' service provider, resolves the connection and variable services, and reads the package
' connections. GetView passes those cached values into a new ExpressionTaskForm, so it relies on
' Initialize having run first.
Imports Microsoft.SqlServer.Dts.Runtime

Namespace ExpressionTask.UI
    Public Class ExpressionTaskUI
        Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI

#Region " Variables "
        Dim taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost
        Dim connections As Microsoft.SqlServer.Dts.Runtime.Connections
        Dim serviceProvider As System.IServiceProvider
        Dim connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService
        Dim variableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService
#End Region '-- Variables

#Region " IDtsTaskUI Members "

        Public Sub [Delete](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete

        End Sub

        Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView
            ' A new form is built on each call, so no editor state is kept between views.
            Return New ExpressionTaskForm(taskHost, connections, serviceProvider, connectionService, variableService)
        End Function

        Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize
            Me.taskHost = taskHost
            Me.serviceProvider = serviceProvider
            ' TryCast yields Nothing when the provider has no connection service, and the
            ' GetConnections call below then throws NullReferenceException.
            Dim svc As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(serviceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)
            variableService = TryCast(Me.serviceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)
            Me.connectionService = svc
            ' Connections are read once here, and the same collection is reused by every form that
            ' GetView creates.
            Me.connections = svc.GetConnections()
        End Sub

        Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.New

        End Sub

#End Region '-- IDtsTaskUI Members
    End Class
End Namespace
