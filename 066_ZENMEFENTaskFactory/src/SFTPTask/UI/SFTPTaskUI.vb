' Supplies the designer-side editor for the SFTP task. Initialize stores the task host, the
' service provider, the connection and variable services, and the connection collection. GetView
' later passes those stored values to a new SFTPTaskForm, so Initialize must run first.
Option Strict On
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Windows.Forms
Imports Microsoft.DataWarehouse.Design
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.Drawing


Namespace SFTPTask.UI
Public Class SFTPTaskUI
    Implements IDtsTaskUI

    ''' <summary>
    ''' These fields are set only in Initialize and stay Nothing until it runs.
    ''' </summary>
    Private moTaskHost As TaskHost
    Private moConnections As Microsoft.SqlServer.Dts.Runtime.Connections
    Private moServiceProvider As IServiceProvider
    Private moConnectionService As IDtsConnectionService
    Private moVariableService As IDtsVariableService

#Region "IDtsTask Methods"

    ''' <summary>
    ''' Removing the task triggers no UI work here.
    ''' </summary>
    Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete
    End Sub

#End Region

    Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView
        ' A new form is built on each call, and every form shares the same stored host and
        ' services.
        Return New SFTPTaskForm(moTaskHost, moConnections, moServiceProvider, moConnectionService, moVariableService)
    End Function

    Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize
        moTaskHost = taskHost
        moServiceProvider = serviceProvider
        Dim oConnectionService As IDtsConnectionService = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

        moVariableService = TryCast(moServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
        moConnectionService = oConnectionService
        ' The connections are fetched once here and reused by every later GetView call.
        moConnections = oConnectionService.GetConnections
    End Sub

    ''' <summary>
    ''' Adding the task shows no dialog.
    ''' </summary>
    Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.New
    End Sub
End Class
End Namespace
