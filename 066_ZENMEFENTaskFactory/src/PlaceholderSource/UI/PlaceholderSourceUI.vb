' Connects the placeholder source to the SSIS designer through IDtsComponentUI. Initialize stores
' the component metadata and service provider, and Edit later passes them to
' PlaceholderSourceForm, so Initialize must run first. Edit returns True only when the form closes
' with OK; Delete, Help and New do nothing.
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline.Design

Namespace PlaceholderSource.UI

    Public Class PlaceholderSourceUI
        Implements IDtsComponentUI

        ' The metadata of the selected component in the designer.
        Private m_componentMetaData As IDTSComponentMetaData100

        ' The service provider.
        Private m_serviceProvider As IServiceProvider

        ' The service provider of the package.
        Private m_PackageServiceProvier As IServiceProvider

        Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Delete
            'Nothing to do here.
        End Sub

        Public Function Edit(ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections) As Boolean Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Edit

            ' The Using block disposes the form once ShowDialog returns, and the returned Boolean
            ' tells the designer whether the component was changed.
            Using frm As New PlaceholderSourceForm(connections, variables, m_componentMetaData, m_serviceProvider)

            If frm.ShowDialog(parentWindow) = Windows.Forms.DialogResult.OK Then
                Return True
            Else
                Return False
            End If
            End Using
        End Function

        Public Sub Help(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Help
            'Nothing to do here.
        End Sub

        Public Sub Initialize(ByVal dtsComponentMetadata As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Initialize
            ' Both values are only kept here for Edit; the metadata is not read or modified at
            ' this point.
            m_componentMetaData = dtsComponentMetadata
            m_serviceProvider = serviceProvider
        End Sub

        Public Sub New()
        End Sub

        Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.New
            'nothing to do
        End Sub

    End Class

End Namespace
