' Design-time editor hook for the Terminator destination: the designer calls Initialize first,
' which stores the component metadata and service provider, and Edit then hands them with the
' package connections and variables to TerminatorDestinationForm. Edit reports True only when the
' dialog closes with OK; Delete, Help and New do nothing.
Imports Microsoft.SqlServer.Dts.Pipeline.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System

Namespace TerminatorDestination.UI
	Public Class TerminatorDestinationUI
		Implements IDtsComponentUI
		''' <summary>
		''' Set by Initialize; Edit passes Nothing for it if called earlier.
		''' </summary>
		Private _dataflowTask As IDTSComponentMetaData100
		Private _connections As IServiceProvider
        Private _services As IServiceProvider
        #Region "IDtsComponentUI"
        Public Sub Delete(ByVal parentWindow As IWin32Window) Implements IDtsComponentUI.Delete
        End Sub

        Public Function [Edit](ByVal parentWindow As IWin32Window, ByVal variables As Variables, ByVal connections As Connections) As Boolean Implements IDtsComponentUI.Edit
            ' The Using block disposes the form on both return paths, including after an OK
            ' result.
            Using destinationForm As New TerminatorDestinationForm(connections, variables, Me._dataflowTask, Me._services)
                If destinationForm.ShowDialog(parentWindow) = DialogResult.OK Then
                    Return True
                End If
            End Using
            Return False
        End Function

        Public Sub Help(ByVal parentWindow As IWin32Window) Implements IDtsComponentUI.Help
        End Sub

        Public Sub Initialize(ByVal dtsComponentMetadata As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider) Implements IDtsComponentUI.Initialize
            _dataflowTask = dtsComponentMetadata
            _services = serviceProvider
        End Sub

        Public Sub [New](ByVal parentWindow As IWin32Window) Implements IDtsComponentUI.New
        End Sub
        #End Region

	End Class
End Namespace
