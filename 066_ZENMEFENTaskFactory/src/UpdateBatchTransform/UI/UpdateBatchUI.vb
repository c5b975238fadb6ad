Imports Microsoft.SqlServer.Dts.Pipeline.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System

Namespace UpdateBatchTransform.UI
    ''' <summary>
    ''' Designer-side editor for the update batch transform, named by the component's UITypeName. Only the component
    ''' metadata and the service provider from Initialize are kept; Edit opens the form on them.
    ''' </summary>
    Public Class UpdateBatchUI
        Implements IDtsComponentUI
        Private _metaData As IDTSComponentMetaData100
        Private _services As IServiceProvider
#Region "IDtsComponentUI"
        Public Sub Delete(ByVal parentWindow As IWin32Window) Implements IDtsComponentUI.Delete
        End Sub

        ''' <summary>
        ''' Initialize must run first. Only OK returns True; any other dialog result returns False.
        ''' </summary>
        Public Function [Edit](ByVal parentWindow As IWin32Window, ByVal variables As Variables, ByVal connections As Connections) As Boolean Implements IDtsComponentUI.Edit
            Using editorForm As New UpdateBatchForm(connections, variables, Me._metaData, Me._services)
                Return editorForm.ShowDialog(parentWindow) = DialogResult.OK
            End Using
        End Function

        Public Sub Help(ByVal parentWindow As IWin32Window) Implements IDtsComponentUI.Help
        End Sub

        Public Sub Initialize(ByVal dtsComponentMetadata As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider) Implements IDtsComponentUI.Initialize
            _metaData = dtsComponentMetadata
            _services = serviceProvider
        End Sub

        Public Sub [New](ByVal parentWindow As IWin32Window) Implements IDtsComponentUI.New
        End Sub
#End Region
    End Class
End Namespace
