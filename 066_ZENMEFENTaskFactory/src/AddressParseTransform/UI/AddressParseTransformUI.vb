Imports Microsoft.SqlServer.Dts.Pipeline.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime

Namespace AddressParseTransform.UI
    ''' <summary>
    ''' Designer-side editor of the Address Parse transform, the class its UITypeName names. Like the other component
    ''' editors it keeps the metadata and services from Initialize, and Edit opens the form on them.
    ''' </summary>
    Public Class AddressParseTransformUI
        Implements IDtsComponentUI
        Private _metadata As IDTSComponentMetaData100
        Private _services As IServiceProvider

        Public Sub Delete(ByVal parentWindow As IWin32Window) Implements IDtsComponentUI.Delete
        End Sub

        Public Function [Edit](ByVal parentWindow As IWin32Window, ByVal variables As Variables, ByVal connections As Connections) As Boolean Implements IDtsComponentUI.Edit
            Dim form As New AddressParseTransformForm(_metadata)
            Return form.ShowDialog(parentWindow) = DialogResult.OK
        End Function

        Public Sub Help(ByVal parentWindow As IWin32Window) Implements IDtsComponentUI.Help
        End Sub

        Public Sub Initialize(ByVal dtsComponentMetadata As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider) Implements IDtsComponentUI.Initialize
            _metadata = dtsComponentMetadata
            _services = serviceProvider
        End Sub

        Public Sub [New](ByVal parentWindow As IWin32Window) Implements IDtsComponentUI.New
        End Sub
    End Class
End Namespace
