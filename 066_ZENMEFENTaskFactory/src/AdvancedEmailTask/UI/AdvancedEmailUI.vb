Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Runtime

Namespace AdvancedEmailTask.UI
    ''' <summary>
    ''' Designer-side editor of the Advanced Email and SMS task, the class its UITypeName names. Like the other task
    ''' editors it keeps the task host and the designer's services, and GetView builds the form from them.
    ''' </summary>
    Public Class AdvancedEmailUI
        Implements IDtsTaskUI
        Dim CurrentTaskHost As TaskHost
        Dim Connections As Connections
        Dim ServiceProvider As IServiceProvider

        Public Sub Delete(ByVal parentWindow As IWin32Window) Implements IDtsTaskUI.Delete
        End Sub

        Public Function GetView() As ContainerControl Implements IDtsTaskUI.GetView
            Return New AdvancedEmailForm(CurrentTaskHost, Connections)
        End Function

        Public Sub Initialize(ByVal taskHost As TaskHost, ByVal serviceProvider As IServiceProvider) Implements IDtsTaskUI.Initialize
            CurrentTaskHost = taskHost
            Me.ServiceProvider = serviceProvider
            Connections = DirectCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService).GetConnections()
        End Sub

        Public Sub [New](ByVal parentWindow As IWin32Window) Implements IDtsTaskUI.New
        End Sub
    End Class
End Namespace
