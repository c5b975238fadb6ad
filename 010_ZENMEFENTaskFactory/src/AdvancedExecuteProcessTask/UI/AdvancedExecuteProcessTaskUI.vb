' Supplies the designer view for an SSIS task. Initialize keeps the task host and service
' provider, and asks the provider for the connection and variable services. It also reads the
' package connections once and keeps them. GetView hands all five stored values to a new
' AdvancedExecuteProcessForm, so Initialize must run before it. Delete and New do nothing.
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.DataWarehouse.Interfaces.UI

Namespace AdvancedExecuteProcessTask.UI
    Public Class AdvancedExecuteProcessTaskUI
        Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI
#Region "Class Variables"

        Private _taskHost As TaskHost
        Private _connections As Connections
        Private _serviceProvider As IServiceProvider
        Private _connectionService As IDtsConnectionService
        Private _dtsVariableService As IDtsVariableService

#End Region

#Region "Constructor"

        Public Sub New()

        End Sub

#End Region

#Region "IDtsTaskUI Implementation"

        Public Sub Delete(ByVal parentWindow As IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete

        End Sub


        Public Function GetView() As ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView

            ' A fresh form is built on every call, and each one receives the same stored host,
            ' connections and services.
            Dim asem As New AdvancedExecuteProcessForm(_taskHost, _connections, _serviceProvider, _connectionService, _dtsVariableService)
            Return asem

        End Function


        Public Sub Initialize(ByVal taskHost As TaskHost, ByVal serviceProvider As IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize

            _taskHost = taskHost
            _serviceProvider = serviceProvider

            ' TryCast returns Nothing when the provider does not offer the service, instead of
            ' throwing.
            Dim cs As IDtsConnectionService = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

            _dtsVariableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)

            _connectionService = cs
            ' The connection collection is fetched once here and reused for every later form.
            _connections = cs.GetConnections

        End Sub


        Public Sub [New](ByVal parentWindow As IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.New

        End Sub

#End Region
    End Class
End Namespace
