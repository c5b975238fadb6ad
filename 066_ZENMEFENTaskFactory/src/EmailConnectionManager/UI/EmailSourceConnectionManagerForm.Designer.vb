Namespace EmailConnectionManager.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailSourceConnectionManagerForm
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EmailSourceConnectionManagerForm))
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.ServerAddressTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.AccountTypeComboBox = New DevExpress.XtraEditors.LookUpEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.ConnectionRequiresSPA = New DevExpress.XtraEditors.CheckEdit()
        Me.UserNameTextBox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.PasswordTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.TestButton = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.GetMessagesButton = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.FoldersGroup = New DevExpress.XtraEditors.GroupControl()
        Me.RootFolderTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
        Me.TimeoutSecondsTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.ConnectionRequiresSSLCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.EncryptedConnectionComboBox = New DevExpress.XtraEditors.LookUpEdit()
        Me.ServerEncryptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ServerPortNumberTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.ServerLabel = New DevExpress.XtraEditors.LabelControl()
        Me.btnCancelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ReuseConnectionCheckbox = New DevExpress.XtraEditors.CheckEdit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.ServerAddressTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AccountTypeComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.ConnectionRequiresSPA.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserNameTextBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        Me.XtraTabPage2.SuspendLayout()
        CType(Me.FoldersGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FoldersGroup.SuspendLayout()
        CType(Me.RootFolderTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl4.SuspendLayout()
        CType(Me.TimeoutSecondsTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.ConnectionRequiresSSLCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EncryptedConnectionComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServerPortNumberTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReuseConnectionCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupControl1
        '
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.ServerAddressTextbox)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.AccountTypeComboBox)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Location = New System.Drawing.Point(3, 3)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(381, 76)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "Server Information"
        '
        'ServerAddressTextbox
        '
        Me.ServerAddressTextbox.Location = New System.Drawing.Point(151, 49)
        Me.ServerAddressTextbox.Name = "ServerAddressTextbox"
        Me.ServerAddressTextbox.Size = New System.Drawing.Size(219, 20)
        Me.ServerAddressTextbox.TabIndex = 1
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(5, 52)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(57, 13)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Text = "Mail Server:"
        '
        'AccountTypeComboBox
        '
        Me.AccountTypeComboBox.Location = New System.Drawing.Point(151, 23)
        Me.AccountTypeComboBox.Name = "AccountTypeComboBox"
        Me.AccountTypeComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AccountTypeComboBox.Properties.NullText = ""
        Me.AccountTypeComboBox.Size = New System.Drawing.Size(219, 20)
        Me.AccountTypeComboBox.TabIndex = 0
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(5, 26)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "Protocol Type:"
        '
        'GroupControl2
        '
        Me.GroupControl2.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl2.AppearanceCaption.Options.UseFont = True
        Me.GroupControl2.Controls.Add(Me.ConnectionRequiresSPA)
        Me.GroupControl2.Controls.Add(Me.UserNameTextBox)
        Me.GroupControl2.Controls.Add(Me.LabelControl4)
        Me.GroupControl2.Controls.Add(Me.PasswordTextbox)
        Me.GroupControl2.Controls.Add(Me.LabelControl3)
        Me.GroupControl2.Location = New System.Drawing.Point(3, 85)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(381, 101)
        Me.GroupControl2.TabIndex = 0
        Me.GroupControl2.Text = "Login Information"
        '
        'ConnectionRequiresSPA
        '
        Me.ConnectionRequiresSPA.Enabled = False
        Me.ConnectionRequiresSPA.Location = New System.Drawing.Point(5, 75)
        Me.ConnectionRequiresSPA.Name = "ConnectionRequiresSPA"
        Me.ConnectionRequiresSPA.Properties.Caption = "Require Secure Pasword Authentication (SPA)"
        Me.ConnectionRequiresSPA.Size = New System.Drawing.Size(269, 18)
        Me.ConnectionRequiresSPA.TabIndex = 10
        '
        'UserNameTextBox
        '
        Me.UserNameTextBox.Location = New System.Drawing.Point(151, 23)
        Me.UserNameTextBox.Name = "UserNameTextBox"
        Me.UserNameTextBox.Size = New System.Drawing.Size(219, 20)
        Me.UserNameTextBox.TabIndex = 2
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(5, 26)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(56, 13)
        Me.LabelControl4.TabIndex = 4
        Me.LabelControl4.Text = "User Name:"
        '
        'PasswordTextbox
        '
        Me.PasswordTextbox.Location = New System.Drawing.Point(151, 49)
        Me.PasswordTextbox.Name = "PasswordTextbox"
        Me.PasswordTextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextbox.Size = New System.Drawing.Size(219, 20)
        Me.PasswordTextbox.TabIndex = 3
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(5, 52)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(50, 13)
        Me.LabelControl3.TabIndex = 2
        Me.LabelControl3.Text = "Password:"
        '
        'TestButton
        '
        Me.TestButton.Location = New System.Drawing.Point(284, 192)
        Me.TestButton.Name = "TestButton"
        Me.TestButton.Size = New System.Drawing.Size(100, 23)
        Me.TestButton.TabIndex = 1
        Me.TestButton.Text = "Test Connection"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Location = New System.Drawing.Point(12, 12)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(399, 247)
        Me.XtraTabControl1.TabIndex = 6
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.GetMessagesButton)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl1)
        Me.XtraTabPage1.Controls.Add(Me.TestButton)
        Me.XtraTabPage1.Controls.Add(Me.GroupControl2)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(392, 219)
        Me.XtraTabPage1.Text = "General"
        '
        'GetMessagesButton
        '
        Me.GetMessagesButton.Location = New System.Drawing.Point(178, 192)
        Me.GetMessagesButton.Name = "GetMessagesButton"
        Me.GetMessagesButton.Size = New System.Drawing.Size(100, 23)
        Me.GetMessagesButton.TabIndex = 2
        Me.GetMessagesButton.Text = "Get Messages"
        Me.GetMessagesButton.Visible = False
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.FoldersGroup)
        Me.XtraTabPage2.Controls.Add(Me.GroupControl4)
        Me.XtraTabPage2.Controls.Add(Me.GroupControl3)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.PageEnabled = False
        Me.XtraTabPage2.Size = New System.Drawing.Size(392, 219)
        Me.XtraTabPage2.Text = "Advanced"
        '
        'FoldersGroup
        '
        Me.FoldersGroup.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.FoldersGroup.AppearanceCaption.Options.UseFont = True
        Me.FoldersGroup.Controls.Add(Me.RootFolderTextbox)
        Me.FoldersGroup.Controls.Add(Me.LabelControl6)
        Me.FoldersGroup.Location = New System.Drawing.Point(3, 145)
        Me.FoldersGroup.Name = "FoldersGroup"
        Me.FoldersGroup.Size = New System.Drawing.Size(384, 53)
        Me.FoldersGroup.TabIndex = 2
        Me.FoldersGroup.Text = "Folders"
        '
        'RootFolderTextbox
        '
        Me.RootFolderTextbox.Location = New System.Drawing.Point(97, 23)
        Me.RootFolderTextbox.Name = "RootFolderTextbox"
        Me.RootFolderTextbox.Size = New System.Drawing.Size(282, 20)
        Me.RootFolderTextbox.TabIndex = 1
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(5, 26)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(86, 13)
        Me.LabelControl6.TabIndex = 0
        Me.LabelControl6.Text = "Root folder path: "
        '
        'GroupControl4
        '
        Me.GroupControl4.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl4.AppearanceCaption.Options.UseFont = True
        Me.GroupControl4.Controls.Add(Me.ReuseConnectionCheckbox)
        Me.GroupControl4.Controls.Add(Me.TimeoutSecondsTextbox)
        Me.GroupControl4.Controls.Add(Me.LabelControl5)
        Me.GroupControl4.Location = New System.Drawing.Point(3, 86)
        Me.GroupControl4.Name = "GroupControl4"
        Me.GroupControl4.Size = New System.Drawing.Size(384, 53)
        Me.GroupControl4.TabIndex = 1
        Me.GroupControl4.Text = "Extra Settings"
        '
        'TimeoutSecondsTextbox
        '
        Me.TimeoutSecondsTextbox.EditValue = "60"
        Me.TimeoutSecondsTextbox.Location = New System.Drawing.Point(106, 25)
        Me.TimeoutSecondsTextbox.Name = "TimeoutSecondsTextbox"
        Me.TimeoutSecondsTextbox.Size = New System.Drawing.Size(38, 20)
        Me.TimeoutSecondsTextbox.TabIndex = 1
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(5, 28)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(95, 13)
        Me.LabelControl5.TabIndex = 0
        Me.LabelControl5.Text = "Timeout in seconds:"
        '
        'GroupControl3
        '
        Me.GroupControl3.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl3.AppearanceCaption.Options.UseFont = True
        Me.GroupControl3.Controls.Add(Me.ConnectionRequiresSSLCheckbox)
        Me.GroupControl3.Controls.Add(Me.EncryptedConnectionComboBox)
        Me.GroupControl3.Controls.Add(Me.ServerEncryptionLabel)
        Me.GroupControl3.Controls.Add(Me.ServerPortNumberTextbox)
        Me.GroupControl3.Controls.Add(Me.ServerLabel)
        Me.GroupControl3.Location = New System.Drawing.Point(3, 3)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(384, 77)
        Me.GroupControl3.TabIndex = 0
        Me.GroupControl3.Text = "Server Port Information"
        '
        'ConnectionRequiresSSLCheckbox
        '
        Me.ConnectionRequiresSSLCheckbox.Location = New System.Drawing.Point(267, 47)
        Me.ConnectionRequiresSSLCheckbox.Name = "ConnectionRequiresSSLCheckbox"
        Me.ConnectionRequiresSSLCheckbox.Properties.Caption = ""
        Me.ConnectionRequiresSSLCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.ConnectionRequiresSSLCheckbox.TabIndex = 3
        Me.ConnectionRequiresSSLCheckbox.Visible = False
        '
        'EncryptedConnectionComboBox
        '
        Me.EncryptedConnectionComboBox.Location = New System.Drawing.Point(269, 47)
        Me.EncryptedConnectionComboBox.Name = "EncryptedConnectionComboBox"
        Me.EncryptedConnectionComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EncryptedConnectionComboBox.Properties.NullText = ""
        Me.EncryptedConnectionComboBox.Size = New System.Drawing.Size(100, 20)
        Me.EncryptedConnectionComboBox.TabIndex = 3
        '
        'ServerEncryptionLabel
        '
        Me.ServerEncryptionLabel.Location = New System.Drawing.Point(18, 50)
        Me.ServerEncryptionLabel.Name = "ServerEncryptionLabel"
        Me.ServerEncryptionLabel.Size = New System.Drawing.Size(231, 13)
        Me.ServerEncryptionLabel.TabIndex = 2
        Me.ServerEncryptionLabel.Text = "Use the following type of encrypted connection:"
        '
        'ServerPortNumberTextbox
        '
        Me.ServerPortNumberTextbox.EditValue = "110"
        Me.ServerPortNumberTextbox.Location = New System.Drawing.Point(269, 21)
        Me.ServerPortNumberTextbox.Name = "ServerPortNumberTextbox"
        Me.ServerPortNumberTextbox.Size = New System.Drawing.Size(38, 20)
        Me.ServerPortNumberTextbox.TabIndex = 1
        '
        'ServerLabel
        '
        Me.ServerLabel.Location = New System.Drawing.Point(5, 27)
        Me.ServerLabel.Name = "ServerLabel"
        Me.ServerLabel.Size = New System.Drawing.Size(59, 13)
        Me.ServerLabel.TabIndex = 0
        Me.ServerLabel.Text = "Server Port:"
        '
        'btnCancelButton
        '
        Me.btnCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelButton.Location = New System.Drawing.Point(330, 265)
        Me.btnCancelButton.Name = "btnCancelButton"
        Me.btnCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelButton.TabIndex = 8
        Me.btnCancelButton.Text = "&Cancel"
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(249, 265)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 7
        Me.SaveButton.Text = "&OK"
        '
        'ReuseConnectionCheckbox
        '
        Me.ReuseConnectionCheckbox.Location = New System.Drawing.Point(150, 27)
        Me.ReuseConnectionCheckbox.Name = "ReuseConnectionCheckbox"
        Me.ReuseConnectionCheckbox.Properties.Caption = "Reuse Connection"
        Me.ReuseConnectionCheckbox.Size = New System.Drawing.Size(112, 18)
        Me.ReuseConnectionCheckbox.TabIndex = 4
        '
        'EmailSourceConnectionManagerForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(421, 295)
        Me.Controls.Add(Me.btnCancelButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "EmailSourceConnectionManagerForm"
        Me.Text = "TF - Email Connection Manager"
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.ServerAddressTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccountTypeComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.ConnectionRequiresSPA.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserNameTextBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.XtraTabPage2.ResumeLayout(False)
        CType(Me.FoldersGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FoldersGroup.ResumeLayout(False)
        Me.FoldersGroup.PerformLayout()
        CType(Me.RootFolderTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl4.ResumeLayout(False)
        Me.GroupControl4.PerformLayout()
        CType(Me.TimeoutSecondsTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        Me.GroupControl3.PerformLayout()
        CType(Me.ConnectionRequiresSSLCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EncryptedConnectionComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServerPortNumberTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReuseConnectionCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ServerAddressTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AccountTypeComboBox As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents UserNameTextBox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PasswordTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TestButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TimeoutSecondsTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FoldersGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents RootFolderTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GetMessagesButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ConnectionRequiresSPA As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ConnectionRequiresSSLCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents EncryptedConnectionComboBox As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents ServerEncryptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ServerPortNumberTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ServerLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReuseConnectionCheckbox As DevExpress.XtraEditors.CheckEdit
End Class
End Namespace
