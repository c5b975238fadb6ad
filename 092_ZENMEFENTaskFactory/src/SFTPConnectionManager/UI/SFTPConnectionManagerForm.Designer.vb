Namespace SFTPConnectionManager.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SFTPConnectionManagerForm
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SFTPConnectionManagerForm))
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl
        Me.General = New DevExpress.XtraTab.XtraTabPage
        Me.PrivateKeyTextbox = New DevExpress.XtraEditors.ButtonEdit
        Me.PassphraseLabel = New DevExpress.XtraEditors.LabelControl
        Me.PassphraseTextbox = New DevExpress.XtraEditors.TextEdit
        Me.AuthenticationModeRadio = New DevExpress.XtraEditors.RadioGroup
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl
        Me.TestConnectionButton = New DevExpress.XtraEditors.SimpleButton
        Me.ConnectionTypeComboBox = New DevExpress.XtraEditors.LookUpEdit
        Me.TimeoutTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl
        Me.PasswordTextbox = New DevExpress.XtraEditors.TextEdit
        Me.PasswordLabel = New DevExpress.XtraEditors.LabelControl
        Me.UsernameTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl
        Me.PortTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        Me.HostTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.Advanced = New DevExpress.XtraTab.XtraTabPage
        Me.MaxSSLVersionLookupEdit = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl
        Me.SSLVersionLookupEdit = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl
        Me.ReuseConnectionCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.TransferBufferSizeTextbox = New DevExpress.XtraEditors.TextEdit
        Me.TransferBufferSizeLabel = New DevExpress.XtraEditors.LabelControl
        Me.IgnoreServerIPCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.PassiveModeCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.BinaryTransferCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.DefaultRemoteDirectoryTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl
        Me.ProxyPage = New DevExpress.XtraTab.XtraTabPage
        Me.UseProxyCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl
        Me.ProxyGroupControl = New DevExpress.XtraEditors.GroupControl
        Me.ProxyTypeComboBox = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl
        Me.ProxyPasswordTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl
        Me.ProxyUsernameTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl
        Me.ProxyPortTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl
        Me.ProxyHostTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton
        Me.btnCancelButton = New DevExpress.XtraEditors.SimpleButton
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.General.SuspendLayout()
        CType(Me.PrivateKeyTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PassphraseTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AuthenticationModeRadio.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConnectionTypeComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TimeoutTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UsernameTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PortTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HostTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Advanced.SuspendLayout()
        CType(Me.MaxSSLVersionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SSLVersionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReuseConnectionCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TransferBufferSizeTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IgnoreServerIPCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PassiveModeCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BinaryTransferCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DefaultRemoteDirectoryTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ProxyPage.SuspendLayout()
        CType(Me.UseProxyCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyGroupControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ProxyGroupControl.SuspendLayout()
        CType(Me.ProxyTypeComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyPasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyUsernameTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyPortTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyHostTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Location = New System.Drawing.Point(13, 13)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.General
        Me.XtraTabControl1.Size = New System.Drawing.Size(419, 234)
        Me.XtraTabControl1.TabIndex = 0
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.General, Me.Advanced, Me.ProxyPage})
        '
        'General
        '
        Me.General.Appearance.HeaderActive.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.General.Appearance.HeaderActive.Options.UseFont = True
        Me.General.Controls.Add(Me.PrivateKeyTextbox)
        Me.General.Controls.Add(Me.PassphraseLabel)
        Me.General.Controls.Add(Me.PassphraseTextbox)
        Me.General.Controls.Add(Me.AuthenticationModeRadio)
        Me.General.Controls.Add(Me.LabelControl15)
        Me.General.Controls.Add(Me.TestConnectionButton)
        Me.General.Controls.Add(Me.ConnectionTypeComboBox)
        Me.General.Controls.Add(Me.TimeoutTextbox)
        Me.General.Controls.Add(Me.LabelControl13)
        Me.General.Controls.Add(Me.PasswordTextbox)
        Me.General.Controls.Add(Me.PasswordLabel)
        Me.General.Controls.Add(Me.UsernameTextbox)
        Me.General.Controls.Add(Me.LabelControl4)
        Me.General.Controls.Add(Me.PortTextbox)
        Me.General.Controls.Add(Me.LabelControl3)
        Me.General.Controls.Add(Me.HostTextbox)
        Me.General.Controls.Add(Me.LabelControl2)
        Me.General.Controls.Add(Me.LabelControl1)
        Me.General.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.General.Name = "General"
        Me.General.Size = New System.Drawing.Size(412, 206)
        Me.General.Text = "General"
        '
        'PrivateKeyTextbox
        '
        Me.PrivateKeyTextbox.Location = New System.Drawing.Point(91, 119)
        Me.PrivateKeyTextbox.Name = "PrivateKeyTextbox"
        Me.PrivateKeyTextbox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.PrivateKeyTextbox.Size = New System.Drawing.Size(237, 20)
        Me.PrivateKeyTextbox.TabIndex = 11
        Me.PrivateKeyTextbox.Visible = False
        '
        'PassphraseLabel
        '
        Me.PassphraseLabel.Location = New System.Drawing.Point(3, 148)
        Me.PassphraseLabel.Name = "PassphraseLabel"
        Me.PassphraseLabel.Size = New System.Drawing.Size(59, 13)
        Me.PassphraseLabel.TabIndex = 12
        Me.PassphraseLabel.Text = "Passphrase:"
        Me.PassphraseLabel.Visible = False
        '
        'PassphraseTextbox
        '
        Me.PassphraseTextbox.Location = New System.Drawing.Point(91, 145)
        Me.PassphraseTextbox.Name = "PassphraseTextbox"
        Me.PassphraseTextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PassphraseTextbox.Size = New System.Drawing.Size(237, 20)
        Me.PassphraseTextbox.TabIndex = 13
        Me.PassphraseTextbox.Visible = False
        '
        'AuthenticationModeRadio
        '
        Me.AuthenticationModeRadio.Location = New System.Drawing.Point(91, 88)
        Me.AuthenticationModeRadio.Name = "AuthenticationModeRadio"
        Me.AuthenticationModeRadio.Size = New System.Drawing.Size(237, 25)
        Me.AuthenticationModeRadio.TabIndex = 9
        '
        'LabelControl15
        '
        Me.LabelControl15.Location = New System.Drawing.Point(3, 95)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(66, 13)
        Me.LabelControl15.TabIndex = 8
        Me.LabelControl15.Text = "Authenticate:"
        '
        'TestConnectionButton
        '
        Me.TestConnectionButton.Location = New System.Drawing.Point(135, 171)
        Me.TestConnectionButton.Name = "TestConnectionButton"
        Me.TestConnectionButton.Size = New System.Drawing.Size(193, 20)
        Me.TestConnectionButton.TabIndex = 16
        Me.TestConnectionButton.Text = "Test Connection"
        '
        'ConnectionTypeComboBox
        '
        Me.ConnectionTypeComboBox.Location = New System.Drawing.Point(91, 9)
        Me.ConnectionTypeComboBox.Name = "ConnectionTypeComboBox"
        Me.ConnectionTypeComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ConnectionTypeComboBox.Properties.NullText = "<Select Connection Type>"
        Me.ConnectionTypeComboBox.Size = New System.Drawing.Size(312, 20)
        Me.ConnectionTypeComboBox.TabIndex = 1
        '
        'TimeoutTextbox
        '
        Me.TimeoutTextbox.EditValue = "30"
        Me.TimeoutTextbox.Location = New System.Drawing.Point(91, 171)
        Me.TimeoutTextbox.Name = "TimeoutTextbox"
        Me.TimeoutTextbox.Size = New System.Drawing.Size(38, 20)
        Me.TimeoutTextbox.TabIndex = 15
        '
        'LabelControl13
        '
        Me.LabelControl13.Location = New System.Drawing.Point(3, 174)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(75, 13)
        Me.LabelControl13.TabIndex = 8
        Me.LabelControl13.Text = "Timeout (Secs):"
        '
        'PasswordTextbox
        '
        Me.PasswordTextbox.Location = New System.Drawing.Point(91, 119)
        Me.PasswordTextbox.Name = "PasswordTextbox"
        Me.PasswordTextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextbox.Size = New System.Drawing.Size(237, 20)
        Me.PasswordTextbox.TabIndex = 11
        '
        'PasswordLabel
        '
        Me.PasswordLabel.Location = New System.Drawing.Point(3, 122)
        Me.PasswordLabel.Name = "PasswordLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(50, 13)
        Me.PasswordLabel.TabIndex = 10
        Me.PasswordLabel.Text = "Password:"
        '
        'UsernameTextbox
        '
        Me.UsernameTextbox.Location = New System.Drawing.Point(91, 62)
        Me.UsernameTextbox.Name = "UsernameTextbox"
        Me.UsernameTextbox.Size = New System.Drawing.Size(237, 20)
        Me.UsernameTextbox.TabIndex = 7
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(3, 65)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl4.TabIndex = 6
        Me.LabelControl4.Text = "User name:"
        '
        'PortTextbox
        '
        Me.PortTextbox.EditValue = "22"
        Me.PortTextbox.Location = New System.Drawing.Point(364, 36)
        Me.PortTextbox.Name = "PortTextbox"
        Me.PortTextbox.Size = New System.Drawing.Size(39, 20)
        Me.PortTextbox.TabIndex = 5
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(334, 39)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(24, 13)
        Me.LabelControl3.TabIndex = 4
        Me.LabelControl3.Text = "Port:"
        '
        'HostTextbox
        '
        Me.HostTextbox.Location = New System.Drawing.Point(91, 36)
        Me.HostTextbox.Name = "HostTextbox"
        Me.HostTextbox.Size = New System.Drawing.Size(237, 20)
        Me.HostTextbox.TabIndex = 3
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(3, 39)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(26, 13)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Text = "Host:"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(0, 12)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(85, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "Connection Type:"
        '
        'Advanced
        '
        Me.Advanced.Controls.Add(Me.MaxSSLVersionLookupEdit)
        Me.Advanced.Controls.Add(Me.LabelControl5)
        Me.Advanced.Controls.Add(Me.SSLVersionLookupEdit)
        Me.Advanced.Controls.Add(Me.LabelControl14)
        Me.Advanced.Controls.Add(Me.ReuseConnectionCheckbox)
        Me.Advanced.Controls.Add(Me.TransferBufferSizeTextbox)
        Me.Advanced.Controls.Add(Me.TransferBufferSizeLabel)
        Me.Advanced.Controls.Add(Me.IgnoreServerIPCheckbox)
        Me.Advanced.Controls.Add(Me.PassiveModeCheckbox)
        Me.Advanced.Controls.Add(Me.BinaryTransferCheckbox)
        Me.Advanced.Controls.Add(Me.DefaultRemoteDirectoryTextbox)
        Me.Advanced.Controls.Add(Me.LabelControl6)
        Me.Advanced.Name = "Advanced"
        Me.Advanced.Size = New System.Drawing.Size(412, 205)
        Me.Advanced.Text = "Advanced"
        '
        'MaxSSLVersionLookupEdit
        '
        Me.MaxSSLVersionLookupEdit.Location = New System.Drawing.Point(149, 81)
        Me.MaxSSLVersionLookupEdit.Name = "MaxSSLVersionLookupEdit"
        Me.MaxSSLVersionLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.MaxSSLVersionLookupEdit.Properties.NullText = "<Select SSL Version>"
        Me.MaxSSLVersionLookupEdit.Size = New System.Drawing.Size(260, 20)
        Me.MaxSSLVersionLookupEdit.TabIndex = 12
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(5, 84)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(82, 13)
        Me.LabelControl5.TabIndex = 11
        Me.LabelControl5.Text = "Max SSL Version:"
        '
        'SSLVersionLookupEdit
        '
        Me.SSLVersionLookupEdit.Location = New System.Drawing.Point(149, 55)
        Me.SSLVersionLookupEdit.Name = "SSLVersionLookupEdit"
        Me.SSLVersionLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SSLVersionLookupEdit.Properties.NullText = "<Select SSL Version>"
        Me.SSLVersionLookupEdit.Size = New System.Drawing.Size(260, 20)
        Me.SSLVersionLookupEdit.TabIndex = 10
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(5, 58)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(78, 13)
        Me.LabelControl14.TabIndex = 9
        Me.LabelControl14.Text = "Min SSL Version:"
        '
        'ReuseConnectionCheckbox
        '
        Me.ReuseConnectionCheckbox.EditValue = True
        Me.ReuseConnectionCheckbox.Location = New System.Drawing.Point(3, 183)
        Me.ReuseConnectionCheckbox.Name = "ReuseConnectionCheckbox"
        Me.ReuseConnectionCheckbox.Properties.Caption = "Reuse Connection Across All Tasks"
        Me.ReuseConnectionCheckbox.Size = New System.Drawing.Size(202, 18)
        Me.ReuseConnectionCheckbox.TabIndex = 8
        '
        'TransferBufferSizeTextbox
        '
        Me.TransferBufferSizeTextbox.EditValue = "0"
        Me.TransferBufferSizeTextbox.Location = New System.Drawing.Point(149, 29)
        Me.TransferBufferSizeTextbox.Name = "TransferBufferSizeTextbox"
        Me.TransferBufferSizeTextbox.Size = New System.Drawing.Size(260, 20)
        Me.TransferBufferSizeTextbox.TabIndex = 7
        '
        'TransferBufferSizeLabel
        '
        Me.TransferBufferSizeLabel.Location = New System.Drawing.Point(5, 32)
        Me.TransferBufferSizeLabel.Name = "TransferBufferSizeLabel"
        Me.TransferBufferSizeLabel.Size = New System.Drawing.Size(138, 13)
        Me.TransferBufferSizeLabel.TabIndex = 6
        Me.TransferBufferSizeLabel.Text = "Transfer Buffer Size (bytes):"
        '
        'IgnoreServerIPCheckbox
        '
        Me.IgnoreServerIPCheckbox.Location = New System.Drawing.Point(19, 158)
        Me.IgnoreServerIPCheckbox.Name = "IgnoreServerIPCheckbox"
        Me.IgnoreServerIPCheckbox.Properties.Caption = "Ignore server ip (use when server is sending back incorrect ip address)"
        Me.IgnoreServerIPCheckbox.Size = New System.Drawing.Size(378, 18)
        Me.IgnoreServerIPCheckbox.TabIndex = 2
        Me.IgnoreServerIPCheckbox.Visible = False
        '
        'PassiveModeCheckbox
        '
        Me.PassiveModeCheckbox.EditValue = True
        Me.PassiveModeCheckbox.Location = New System.Drawing.Point(3, 133)
        Me.PassiveModeCheckbox.Name = "PassiveModeCheckbox"
        Me.PassiveModeCheckbox.Properties.Caption = "Use passive mode (uncheck for active mode)"
        Me.PassiveModeCheckbox.Size = New System.Drawing.Size(244, 18)
        Me.PassiveModeCheckbox.TabIndex = 1
        Me.PassiveModeCheckbox.Visible = False
        '
        'BinaryTransferCheckbox
        '
        Me.BinaryTransferCheckbox.EditValue = True
        Me.BinaryTransferCheckbox.Location = New System.Drawing.Point(3, 108)
        Me.BinaryTransferCheckbox.Name = "BinaryTransferCheckbox"
        Me.BinaryTransferCheckbox.Properties.Caption = "Use binary transfer"
        Me.BinaryTransferCheckbox.Size = New System.Drawing.Size(128, 18)
        Me.BinaryTransferCheckbox.TabIndex = 0
        '
        'DefaultRemoteDirectoryTextbox
        '
        Me.DefaultRemoteDirectoryTextbox.Location = New System.Drawing.Point(149, 3)
        Me.DefaultRemoteDirectoryTextbox.Name = "DefaultRemoteDirectoryTextbox"
        Me.DefaultRemoteDirectoryTextbox.Size = New System.Drawing.Size(260, 20)
        Me.DefaultRemoteDirectoryTextbox.TabIndex = 3
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(5, 6)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(126, 13)
        Me.LabelControl6.TabIndex = 2
        Me.LabelControl6.Text = "Default Remote Directory:"
        '
        'ProxyPage
        '
        Me.ProxyPage.Appearance.HeaderActive.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ProxyPage.Appearance.HeaderActive.Options.UseFont = True
        Me.ProxyPage.Controls.Add(Me.UseProxyCheckbox)
        Me.ProxyPage.Controls.Add(Me.LabelControl7)
        Me.ProxyPage.Controls.Add(Me.ProxyGroupControl)
        Me.ProxyPage.Name = "ProxyPage"
        Me.ProxyPage.Size = New System.Drawing.Size(412, 205)
        Me.ProxyPage.Text = "Proxy"
        '
        'UseProxyCheckbox
        '
        Me.UseProxyCheckbox.Location = New System.Drawing.Point(134, 1)
        Me.UseProxyCheckbox.Name = "UseProxyCheckbox"
        Me.UseProxyCheckbox.Properties.Caption = ""
        Me.UseProxyCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.UseProxyCheckbox.TabIndex = 3
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(3, 3)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl7.TabIndex = 2
        Me.LabelControl7.Text = "Use Proxy:"
        '
        'ProxyGroupControl
        '
        Me.ProxyGroupControl.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.ProxyGroupControl.Controls.Add(Me.ProxyTypeComboBox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl12)
        Me.ProxyGroupControl.Controls.Add(Me.ProxyPasswordTextbox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl10)
        Me.ProxyGroupControl.Controls.Add(Me.ProxyUsernameTextbox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl11)
        Me.ProxyGroupControl.Controls.Add(Me.ProxyPortTextbox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl8)
        Me.ProxyGroupControl.Controls.Add(Me.ProxyHostTextbox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl9)
        Me.ProxyGroupControl.Enabled = False
        Me.ProxyGroupControl.Location = New System.Drawing.Point(3, 26)
        Me.ProxyGroupControl.Name = "ProxyGroupControl"
        Me.ProxyGroupControl.Size = New System.Drawing.Size(404, 163)
        Me.ProxyGroupControl.TabIndex = 4
        Me.ProxyGroupControl.Text = "Proxy Information"
        '
        'ProxyTypeComboBox
        '
        Me.ProxyTypeComboBox.Location = New System.Drawing.Point(95, 23)
        Me.ProxyTypeComboBox.Name = "ProxyTypeComboBox"
        Me.ProxyTypeComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ProxyTypeComboBox.Properties.NullText = "<Select Proxy Type>"
        Me.ProxyTypeComboBox.Size = New System.Drawing.Size(303, 20)
        Me.ProxyTypeComboBox.TabIndex = 1
        '
        'LabelControl12
        '
        Me.LabelControl12.Location = New System.Drawing.Point(4, 26)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(59, 13)
        Me.LabelControl12.TabIndex = 0
        Me.LabelControl12.Text = "Proxy Type:"
        '
        'ProxyPasswordTextbox
        '
        Me.ProxyPasswordTextbox.Location = New System.Drawing.Point(95, 101)
        Me.ProxyPasswordTextbox.Name = "ProxyPasswordTextbox"
        Me.ProxyPasswordTextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ProxyPasswordTextbox.Size = New System.Drawing.Size(225, 20)
        Me.ProxyPasswordTextbox.TabIndex = 7
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(5, 104)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(50, 13)
        Me.LabelControl10.TabIndex = 6
        Me.LabelControl10.Text = "Password:"
        '
        'ProxyUsernameTextbox
        '
        Me.ProxyUsernameTextbox.Location = New System.Drawing.Point(95, 75)
        Me.ProxyUsernameTextbox.Name = "ProxyUsernameTextbox"
        Me.ProxyUsernameTextbox.Size = New System.Drawing.Size(225, 20)
        Me.ProxyUsernameTextbox.TabIndex = 5
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(5, 78)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl11.TabIndex = 4
        Me.LabelControl11.Text = "User name:"
        '
        'ProxyPortTextbox
        '
        Me.ProxyPortTextbox.Location = New System.Drawing.Point(359, 49)
        Me.ProxyPortTextbox.Name = "ProxyPortTextbox"
        Me.ProxyPortTextbox.Size = New System.Drawing.Size(39, 20)
        Me.ProxyPortTextbox.TabIndex = 19
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(326, 52)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(24, 13)
        Me.LabelControl8.TabIndex = 18
        Me.LabelControl8.Text = "Port:"
        '
        'ProxyHostTextbox
        '
        Me.ProxyHostTextbox.Location = New System.Drawing.Point(95, 49)
        Me.ProxyHostTextbox.Name = "ProxyHostTextbox"
        Me.ProxyHostTextbox.Size = New System.Drawing.Size(225, 20)
        Me.ProxyHostTextbox.TabIndex = 3
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(5, 52)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(26, 13)
        Me.LabelControl9.TabIndex = 2
        Me.LabelControl9.Text = "Host:"
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(271, 253)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 1
        Me.SaveButton.Text = "&OK"
        '
        'btnCancelButton
        '
        Me.btnCancelButton.Location = New System.Drawing.Point(352, 253)
        Me.btnCancelButton.Name = "btnCancelButton"
        Me.btnCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelButton.TabIndex = 2
        Me.btnCancelButton.Text = "&Cancel"
        '
        'SFTPConnectionManagerForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(443, 284)
        Me.Controls.Add(Me.btnCancelButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "SFTPConnectionManagerForm"
        Me.Text = "TF - SFTP Connection Settings"
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.General.ResumeLayout(False)
        Me.General.PerformLayout()
        CType(Me.PrivateKeyTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PassphraseTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AuthenticationModeRadio.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConnectionTypeComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TimeoutTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UsernameTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PortTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HostTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Advanced.ResumeLayout(False)
        Me.Advanced.PerformLayout()
        CType(Me.MaxSSLVersionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SSLVersionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReuseConnectionCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TransferBufferSizeTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IgnoreServerIPCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PassiveModeCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BinaryTransferCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DefaultRemoteDirectoryTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ProxyPage.ResumeLayout(False)
        Me.ProxyPage.PerformLayout()
        CType(Me.UseProxyCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyGroupControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ProxyGroupControl.ResumeLayout(False)
        Me.ProxyGroupControl.PerformLayout()
        CType(Me.ProxyTypeComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyPasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyUsernameTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyPortTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyHostTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents General As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents PasswordTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PasswordLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UsernameTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PortTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HostTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProxyPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProxyGroupControl As DevExpress.XtraEditors.GroupControl
    Friend WithEvents UseProxyCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ProxyPasswordTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProxyUsernameTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProxyPortTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProxyHostTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TimeoutTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ConnectionTypeComboBox As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents ProxyTypeComboBox As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents TestConnectionButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Advanced As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DefaultRemoteDirectoryTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BinaryTransferCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PassiveModeCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents IgnoreServerIPCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents TransferBufferSizeTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TransferBufferSizeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReuseConnectionCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SSLVersionLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PrivateKeyTextbox As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents PassphraseLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PassphraseTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AuthenticationModeRadio As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MaxSSLVersionLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl

End Class
End Namespace
