' Supplies the design-time editor for the compression task. Initialize keeps the task host and
' service provider, looks up the connection and variable services, and reads the package
' connections. GetView then hands all five to a new CompressionTaskForm. Initialize must run
' before GetView, or the form gets Nothing for each value. Delete and New take no action.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports System.Windows.Forms

Namespace CompressionTask.UI
    Public Class CompressionTaskUI

        Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI

        Private mTaskHost As TaskHost

        Private mConnections As Connections

        Private mServiceProvider As IServiceProvider

        Private mConnectionService As IDtsConnectionService

        Private mVariableService As IDtsVariableService


        ' Methods
        Public Sub Delete(ByVal parentWindow As IWin32Window) Implements IDtsTaskUI.Delete
        End Sub

        Public Function GetView() As ContainerControl Implements IDtsTaskUI.GetView

            Return New CompressionTaskForm(Me.mTaskHost, Me.mConnections, Me.mServiceProvider, Me.mConnectionService, Me.mVariableService)
        End Function

        Public Sub Initialize(ByVal taskHost As TaskHost, ByVal serviceProvider As IServiceProvider) Implements IDtsTaskUI.Initialize
            Me.mTaskHost = taskHost
            Me.mServiceProvider = serviceProvider
            Me.mConnectionService = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
            Me.mVariableService = TryCast(Me.mServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
            ' Needs a connection service from the provider: if TryCast above gave Nothing,
            ' GetConnections is called on Nothing and throws.
            Me.mConnections = DirectCast(Me.mConnectionService, IDtsConnectionBaseService).GetConnections()
        End Sub

        Public Sub [New](ByVal parentWindow As IWin32Window) Implements IDtsTaskUI.New
        End Sub


    End Class
End Namespace
