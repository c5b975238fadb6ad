Namespace SalesForceConnectionManager.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SalesForceConnectionForm
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SalesForceConnectionForm))
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.TimeoutTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.TestLoginButton = New DevExpress.XtraEditors.SimpleButton()
        Me.PasswordTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.UsernameTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.CancelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.OkButton = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage3 = New DevExpress.XtraTab.XtraTabPage()
        Me.ReuseSameConnectionCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.ServerURLTextbox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.UseProxyCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.ProxyGroupControl = New DevExpress.XtraEditors.GroupControl()
        Me.ProxyAuthorizationSchemeLookupEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.AuthSchemeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ProxyDomainTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.ProxyPasswordTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.ProxyUsernameTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.ProxyPortTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.ProxyHostTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.TimeoutTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UsernameTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        Me.XtraTabPage3.SuspendLayout()
        CType(Me.ReuseSameConnectionCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServerURLTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage2.SuspendLayout()
        CType(Me.UseProxyCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyGroupControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ProxyGroupControl.SuspendLayout()
        CType(Me.ProxyAuthorizationSchemeLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyDomainTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyPasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyUsernameTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyPortTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyHostTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupControl1
        '
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.TimeoutTextbox)
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Controls.Add(Me.TestLoginButton)
        Me.GroupControl1.Controls.Add(Me.PasswordTextbox)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.UsernameTextbox)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Location = New System.Drawing.Point(3, 3)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(406, 151)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "SalesForce.com Login Information"
        '
        'TimeoutTextbox
        '
        Me.TimeoutTextbox.EditValue = "60"
        Me.TimeoutTextbox.Location = New System.Drawing.Point(109, 118)
        Me.TimeoutTextbox.Name = "TimeoutTextbox"
        Me.TimeoutTextbox.Size = New System.Drawing.Size(41, 20)
        Me.TimeoutTextbox.TabIndex = 6
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(7, 122)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(96, 13)
        Me.LabelControl3.TabIndex = 5
        Me.LabelControl3.Text = "Timeout (Seconds): "
        '
        'TestLoginButton
        '
        Me.TestLoginButton.Location = New System.Drawing.Point(326, 118)
        Me.TestLoginButton.Name = "TestLoginButton"
        Me.TestLoginButton.Size = New System.Drawing.Size(75, 23)
        Me.TestLoginButton.TabIndex = 0
        Me.TestLoginButton.Text = "Test Login"
        '
        'PasswordTextbox
        '
        Me.PasswordTextbox.EditValue = ""
        Me.PasswordTextbox.Location = New System.Drawing.Point(5, 92)
        Me.PasswordTextbox.Name = "PasswordTextbox"
        Me.PasswordTextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextbox.Size = New System.Drawing.Size(396, 20)
        Me.PasswordTextbox.TabIndex = 4
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(5, 73)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(145, 13)
        Me.LabelControl2.TabIndex = 3
        Me.LabelControl2.Text = "Password and Security Token:"
        '
        'UsernameTextbox
        '
        Me.UsernameTextbox.EditValue = ""
        Me.UsernameTextbox.Location = New System.Drawing.Point(5, 47)
        Me.UsernameTextbox.Name = "UsernameTextbox"
        Me.UsernameTextbox.Size = New System.Drawing.Size(396, 20)
        Me.UsernameTextbox.TabIndex = 2
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(5, 28)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(131, 13)
        Me.LabelControl1.TabIndex = 1
        Me.LabelControl1.Text = "User name (email address):"
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(351, 204)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 6
        Me.CancelButton.Text = "&Cancel"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(270, 204)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 7
        Me.OkButton.Text = "&OK"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Location = New System.Drawing.Point(12, 12)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(419, 186)
        Me.XtraTabControl1.TabIndex = 8
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage3, Me.XtraTabPage2})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.GroupControl1)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(412, 158)
        Me.XtraTabPage1.Text = "Login Information"
        '
        'XtraTabPage3
        '
        Me.XtraTabPage3.Controls.Add(Me.ReuseSameConnectionCheckbox)
        Me.XtraTabPage3.Controls.Add(Me.LabelControl5)
        Me.XtraTabPage3.Controls.Add(Me.ServerURLTextbox)
        Me.XtraTabPage3.Controls.Add(Me.LabelControl4)
        Me.XtraTabPage3.Name = "XtraTabPage3"
        Me.XtraTabPage3.Size = New System.Drawing.Size(412, 158)
        Me.XtraTabPage3.Text = "Advanced"
        '
        'ReuseSameConnectionCheckbox
        '
        Me.ReuseSameConnectionCheckbox.Location = New System.Drawing.Point(3, 48)
        Me.ReuseSameConnectionCheckbox.Name = "ReuseSameConnectionCheckbox"
        Me.ReuseSameConnectionCheckbox.Properties.Caption = "Reuse same connection across all tasks"
        Me.ReuseSameConnectionCheckbox.Size = New System.Drawing.Size(217, 18)
        Me.ReuseSameConnectionCheckbox.TabIndex = 4
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(55, 29)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(353, 13)
        Me.LabelControl5.TabIndex = 3
        Me.LabelControl5.Text = "** The server url is used to define the url to the sandbox web service url."
        '
        'ServerURLTextbox
        '
        Me.ServerURLTextbox.Location = New System.Drawing.Point(116, 3)
        Me.ServerURLTextbox.Name = "ServerURLTextbox"
        Me.ServerURLTextbox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ServerURLTextbox.Properties.Items.AddRange(New Object() {"https://login.salesforce.com/services/Soap/u/35.0", "https://login.salesforce.com/services/Soap/u/34.0", "https://test.salesforce.com/services/Soap/u/36.0", "https://test.salesforce.com/services/Soap/u/35.0"})
        Me.ServerURLTextbox.Size = New System.Drawing.Size(292, 20)
        Me.ServerURLTextbox.TabIndex = 2
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(3, 6)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(107, 13)
        Me.LabelControl4.TabIndex = 0
        Me.LabelControl4.Text = "Server URL (optional):"
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.UseProxyCheckbox)
        Me.XtraTabPage2.Controls.Add(Me.LabelControl7)
        Me.XtraTabPage2.Controls.Add(Me.ProxyGroupControl)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(412, 158)
        Me.XtraTabPage2.Text = "Proxy Information"
        '
        'UseProxyCheckbox
        '
        Me.UseProxyCheckbox.Location = New System.Drawing.Point(96, 2)
        Me.UseProxyCheckbox.Name = "UseProxyCheckbox"
        Me.UseProxyCheckbox.Properties.Caption = ""
        Me.UseProxyCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.UseProxyCheckbox.TabIndex = 6
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(5, 5)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl7.TabIndex = 5
        Me.LabelControl7.Text = "Use Proxy:"
        '
        'ProxyGroupControl
        '
        Me.ProxyGroupControl.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.ProxyGroupControl.Controls.Add(Me.ProxyAuthorizationSchemeLookupEdit)
        Me.ProxyGroupControl.Controls.Add(Me.AuthSchemeLabel)
        Me.ProxyGroupControl.Controls.Add(Me.ProxyDomainTextbox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl6)
        Me.ProxyGroupControl.Controls.Add(Me.ProxyPasswordTextbox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl10)
        Me.ProxyGroupControl.Controls.Add(Me.ProxyUsernameTextbox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl11)
        Me.ProxyGroupControl.Controls.Add(Me.ProxyPortTextbox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl8)
        Me.ProxyGroupControl.Controls.Add(Me.ProxyHostTextbox)
        Me.ProxyGroupControl.Controls.Add(Me.LabelControl9)
        Me.ProxyGroupControl.Enabled = False
        Me.ProxyGroupControl.Location = New System.Drawing.Point(3, 22)
        Me.ProxyGroupControl.Name = "ProxyGroupControl"
        Me.ProxyGroupControl.Size = New System.Drawing.Size(406, 132)
        Me.ProxyGroupControl.TabIndex = 7
        Me.ProxyGroupControl.Text = "Proxy Information"
        '
        'ProxyAuthorizationSchemeLookupEdit
        '
        Me.ProxyAuthorizationSchemeLookupEdit.Location = New System.Drawing.Point(95, 103)
        Me.ProxyAuthorizationSchemeLookupEdit.Name = "ProxyAuthorizationSchemeLookupEdit"
        Me.ProxyAuthorizationSchemeLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ProxyAuthorizationSchemeLookupEdit.Properties.NullText = ""
        Me.ProxyAuthorizationSchemeLookupEdit.Size = New System.Drawing.Size(303, 20)
        Me.ProxyAuthorizationSchemeLookupEdit.TabIndex = 47
        '
        'AuthSchemeLabel
        '
        Me.AuthSchemeLabel.Location = New System.Drawing.Point(5, 106)
        Me.AuthSchemeLabel.Name = "AuthSchemeLabel"
        Me.AuthSchemeLabel.Size = New System.Drawing.Size(67, 13)
        Me.AuthSchemeLabel.TabIndex = 21
        Me.AuthSchemeLabel.Text = "Auth Scheme:"
        '
        'ProxyDomainTextbox
        '
        Me.ProxyDomainTextbox.Location = New System.Drawing.Point(95, 51)
        Me.ProxyDomainTextbox.Name = "ProxyDomainTextbox"
        Me.ProxyDomainTextbox.Size = New System.Drawing.Size(303, 20)
        Me.ProxyDomainTextbox.TabIndex = 2
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(5, 54)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl6.TabIndex = 20
        Me.LabelControl6.Text = "Domain:"
        '
        'ProxyPasswordTextbox
        '
        Me.ProxyPasswordTextbox.Location = New System.Drawing.Point(279, 77)
        Me.ProxyPasswordTextbox.Name = "ProxyPasswordTextbox"
        Me.ProxyPasswordTextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ProxyPasswordTextbox.Size = New System.Drawing.Size(119, 20)
        Me.ProxyPasswordTextbox.TabIndex = 4
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(223, 80)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(50, 13)
        Me.LabelControl10.TabIndex = 6
        Me.LabelControl10.Text = "Password:"
        '
        'ProxyUsernameTextbox
        '
        Me.ProxyUsernameTextbox.Location = New System.Drawing.Point(95, 77)
        Me.ProxyUsernameTextbox.Name = "ProxyUsernameTextbox"
        Me.ProxyUsernameTextbox.Size = New System.Drawing.Size(119, 20)
        Me.ProxyUsernameTextbox.TabIndex = 3
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(5, 80)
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
        Me.ProxyPortTextbox.TabIndex = 1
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
        Me.ProxyHostTextbox.TabIndex = 0
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(5, 28)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(26, 13)
        Me.LabelControl9.TabIndex = 2
        Me.LabelControl9.Text = "Host:"
        '
        'SalesForceConnectionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(434, 235)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "SalesForceConnectionForm"
        Me.Text = "TF - SalesForce.com Connection Manager"
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.TimeoutTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UsernameTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.XtraTabPage3.ResumeLayout(False)
        Me.XtraTabPage3.PerformLayout()
        CType(Me.ReuseSameConnectionCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServerURLTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage2.ResumeLayout(False)
        Me.XtraTabPage2.PerformLayout()
        CType(Me.UseProxyCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyGroupControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ProxyGroupControl.ResumeLayout(False)
        Me.ProxyGroupControl.PerformLayout()
        CType(Me.ProxyAuthorizationSchemeLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyDomainTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyPasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyUsernameTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyPortTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyHostTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PasswordTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UsernameTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TestLoginButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OkButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TimeoutTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UseProxyCheckbox As DevExpress.XtraEditors.CheckEdit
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
    Friend WithEvents XtraTabPage3 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ServerURLTextbox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReuseSameConnectionCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ProxyDomainTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AuthSchemeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProxyAuthorizationSchemeLookupEdit As DevExpress.XtraEditors.LookUpEdit
End Class
End Namespace
