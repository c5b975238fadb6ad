' Sets up the editor form for a package task. The constructor shows a loading indicator and
' applies a skin. It then builds the designer controls, stores the task host and the connection
' and variable services passed in, and creates a secret-key form from those services. The services
' sit in private fields for the form's other members. Dispose releases the designer component
' container before handing off to the base form.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports System.Windows.Forms

Namespace PGPTask.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class PGPTaskForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    '------------------------------------------
    'This section handles set up for all forms
    '------------------------------------------
#Region "New"

    Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Connections, ByVal serviceProvider As IServiceProvider, ByVal connectionService As IDtsConnectionService, ByVal variableService As IDtsVariableService)
        ' The loading indicator goes up before skinning and control creation. HideLoading still
        ' runs at the end, because both Try blocks below swallow their exceptions.
        ShowLoading("DevExpress.XtraBars", "")
        Try
            ' The empty Catch means a skin failure leaves the default appearance and the
            ' constructor carries on.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            IsFreeTask = False
            mTaskHost = taskHost
            mConnections = connections
            mServiceProvider = serviceProvider
            mConnectionService = connectionService
            mVariableService = variableService
            ' This runs after the three fields it reads are assigned; moved above them, it would
            ' receive Nothing.
            keyForm = New ZENMEFEN.TaskFactory.CreateSecretKeyForm(mConnections, mServiceProvider, mConnectionService)
        Catch ex As Exception
            ' Any failure during field setup is reported with this form as owner. The form still
            ' finishes constructing, with the fields after the failing step left unset.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
        HideLoading()
    End Sub

#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The component container is released only on an explicit Dispose call, not from
            ' finalization. The Finally ensures the base form is disposed even if that call
            ' throws.
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    '------------------------------------------
    'Instance Variables
    '------------------------------------------
#Region "Instance Variables"
    Private mTaskHost As TaskHost
    Private mConnections As Connections
    Private mServiceProvider As IServiceProvider
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string operations on it need no null
    ''' check.
    ''' </summary>
    Private mConnectionName As String = String.Empty
    Private mConnectionService As IDtsConnectionService
    Private mTaskPackageContainer As DtsContainer
    Private mPackageVariables As Variables
    Private mVariableService As IDtsVariableService
    Private mParentWindow As System.Windows.Forms.IWin32Window
    Private mDialogResult As DialogResult
    Friend WithEvents GroupControl7 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SignatureSourceFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl9 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SignaturePrivateKeyPassword As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SignaturePrivateKeyLookupEdit As DevExpress.XtraEditors.LookUpEdit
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
    ''' <summary>
    ''' Declared WithEvents so this form can handle events raised by the key form. One instance is
    ''' created per constructor call.
    ''' </summary>
    Private WithEvents keyForm As CreateSecretKeyForm
#End Region

End Class
End Namespace
