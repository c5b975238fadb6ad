Namespace SharepointConnectionManager.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SharePointConnectionForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SharePointConnectionForm))
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.DeploymentTypeLookupEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.TestConnection = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.TimeoutTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.PasswordTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.UserNameTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.ServerURLTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.ProxyGroupControl = New DevExpress.XtraEditors.GroupControl()
        Me.ProxyPasswordTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.ProxyUsernameTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.ProxyPortTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.ProxyHostTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.UseProxyCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.OkButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CancelButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        CType(Me.DeploymentTypeLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TimeoutTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserNameTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServerURLTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage2.SuspendLayout()
        CType(Me.ProxyGroupControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ProxyGroupControl.SuspendLayout()
        CType(Me.ProxyPasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyUsernameTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyPortTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyHostTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UseProxyCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Location = New System.Drawing.Point(12, 12)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(417, 181)
        Me.XtraTabControl1.TabIndex = 0
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.DeploymentTypeLookupEdit)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl6)
        Me.XtraTabPage1.Controls.Add(Me.TestConnection)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl5)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl4)
        Me.XtraTabPage1.Controls.Add(Me.TimeoutTextbox)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl3)
        Me.XtraTabPage1.Controls.Add(Me.PasswordTextbox)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl2)
        Me.XtraTabPage1.Controls.Add(Me.UserNameTextbox)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl1)
        Me.XtraTabPage1.Controls.Add(Me.ServerURLTextbox)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(410, 153)
        Me.XtraTabPage1.Text = "Connection Settings"
        '
        'DeploymentTypeLookupEdit
        '
        Me.DeploymentTypeLookupEdit.Location = New System.Drawing.Point(80, 29)
        Me.DeploymentTypeLookupEdit.Name = "DeploymentTypeLookupEdit"
        Me.DeploymentTypeLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DeploymentTypeLookupEdit.Properties.NullText = ""
        Me.DeploymentTypeLookupEdit.Size = New System.Drawing.Size(327, 20)
        Me.DeploymentTypeLookupEdit.TabIndex = 1
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(3, 32)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl6.TabIndex = 10
        Me.LabelControl6.Text = "Deployment:"
        '
        'TestConnection
        '
        Me.TestConnection.Location = New System.Drawing.Point(159, 108)
        Me.TestConnection.Name = "TestConnection"
        Me.TestConnection.Size = New System.Drawing.Size(248, 23)
        Me.TestConnection.TabIndex = 5
        Me.TestConnection.Text = "&Test Connection"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(114, 111)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl5.TabIndex = 8
        Me.LabelControl5.Text = "seconds"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(3, 110)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(42, 13)
        Me.LabelControl4.TabIndex = 7
        Me.LabelControl4.Text = "Timeout:"
        '
        'TimeoutTextbox
        '
        Me.TimeoutTextbox.EditValue = "60"
        Me.TimeoutTextbox.Location = New System.Drawing.Point(80, 107)
        Me.TimeoutTextbox.Name = "TimeoutTextbox"
        Me.TimeoutTextbox.Size = New System.Drawing.Size(28, 20)
        Me.TimeoutTextbox.TabIndex = 4
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(3, 84)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(50, 13)
        Me.LabelControl3.TabIndex = 5
        Me.LabelControl3.Text = "Password:"
        '
        'PasswordTextbox
        '
        Me.PasswordTextbox.EditValue = ""
        Me.PasswordTextbox.Location = New System.Drawing.Point(80, 81)
        Me.PasswordTextbox.Name = "PasswordTextbox"
        Me.PasswordTextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextbox.Size = New System.Drawing.Size(327, 20)
        Me.PasswordTextbox.TabIndex = 3
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(3, 58)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(56, 13)
        Me.LabelControl2.TabIndex = 3
        Me.LabelControl2.Text = "User Name:"
        '
        'UserNameTextbox
        '
        Me.UserNameTextbox.EditValue = ""
        Me.UserNameTextbox.Location = New System.Drawing.Point(80, 55)
        Me.UserNameTextbox.Name = "UserNameTextbox"
        Me.UserNameTextbox.Size = New System.Drawing.Size(327, 20)
        Me.UserNameTextbox.TabIndex = 2
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(3, 6)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(58, 13)
        Me.LabelControl1.TabIndex = 1
        Me.LabelControl1.Text = "Server URL:"
        '
        'ServerURLTextbox
        '
        Me.ServerURLTextbox.EditValue = ""
        Me.ServerURLTextbox.Location = New System.Drawing.Point(80, 3)
        Me.ServerURLTextbox.Name = "ServerURLTextbox"
        Me.ServerURLTextbox.Size = New System.Drawing.Size(327, 20)
        Me.ServerURLTextbox.TabIndex = 0
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.LabelControl7)
        Me.XtraTabPage2.Controls.Add(Me.ProxyGroupControl)
        Me.XtraTabPage2.Controls.Add(Me.UseProxyCheckbox)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(410, 153)
        Me.XtraTabPage2.Text = "Proxy Settings"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(3, 3)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl7.TabIndex = 8
        Me.LabelControl7.Text = "Use Proxy:"
        '
        'ProxyGroupControl
        '
        Me.ProxyGroupControl.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ProxyGroupControl.Controls.Add(Me.ProxyPasswordTextbox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl10)
        Me.ProxyGroupControl.Controls.Add(Me.ProxyUsernameTextbox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl11)
        Me.ProxyGroupControl.Controls.Add(Me.ProxyPortTextbox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl8)
        Me.ProxyGroupControl.Controls.Add(Me.ProxyHostTextbox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl9)
        Me.ProxyGroupControl.Enabled = False
        Me.ProxyGroupControl.Location = New System.Drawing.Point(1, 20)
        Me.ProxyGroupControl.Name = "ProxyGroupControl"
        Me.ProxyGroupControl.Size = New System.Drawing.Size(406, 105)
        Me.ProxyGroupControl.TabIndex = 10
        Me.ProxyGroupControl.Text = "Proxy Information"
        '
        'ProxyPasswordTextbox
        '
        Me.ProxyPasswordTextbox.Location = New System.Drawing.Point(95, 77)
        Me.ProxyPasswordTextbox.Name = "ProxyPasswordTextbox"
        Me.ProxyPasswordTextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ProxyPasswordTextbox.Size = New System.Drawing.Size(225, 20)
        Me.ProxyPasswordTextbox.TabIndex = 7
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(5, 80)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(50, 13)
        Me.LabelControl10.TabIndex = 6
        Me.LabelControl10.Text = "Password:"
        '
        'ProxyUsernameTextbox
        '
        Me.ProxyUsernameTextbox.Location = New System.Drawing.Point(95, 51)
        Me.ProxyUsernameTextbox.Name = "ProxyUsernameTextbox"
        Me.ProxyUsernameTextbox.Size = New System.Drawing.Size(225, 20)
        Me.ProxyUsernameTextbox.TabIndex = 5
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(5, 54)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl11.TabIndex = 4
        Me.LabelControl11.Text = "User name:"
        '
        'ProxyPortTextbox
        '
        Me.ProxyPortTextbox.Location = New System.Drawing.Point(359, 25)
        Me.ProxyPortTextbox.Name = "ProxyPortTextbox"
        Me.ProxyPortTextbox.Size = New System.Drawing.Size(39, 20)
        Me.ProxyPortTextbox.TabIndex = 19
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(326, 28)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(24, 13)
        Me.LabelControl8.TabIndex = 18
        Me.LabelControl8.Text = "Port:"
        '
        'ProxyHostTextbox
        '
        Me.ProxyHostTextbox.Location = New System.Drawing.Point(95, 25)
        Me.ProxyHostTextbox.Name = "ProxyHostTextbox"
        Me.ProxyHostTextbox.Size = New System.Drawing.Size(225, 20)
        Me.ProxyHostTextbox.TabIndex = 3
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(5, 28)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(26, 13)
        Me.LabelControl9.TabIndex = 2
        Me.LabelControl9.Text = "Host:"
        '
        'UseProxyCheckbox
        '
        Me.UseProxyCheckbox.Location = New System.Drawing.Point(94, 0)
        Me.UseProxyCheckbox.Name = "UseProxyCheckbox"
        Me.UseProxyCheckbox.Properties.Caption = ""
        Me.UseProxyCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.UseProxyCheckbox.TabIndex = 9
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(273, 199)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "&OK"
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(354, 199)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = "&Cancel"
        '
        'SharePointConnectionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(437, 234)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SharePointConnectionForm"
        Me.Text = "TF Sharepoint Connection"
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.XtraTabPage1.PerformLayout()
        CType(Me.DeploymentTypeLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TimeoutTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserNameTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServerURLTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage2.ResumeLayout(False)
        Me.XtraTabPage2.PerformLayout()
        CType(Me.ProxyGroupControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ProxyGroupControl.ResumeLayout(False)
        Me.ProxyGroupControl.PerformLayout()
        CType(Me.ProxyPasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyUsernameTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyPortTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyHostTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UseProxyCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UserNameTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ServerURLTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TimeoutTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PasswordTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProxyGroupControl As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ProxyPasswordTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProxyUsernameTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProxyPortTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProxyHostTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UseProxyCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents TestConnection As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OkButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DeploymentTypeLookupEdit As DevExpress.XtraEditors.LookUpEdit
End Class
End Namespace
