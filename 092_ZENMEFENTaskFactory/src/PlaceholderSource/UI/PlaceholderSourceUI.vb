' Connects the data flow designer to PlaceholderSourceForm through IDtsComponentUI. Initialize
' stores the component metadata and service provider, and Edit hands both to the form, so
' Initialize must run first. Delete, Help and New do nothing.
Imports Microsoft.DataTransformationServices.Controls
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline.Design

Namespace PlaceholderSource.UI

    Public Class PlaceholderSourceUI

        Implements IDtsComponentUI

        Private metaData As IDTSComponentMetaData100
        Private mServiceProvider As IServiceProvider
        Private sp As IServiceProvider
        Public Sub New()

        End Sub


        Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Delete

        End Sub

        ''' <summary>
        ''' Returns True only when the form closes with OK, which tells the designer the component
        ''' changed. The Using block disposes the form in either case.
        ''' </summary>
        Public Function Edit(ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections) As Boolean Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Edit
            Using task As New PlaceholderSourceForm(connections, variables, metaData, mServiceProvider)
                If task.ShowDialog(parentWindow) = Windows.Forms.DialogResult.OK Then
                    Return True
                Else
                    Return False
                End If
            End Using

        End Function

        Public Sub Help(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Help

        End Sub

        ''' <summary>
        ''' Until this runs, metaData is Nothing and Edit would pass Nothing to the form.
        ''' </summary>
        Public Sub Initialize(ByVal dtsComponentMetadata As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Initialize
            metaData = dtsComponentMetadata
            mServiceProvider = serviceProvider
        End Sub

        Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.New

        End Sub
    End Class
End Namespace
