<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateSecretKeyForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateSecretKeyForm))
        Me.CreateKeysButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CheckArmored = New DevExpress.XtraEditors.CheckEdit()
        Me.PasswordTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.NameTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.PassphraseLabel = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.EmailAddressTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.CommentTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.PasswordConfirmTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.PrivateKeyLocationTextbox = New DevExpress.XtraEditors.ButtonEdit()
        Me.PublicKeyLocationTextbox = New DevExpress.XtraEditors.ButtonEdit()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.CheckArmored.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NameTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmailAddressTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CommentTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PasswordConfirmTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.PrivateKeyLocationTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PublicKeyLocationTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CreateKeysButton
        '
        Me.CreateKeysButton.Location = New System.Drawing.Point(308, 294)
        Me.CreateKeysButton.Name = "CreateKeysButton"
        Me.CreateKeysButton.Size = New System.Drawing.Size(90, 23)
        Me.CreateKeysButton.TabIndex = 2
        Me.CreateKeysButton.Text = "Generate Keys"
        '
        'CheckArmored
        '
        Me.CheckArmored.Location = New System.Drawing.Point(160, 296)
        Me.CheckArmored.Name = "CheckArmored"
        Me.CheckArmored.Properties.Caption = ""
        Me.CheckArmored.Size = New System.Drawing.Size(20, 19)
        Me.CheckArmored.TabIndex = 13
        Me.CheckArmored.Visible = False
        '
        'PasswordTextbox
        '
        Me.PasswordTextbox.Location = New System.Drawing.Point(152, 110)
        Me.PasswordTextbox.Name = "PasswordTextbox"
        Me.PasswordTextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextbox.Size = New System.Drawing.Size(225, 20)
        Me.PasswordTextbox.TabIndex = 7
        '
        'NameTextbox
        '
        Me.NameTextbox.Location = New System.Drawing.Point(152, 32)
        Me.NameTextbox.Name = "NameTextbox"
        Me.NameTextbox.Size = New System.Drawing.Size(225, 20)
        Me.NameTextbox.TabIndex = 1
        '
        'PassphraseLabel
        '
        Me.PassphraseLabel.Location = New System.Drawing.Point(5, 113)
        Me.PassphraseLabel.Name = "PassphraseLabel"
        Me.PassphraseLabel.Size = New System.Drawing.Size(71, 13)
        Me.PassphraseLabel.TabIndex = 6
        Me.PassphraseLabel.Text = "Key Password:"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(15, 298)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(41, 13)
        Me.LabelControl2.TabIndex = 9
        Me.LabelControl2.Text = "Armored"
        Me.LabelControl2.Visible = False
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(5, 35)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(56, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "Your Name:"
        '
        'EmailAddressTextbox
        '
        Me.EmailAddressTextbox.EditValue = ""
        Me.EmailAddressTextbox.Location = New System.Drawing.Point(152, 58)
        Me.EmailAddressTextbox.Name = "EmailAddressTextbox"
        Me.EmailAddressTextbox.Size = New System.Drawing.Size(225, 20)
        Me.EmailAddressTextbox.TabIndex = 3
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(5, 61)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl4.TabIndex = 2
        Me.LabelControl4.Text = "Email Address:"
        '
        'CommentTextbox
        '
        Me.CommentTextbox.EditValue = ""
        Me.CommentTextbox.Location = New System.Drawing.Point(152, 84)
        Me.CommentTextbox.Name = "CommentTextbox"
        Me.CommentTextbox.Size = New System.Drawing.Size(225, 20)
        Me.CommentTextbox.TabIndex = 5
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(5, 87)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl5.TabIndex = 4
        Me.LabelControl5.Text = "Key Comment:"
        '
        'PasswordConfirmTextbox
        '
        Me.PasswordConfirmTextbox.Location = New System.Drawing.Point(152, 136)
        Me.PasswordConfirmTextbox.Name = "PasswordConfirmTextbox"
        Me.PasswordConfirmTextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordConfirmTextbox.Size = New System.Drawing.Size(225, 20)
        Me.PasswordConfirmTextbox.TabIndex = 9
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(5, 139)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(111, 13)
        Me.LabelControl3.TabIndex = 8
        Me.LabelControl3.Text = "Confirm Key Password:"
        '
        'LabelControl6
        '
        Me.LabelControl6.Appearance.Options.UseTextOptions = True
        Me.LabelControl6.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl6.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelControl6.Location = New System.Drawing.Point(15, 323)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(383, 51)
        Me.LabelControl6.TabIndex = 0
        Me.LabelControl6.Text = "This key generator creates a simple RSA public and private key rings with 2048 st" & _
            "rength. If you need a more advanced key generator please download the freely ava" & _
            "ilable Cryptophane program."
        '
        'GroupControl1
        '
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.LabelControl8)
        Me.GroupControl1.Controls.Add(Me.LabelControl7)
        Me.GroupControl1.Controls.Add(Me.PrivateKeyLocationTextbox)
        Me.GroupControl1.Controls.Add(Me.PublicKeyLocationTextbox)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.PassphraseLabel)
        Me.GroupControl1.Controls.Add(Me.PasswordConfirmTextbox)
        Me.GroupControl1.Controls.Add(Me.NameTextbox)
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Controls.Add(Me.PasswordTextbox)
        Me.GroupControl1.Controls.Add(Me.CommentTextbox)
        Me.GroupControl1.Controls.Add(Me.LabelControl4)
        Me.GroupControl1.Controls.Add(Me.LabelControl5)
        Me.GroupControl1.Controls.Add(Me.EmailAddressTextbox)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 69)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(383, 219)
        Me.GroupControl1.TabIndex = 1
        Me.GroupControl1.Text = "Key Information"
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(5, 191)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(134, 13)
        Me.LabelControl8.TabIndex = 12
        Me.LabelControl8.Text = "Choose Public Key Location:"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(5, 165)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(141, 13)
        Me.LabelControl7.TabIndex = 10
        Me.LabelControl7.Text = "Choose Private Key Location:"
        '
        'PrivateKeyLocationTextbox
        '
        Me.PrivateKeyLocationTextbox.Location = New System.Drawing.Point(152, 162)
        Me.PrivateKeyLocationTextbox.Name = "PrivateKeyLocationTextbox"
        Me.PrivateKeyLocationTextbox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.PrivateKeyLocationTextbox.Properties.ReadOnly = True
        Me.PrivateKeyLocationTextbox.Size = New System.Drawing.Size(225, 20)
        Me.PrivateKeyLocationTextbox.TabIndex = 11
        '
        'PublicKeyLocationTextbox
        '
        Me.PublicKeyLocationTextbox.Location = New System.Drawing.Point(152, 188)
        Me.PublicKeyLocationTextbox.Name = "PublicKeyLocationTextbox"
        Me.PublicKeyLocationTextbox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.PublicKeyLocationTextbox.Properties.ReadOnly = True
        Me.PublicKeyLocationTextbox.Size = New System.Drawing.Size(225, 20)
        Me.PublicKeyLocationTextbox.TabIndex = 13
        '
        'LabelControl9
        '
        Me.LabelControl9.Appearance.Options.UseTextOptions = True
        Me.LabelControl9.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl9.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelControl9.Location = New System.Drawing.Point(12, 12)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(383, 51)
        Me.LabelControl9.TabIndex = 14
        Me.LabelControl9.Text = resources.GetString("LabelControl9.Text")
        '
        'CreateSecretKeyForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(410, 377)
        Me.Controls.Add(Me.LabelControl9)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.LabelControl6)
        Me.Controls.Add(Me.CreateKeysButton)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.CheckArmored)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CreateSecretKeyForm"
        Me.Text = "Generate Keys"
        CType(Me.CheckArmored.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NameTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmailAddressTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CommentTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PasswordConfirmTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.PrivateKeyLocationTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PublicKeyLocationTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CreateKeysButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CheckArmored As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PasswordTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents NameTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PassphraseLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EmailAddressTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CommentTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PasswordConfirmTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PrivateKeyLocationTextbox As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents PublicKeyLocationTextbox As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
End Class
