' Shows the designer dialog for creating or editing the email connection manager. Initialize
' stores the connection manager and service provider. New and Edit then both open
' EmailSourceConnectionManagerForm through AllocUIStruct, passing it those stored values, so
' Initialize must run before either. While a paste is in progress, New skips the dialog and
' reports success.
#Region " Imports "

Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.IntegrationServices.Designer.Model
Imports System.Windows.Forms
Imports System.ComponentModel

#End Region

Namespace EmailConnectionManager.UI


    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Class EmailConnectionManagerUI

        Implements IDtsConnectionManagerUI

#Region " Members "

        Private connMgr As ConnectionManager ' connection manager instance
        Private svcProvider As IServiceProvider ' service provider to access runtime helper services

#End Region

#Region " Methods "

        Public Sub Delete(ByVal parentWindow As IWin32Window) Implements IDtsConnectionManagerUI.Delete

        End Sub

        Public Function Edit(ByVal parentWindow As IWin32Window, ByVal connections As Connections, ByVal connectionUIArg As ConnectionManagerUIArgs) As Boolean Implements IDtsConnectionManagerUI.Edit

            ' The connectionUIArg argument is not used; editing always reopens the same form with
            ' the stored connection manager.
            Return AllocUIStruct(parentWindow, connections)

        End Function

        Public Sub Initialize(ByVal connectionManager As ConnectionManager, ByVal serviceProvider As System.IServiceProvider) Implements IDtsConnectionManagerUI.Initialize

            connMgr = connectionManager
            svcProvider = serviceProvider

        End Sub

        Public Function [New](ByVal parentWindow As IWin32Window, ByVal connections As Connections, ByVal connectionUIArg As ConnectionManagerUIArgs) As Boolean Implements IDtsConnectionManagerUI.New

            Dim PastingConnection As Boolean

            ' If the provider has no clipboard service, TryCast gives Nothing, PastingConnection
            ' stays False, and the dialog is shown.
            Dim clipboardService As IClipboardService = _
               TryCast(svcProvider.GetService(GetType(IClipboardService)), IClipboardService)

            ' When we are pasting a connection, it is OK for our connection manager
            ' to be null. 
            If (Not (clipboardService) Is Nothing) Then
                PastingConnection = clipboardService.IsPasteActive
            End If

            ' Returning True here accepts the pasted connection as it is, without asking the user
            ' anything.
            If PastingConnection = True Then
                Return True
            End If

            Return AllocUIStruct(parentWindow, connections)

        End Function

        Private Function AllocUIStruct(ByVal parentWindow As IWin32Window, ByVal connections As Connections) As Boolean

            Using f As New EmailSourceConnectionManagerForm
                f.Initialize(connMgr, svcProvider, connections)
                ' Gives True only when the user closes the form with OK. Using disposes the form
                ' once ShowDialog returns, whether the user confirms or cancels.
                Return f.ShowDialog(parentWindow) = System.Windows.Forms.DialogResult.OK
            End Using

        End Function

#End Region

    End Class

End Namespace
