Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace SharepointConnectionManager.UI
#Region "SharepointConnectionManagerUI"

''' <summary>
''' Class associates a UI for the SharepointConnectionManager
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
Public Class SharepointConnectionManagerUI : Implements IDtsConnectionManagerUI
    ' member fields
    Private m_connectionManager As ConnectionManager
    Private m_serviceProvider As IServiceProvider
    ' class constructor

    ''' <summary>
    ''' Public constructor.  Proper initialization occurs in the Initialize
    ''' method.
    ''' </summary>
    Public Sub New()

    End Sub
#Region "IDtsConnectionManagerUI Member functions"

    '
    ' Summary:
    '     Called whenever the user deletes the connection manager from the connections
    '     section of the Connection manager.  This should be implemented only when additional
    '     tasks must be performed as according to business rules when a Connection manager
    '     is deleted.
    '
    Sub [Delete](parentWindow As IWin32Window) Implements IDtsConnectionManagerUI.[Delete]
    End Sub
    '
    ' Summary:
    '     Invoked when an existing connection manager needs to be edited.
    ' Returns:
    '     false if no change occurred. true if the changes were accepted and applied.
    '
    Function Edit(parentWindow As IWin32Window, connections As Connections, connectionUIArg As ConnectionManagerUIArgs) As Boolean Implements IDtsConnectionManagerUI.Edit
        ' The connectionUIArg argument is ignored. Editing and creating use the same dialog.
        Return LocalEdit(parentWindow, connections)
    End Function
    '
    ' Summary:
    '     Initializes this object with the run-time connection manager and service provider.
    '
    ' Parameters:
    '   connectionManager:
    '     The owning connection manager.
    '
    '   serviceProvider:
    '     The service provider.
    Sub Initialize(connectionManager As ConnectionManager, serviceProvider As IServiceProvider) Implements IDtsConnectionManagerUI.Initialize
        ' Both fields stay Nothing until the framework calls Initialize. New dereferences
        ' m_serviceProvider, so Initialize must run before New or Edit.
        m_connectionManager = connectionManager
        m_serviceProvider = serviceProvider
    End Sub
    '
    ' Summary:
    '     Called when the UI framework wants to create a new connection manager. This could
    '     be through user interaction or as a programmatic creation of the connection manager.
    '
    ' Parameters:
    '   parentWindow:
    '     IWin32Window to which dialog should be modeless parented.
    '
    '   connections:
    '     All design-time connection managers in the SSIS package.
    '
    '   connectionUIArg:
    '     Contains additional arguments passed into the UI. Typically, this parameter will
    '     be set to null in the standard use case.
    '
    ' Returns:
    '     False if a new connection manager was not created. True if a new connection manager
    '     was successfully created.
    Function [New](parentWindow As IWin32Window, connections As Connections, connectionUIArg As ConnectionManagerUIArgs) As Boolean Implements IDtsConnectionManagerUI.[New]
        ' Check for connection on the cilpboard, if so, don't popup dialog
        Dim clipboardService As Microsoft.SqlServer.IntegrationServices.Designer.Model.IClipboardService = TryCast(m_serviceProvider.GetService(GetType(Microsoft.SqlServer.IntegrationServices.Designer.Model.IClipboardService)), Microsoft.SqlServer.IntegrationServices.Designer.Model.IClipboardService)
        ' TryCast yields Nothing when the provider has no clipboard service or returns another
        ' type. In that case the dialog is shown as usual.
        If clipboardService IsNot Nothing Then
            If clipboardService.IsPasteActive Then
                ' During a paste no dialog is shown, and returning True reports the connection
                ' manager as created without any user input.
                Return True
            End If
        End If
        ' This is reached when there is no clipboard service or no paste is active.
        Return LocalEdit(parentWindow, connections)
    End Function

#End Region


    '''################################################################################################
    ''' <summary>
    ''' Edits the connection manager object through the UI 
    ''' </summary>
    ''' <param name="parentWindow">The parent window.  Used in setting the parent of the dialog.</param>
    ''' <param name="connections">The collection of connection managers</param>
    ''' <returns>True is changes applied, false otherwise.</returns>
    <SuppressMessage("Microsoft.Design", "CA1062:ValidateArgumentsOfPublicMethods", MessageId:="1")> _
    Private Function LocalEdit(parentWindow As IWin32Window, connections As Connections) As Boolean
        Using userInterface As New SharePointConnectionForm
            ' The form gets the connection manager and service provider saved by Initialize, so it
            ' edits that same connection manager.
            userInterface.Initialize(m_connectionManager, m_serviceProvider, connections)
            ' Only OK counts as accepted. Cancel or closing the dialog returns False. Using
            ' disposes the form even if ShowDialog throws.
            Return userInterface.ShowDialog(parentWindow) = DialogResult.OK
        End Using
    End Function
End Class
#End Region ' SharepointConnectionManagerUI
End Namespace
