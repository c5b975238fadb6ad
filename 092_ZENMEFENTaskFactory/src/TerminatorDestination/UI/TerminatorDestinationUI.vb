' Design-time editor hook for the component. Initialize receives the component metadata and a
' service provider and keeps them in fields. Edit later passes them, together with the package
' connections and variables, to TerminatorDestinationForm, which is shown as a modal dialog.
' Initialize must therefore run before Edit, and Delete, Help and New do nothing.
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace TerminatorDestination.UI
Public Class TerminatorDestinationUI
    Implements IDtsComponentUI

    ' Variables to store metadata information
    Dim metaData As IDTSComponentMetaData100
    Dim mServiceProvider As IServiceProvider
    Dim sp As IServiceProvider

    Public Sub New()

        MyBase.New()

    End Sub

    Public Sub [Delete](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Delete
    End Sub

    ''' <summary>
    ''' Returns True only when the dialog closes with OK, so Cancel or any other result reports no
    ''' change; the form is disposed when the Using block ends.
    ''' </summary>
    Public Function Edit(ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections) As Boolean Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Edit

        Dim retVal As DialogResult
        Using dlg As New TerminatorDestinationForm(connections, variables, metaData, mServiceProvider)
            retVal = dlg.ShowDialog(parentWindow)
        End Using

        If retVal = DialogResult.OK Then
            Return True
        End If
        Return False
    End Function

    Public Sub Help(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Help
    End Sub

    Public Sub Initialize(ByVal dtsComponentMetadata As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Initialize
        metaData = dtsComponentMetadata
        Me.mServiceProvider = serviceProvider
    End Sub

    Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.New
    End Sub
    End Class
End Namespace
