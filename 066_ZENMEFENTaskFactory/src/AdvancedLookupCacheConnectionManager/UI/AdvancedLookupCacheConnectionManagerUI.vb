' Connects the SSIS designer's connection manager hooks to a modal editing form. Initialize must
' run first, because New reads the stored service provider and RunForm passes the stored
' connection manager and provider to the form. New and Edit both go through RunForm, which reports
' success only when the dialog closes with OK. New skips the dialog while a clipboard paste is
' active. Delete does nothing.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.IntegrationServices.Designer.Model
Namespace AdvancedLookupCacheConnectionManager.UI
<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
Public Class AdvancedLookupCacheConnectionManagerUI
    Implements IDtsConnectionManagerUI
#Region "Variables"
    Private connMgr As ConnectionManager
    Private serviceProvider As IServiceProvider
#End Region

#Region "Methods"

    Public Sub Initialize(ByVal connectionManager As ConnectionManager, ByVal serviceProvider As IServiceProvider) Implements IDtsConnectionManagerUI.Initialize
        ' Set the connection manager to the local variable.
        Me.connMgr = connectionManager
        Me.serviceProvider = serviceProvider
    End Sub
    Public Function [New](ByVal parentWindow As IWin32Window, ByVal connections As Connections, ByVal connectionUIArg As ConnectionManagerUIArgs) As Boolean Implements IDtsConnectionManagerUI.[New]
        ' GetService may return Nothing, and TryCast gives Nothing for any other type, so the
        ' paste check below is skipped in either case and the dialog opens.
        Dim clipboard As IClipboardService = TryCast(serviceProvider.GetService(GetType(IClipboardService)), IClipboardService)

        ' [BC2224]: Paste connection manager should not display any dialog UI.
        If clipboard IsNot Nothing AndAlso clipboard.IsPasteActive Then
            ' Returning True accepts the pasted connection manager without showing any form.
            Return True
        End If

        Return RunForm(parentWindow, connections, connectionUIArg)
    End Function

    Public Function Edit(ByVal parentWindow As IWin32Window, ByVal connections As Connections, ByVal connectionUIArg As ConnectionManagerUIArgs) As Boolean Implements IDtsConnectionManagerUI.Edit
        Return RunForm(parentWindow, connections, connectionUIArg)
    End Function

    Public Sub Delete(ByVal parentWindow As IWin32Window) Implements IDtsConnectionManagerUI.Delete

    End Sub

#End Region

#Region "Private Helper Methods"
    Private Function RunForm(ByVal parentWindow As IWin32Window, ByVal connections As Connections, ByVal connectionUIArg As ConnectionManagerUIArgs) As Boolean
        ' The Using block disposes the form on every exit path, including the early Return True.
        Using dlg As AdvancedLookupCacheConnectionManagerForm = New AdvancedLookupCacheConnectionManagerForm(connectionUIArg)
            dlg.Initialize(Me.connMgr, Me.serviceProvider, connections)

            If dlg.ShowDialog(parentWindow) = Windows.Forms.DialogResult.OK Then
                Return True
            End If
        End Using

        ' Any dialog result other than OK, such as Cancel or closing the window, reports that
        ' nothing was created or changed.
        Return False
    End Function
#End Region
End Class
End Namespace
