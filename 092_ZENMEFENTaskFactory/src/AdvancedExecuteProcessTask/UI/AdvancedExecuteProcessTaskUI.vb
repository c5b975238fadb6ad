' Supplies the package designer with the editor for this task. Initialize keeps the task host and
' service provider, and takes the connection and variable services from that provider. GetView
' passes all of these into a new AdvancedExecuteProcessForm, so Initialize has to run first.
' Delete and New do nothing.
Imports System.Data.OleDb
Imports System.Drawing.Design
Imports System.Xml.Serialization

Imports DTSRuntime = Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design

Imports ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask.UI
Imports ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask


Namespace AdvancedExecuteProcessTask.UI


    Public Class AdvancedExecuteProcessTaskUI
        Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI

        Private _taskHost As DTSRuntime.TaskHost
        Private _connections As DTSRuntime.Connections
        Private _serviceProvider As IServiceProvider
        Private _connectionService As IDtsConnectionService
        Private _dtsVariableService As IDtsVariableService

        Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete

        End Sub

        Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView

            ' Each call builds a fresh form from the stored fields; no form instance is kept or
            ' reused.
            Return New AdvancedExecuteProcessForm(_taskHost, _connections, _serviceProvider, _connectionService, _dtsVariableService)

        End Function

        Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize

            _taskHost = taskHost
            _serviceProvider = serviceProvider

            Dim connMan As IDtsConnectionService = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

            ' TryCast yields Nothing rather than throwing when the provider lacks this service,
            ' and that Nothing goes straight to the form.
            _dtsVariableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)

            _connectionService = connMan
            ' The form gets both the service and this collection.
            _connections = connMan.GetConnections()

        End Sub

        Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.[New]


        End Sub


        Public Sub New()


        End Sub


    End Class

End Namespace
