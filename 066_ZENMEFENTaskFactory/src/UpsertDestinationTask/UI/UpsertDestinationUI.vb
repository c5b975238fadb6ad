' Connects the upsert destination component to the SSIS designer. Initialize stores the component
' metadata and service provider, and Edit later passes them, with the package's variables and
' connections, into UpsertDestinationForm shown as a modal dialog. New, Delete and Help do
' nothing.
#Region "Imports"

Imports Microsoft.SqlServer.Dts.Pipeline.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports ZENMEFEN.TaskFactory.UpsertDestinationTask
Imports ZENMEFEN.TaskFactory.UpsertDestinationTask.UI

#End Region

Namespace UpsertDestinationTask.UI
Public Class UpsertDestinationUI : Implements IDtsComponentUI

    Private component As IDTSComponentMetaData100
    Private serviceProvider As IServiceProvider

    Public Sub Initialize(ByVal dtsComponentMetadata As IDTSComponentMetaData100, _
                         ByVal serviceProvider As System.IServiceProvider) Implements IDtsComponentUI.Initialize

        Me.component = dtsComponentMetadata
        Me.serviceProvider = serviceProvider
    End Sub

    Public Sub [New](ByVal parentWindow As IWin32Window) Implements IDtsComponentUI.New

    End Sub

    Public Sub Delete(ByVal parentWindow As IWin32Window) Implements IDtsComponentUI.Delete

    End Sub

    ''' <summary>
    ''' Returns True only when the dialog closes with OK and False for any other result; the Using
    ''' block disposes the form on both paths.
    ''' </summary>
    Public Function Edit(ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal variables As Variables, _
                         ByVal connections As Connections) As Boolean Implements IDtsComponentUI.Edit

        Using editor As New UpsertDestinationForm( _
            connections, _
            variables, _
            Me.component, _
            Me.serviceProvider)

        If editor.ShowDialog(parentWindow) = System.Windows.Forms.DialogResult.OK Then
            Return True
        End If
        End Using

        Return False

    End Function

    Public Sub Help(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements IDtsComponentUI.Help


    End Sub
End Class
End Namespace
