#Region " Imports "

Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Windows.Forms
Imports System

#End Region

Namespace AdvancedEmailTask.UI

    ''' <summary>
    ''' Designer-side editor of the Advanced Email and SMS task, the class its UITypeName names. Like the other task
    ''' editors it keeps the task host and the designer's services, and GetView builds the form from them.
    ''' </summary>
    Public Class AdvancedEmailUI

        Implements IDtsTaskUI

#Region " Members "

        Dim DataTaskHost As TaskHost

        Dim DataConnections As Connections

        Dim DataServiceProvider As IServiceProvider

        Dim DtsConnectionService As IDtsConnectionService

        Dim DTSVariableService As IDtsVariableService

#End Region

#Region " Interface "

        Public Sub Delete(ByVal parentWindow As IWin32Window) Implements IDtsTaskUI.Delete

        End Sub

        ''' <summary>
        ''' Each call builds a new form from the values stored by Initialize, so Initialize must run
        ''' first.
        ''' </summary>
        Public Function GetView() As ContainerControl Implements IDtsTaskUI.GetView

            Return New AdvancedEmailForm(DataTaskHost, DataConnections, DataServiceProvider, DtsConnectionService, DTSVariableService)
        End Function

        ''' <summary>
        ''' The host must supply IDtsConnectionService, because GetConnections is called on it
        ''' directly. The variable service may be Nothing and is passed on to the form as is.
        ''' </summary>
        Public Sub Initialize(ByVal taskHost As TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements IDtsTaskUI.Initialize

            DataTaskHost = taskHost
            DataServiceProvider = serviceProvider
            DtsConnectionService = TryCast(serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
            DTSVariableService = TryCast(DataServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
            DataConnections = DtsConnectionService.GetConnections()

        End Sub

        Public Sub [New](ByVal parentWindow As IWin32Window) Implements IDtsTaskUI.New

        End Sub

#End Region

    End Class

End Namespace
