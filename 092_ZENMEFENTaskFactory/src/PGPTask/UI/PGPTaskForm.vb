' Declares the designer-managed half of a form built on DevExpress controls and the SQL Server
' Integration Services design-time API. It holds the control fields, the component container and
' its disposal, and private state for the rest of the partial class. That state covers a service
' provider, connection and variable services, a package container with its variables, an owner
' window, a dialog result and a child form.
Imports Microsoft.SqlServer.Dts.Runtime

Namespace PGPTask.UI
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Public Class PGPTaskForm
        Inherits ZENMEFEN.TaskFactory.BaseForm

#Region " Windows Form Designer generated code "

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                ' Components are released only on an explicit Dispose call (disposing True), not
                ' during finalization.
                If disposing Then
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            Finally
                ' Placed in Finally so the base form is still disposed even if disposing the
                ' component container throws.
                MyBase.Dispose(disposing)
            End Try
        End Sub
        ''' <summary>
        ''' Controls are declared WithEvents so methods of the partial class can attach to their
        ''' events through Handles clauses.
        ''' </summary>
        Friend WithEvents GroupControl9 As DevExpress.XtraEditors.GroupControl
        Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents SignaturePrivateKeyPassword As DevExpress.XtraEditors.TextEdit
        Friend WithEvents VerifySignaturePanel As DevExpress.XtraEditors.PanelControl
        Friend WithEvents GroupControl10 As DevExpress.XtraEditors.GroupControl
        Friend WithEvents GroupControl12 As DevExpress.XtraEditors.GroupControl
        Friend WithEvents GroupControl11 As DevExpress.XtraEditors.GroupControl
        Friend WithEvents GroupControl13 As DevExpress.XtraEditors.GroupControl
        Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents EncryptionRemoveSourceFileCheckbox As DevExpress.XtraEditors.CheckEdit
        Friend WithEvents EncryptionUseOldFormatCheckbox As DevExpress.XtraEditors.CheckEdit
        Friend WithEvents ExpressionsButton As DevExpress.XtraEditors.SimpleButton
        Friend WithEvents GenerateKeyButton As DevExpress.XtraEditors.SimpleButton
        Friend WithEvents DefaultToolTipController1 As DevExpress.Utils.DefaultToolTipController
        Friend WithEvents GroupControl14 As DevExpress.XtraEditors.GroupControl

#End Region

        ''' <summary>
        ''' These are instance fields, so every method of the partial class reads the same services,
        ''' container and variables.
        ''' </summary>
        Private mServiceProvider As IServiceProvider
        Private mConnectionString As String
        Private mConnectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService
        Private dtsContainer As Microsoft.SqlServer.Dts.Runtime.DtsContainer
        Private vars As Microsoft.SqlServer.Dts.Runtime.Variables
        Private mDtsVariableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService
        Private parentWindow As System.Windows.Forms.IWin32Window
        Private PopupDlgResult As System.Windows.Forms.DialogResult
        ''' <summary>
        ''' WithEvents lets this class handle events raised by whichever CreateSecretKeyForm
        ''' instance is currently assigned here.
        ''' </summary>
        Private WithEvents keyForm As CreateSecretKeyForm
    End Class
End Namespace
