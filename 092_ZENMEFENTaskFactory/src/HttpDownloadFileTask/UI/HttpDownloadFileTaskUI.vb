' Connects the package designer to the HTTP download task's editor form. The designer calls
' Initialize first. Initialize stores the task host and service provider and resolves the
' connection and variable services. GetView later builds a fresh form from those stored values on
' each call. If GetView runs before Initialize, every argument given to the form is Nothing. New
' and Delete take no action.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace HttpDownloadFileTask.UI

    Public Class HttpDownloadFileTaskUI
        Implements IDtsTaskUI

#Region " Local variables "

        ''' <summary>
        ''' This field is set only in Initialize and is read by GetView.
        ''' </summary>
        Private _taskHost As TaskHost

        Private _connections As Connections

        Private _serviceProvider As IServiceProvider

        Private _connectionService As IDtsConnectionService
        Private _dtsVariableService As IDtsVariableService

#End Region

#Region " Constructor Methods "

        Sub New()

        End Sub

#End Region

#Region " Public Methods "

        Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView
            Dim form As HttpDownloadFileTaskForm
            ' A new form is created on every call, so no editor state is kept between openings.
            form = New HttpDownloadFileTaskForm(Me._taskHost, Me._connections, Me._serviceProvider, Me._connectionService, Me._dtsVariableService)
            Return form
        End Function

        Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize
            Me._taskHost = taskHost
            Me._serviceProvider = serviceProvider
            ' resolve connection service
            Dim connService As IDtsConnectionService
            ' TryCast returns Nothing instead of throwing when the provider lacks the service or
            ' returns another type.
            connService = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
            ' The variable service may be Nothing and is handed to the form unchecked.
            Me._dtsVariableService = TryCast(Me._serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
            _connectionService = connService
            'resolve connection manager
            Me._connections = connService.GetConnections()
        End Sub

        ''' <summary>
        ''' The brackets let the IDtsTaskUI member named after the New keyword be declared.
        ''' </summary>
        Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.New

        End Sub

        Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete

        End Sub

#End Region

    End Class
End Namespace
