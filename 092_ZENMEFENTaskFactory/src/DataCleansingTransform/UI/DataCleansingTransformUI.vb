' Connects the data cleansing transform to the package designer through IDtsComponentUI.
' Initialize stores the component metadata and service provider. Edit later passes them, with the
' supplied variables and connections, to a modal DataCleansingForm. Delete, Help and New do
' nothing.
Imports ZENMEFEN.TaskFactory.DataCleansingTransform
Imports Microsoft.SqlServer.Dts.Pipeline.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime

Namespace DataCleansingTransform.UI
Public Class DataCleansingTransformUI
    Implements IDtsComponentUI

    Private metaData As IDTSComponentMetaData100
    Private mServiceProvider As IServiceProvider
    Private sp As IServiceProvider

    Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Delete

    End Sub

    ''' <summary>
    ''' Returns True only when the dialog ends with OK, which the Save button sets after writing
    ''' properties; Cancel or closing the window returns False. The Using block disposes the form on
    ''' either path.
    ''' </summary>
    Public Function Edit(ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections) As Boolean Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Edit
        Using f As New DataCleansingForm(connections, variables, metaData, mServiceProvider)
        If f.ShowDialog(parentWindow) = Windows.Forms.DialogResult.OK Then
            Return True
        Else
            Return False
        End If
        End Using
    End Function

    Public Sub Help(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Help

    End Sub

    ''' <summary>
    ''' Must be called before Edit, which reads both of the fields stored here.
    ''' </summary>
    Public Sub Initialize(ByVal dtsComponentMetadata As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Initialize
        metaData = dtsComponentMetadata
        mServiceProvider = serviceProvider
    End Sub

    Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.[New]

    End Sub


End Class
End Namespace
