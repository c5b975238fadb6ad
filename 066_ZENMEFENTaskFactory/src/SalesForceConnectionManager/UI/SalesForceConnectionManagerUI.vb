Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.IntegrationServices.Designer.Model

Namespace SalesForceConnectionManager.UI

''' <summary>
''' The designer calls Initialize first to hand over the connection manager and service provider,
''' then New or Edit, which both open the same modal form through ShowUI; EditorBrowsable Never
''' hides the class from IntelliSense.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
Public Class SalesForceConnectionManagerUI
    Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI
    ''' <summary>
    ''' Both fields are set only by Initialize; New calls GetService on _serviceProvider directly,
    ''' so Initialize must run before New or Edit.
    ''' </summary>
    Private _cm As ConnectionManager
    Private _serviceProvider As System.IServiceProvider

    Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI.Delete
    End Sub

    ''' <summary>
    ''' The UI arguments are not used; the result is True only when the user closes the form with
    ''' OK.
    ''' </summary>
    Public Function Edit(ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal connectionUIArg As Microsoft.SqlServer.Dts.Runtime.Design.ConnectionManagerUIArgs) As Boolean Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI.Edit
        Return ShowUI(parentWindow, connections)
    End Function

    Public Sub Initialize(ByVal connectionManager As ConnectionManager, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI.Initialize
        _cm = connectionManager
        _serviceProvider = serviceProvider
    End Sub

    Public Function [New](ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal connectionUIArg As Microsoft.SqlServer.Dts.Runtime.Design.ConnectionManagerUIArgs) As Boolean Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionManagerUI.New
        'The SSIS designer shows this dialog during a paste operation as well. There is no UI wanted on paste,
        ' so this check bypasses the UI if it's a Paste
        Dim clipboardService As IClipboardService = TryCast(_serviceProvider.GetService(GetType(IClipboardService)), IClipboardService)
        ' Without a clipboard service the paste check is skipped and the form is shown.
        If Not clipboardService Is Nothing Then
            If clipboardService.IsPasteActive Then
                Return True
            End If
        End If

        Return ShowUI(parentWindow, connections)
    End Function

    Private Function ShowUI(ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal connections As Connections) As Boolean
        ' Using disposes the form once the dialog closes, whichever button ended it.
        Using myForm As New SalesForceConnectionForm
            ' The form gets the connection manager, the services and the connections collection
            ' before it is shown.
            myForm.Initialize(_cm, _serviceProvider, connections)
            ' Any dialog result other than OK, such as Cancel, returns False.
            Return myForm.ShowDialog(parentWindow) = Windows.Forms.DialogResult.OK
        End Using
    End Function
End Class

End Namespace
