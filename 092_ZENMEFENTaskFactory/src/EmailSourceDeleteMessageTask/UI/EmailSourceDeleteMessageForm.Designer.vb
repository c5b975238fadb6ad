Namespace EmailSourceDeleteMessageTask.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailSourceDeleteMessageForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EmailSourceDeleteMessageForm))
        Me.EmailConnectionManagerComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.MessageIdsVariableComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        Me.CancelButton = New DevExpress.XtraEditors.SimpleButton
        Me.OKButton = New DevExpress.XtraEditors.SimpleButton
        Me.ExpressionsButton = New DevExpress.XtraEditors.SimpleButton
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl
        Me.FolderToMoveMessagesToTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl
        Me.SlashesLabel = New DevExpress.XtraEditors.LabelControl
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmailConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MessageIdsVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FolderToMoveMessagesToTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 229)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(526, 5)
        '
        'EmailConnectionManagerComboBox
        '
        Me.EmailConnectionManagerComboBox.Location = New System.Drawing.Point(244, 107)
        Me.EmailConnectionManagerComboBox.Name = "EmailConnectionManagerComboBox"
        Me.EmailConnectionManagerComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EmailConnectionManagerComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EmailConnectionManagerComboBox.Size = New System.Drawing.Size(330, 20)
        Me.EmailConnectionManagerComboBox.TabIndex = 21
        '
        'MessageIdsVariableComboBox
        '
        Me.MessageIdsVariableComboBox.Location = New System.Drawing.Point(244, 133)
        Me.MessageIdsVariableComboBox.Name = "MessageIdsVariableComboBox"
        Me.MessageIdsVariableComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.MessageIdsVariableComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.MessageIdsVariableComboBox.Size = New System.Drawing.Size(330, 20)
        Me.MessageIdsVariableComboBox.TabIndex = 22
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(12, 107)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(223, 13)
        Me.LabelControl1.TabIndex = 23
        Me.LabelControl1.Text = "Select Email Connection Manager (IMAP Only):"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(12, 136)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(138, 13)
        Me.LabelControl2.TabIndex = 24
        Me.LabelControl2.Text = "Select Message IDs Variable:"
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Options.UseTextOptions = True
        Me.LabelControl3.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelControl3.Location = New System.Drawing.Point(12, 65)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(562, 36)
        Me.LabelControl3.TabIndex = 25
        Me.LabelControl3.Text = resources.GetString("LabelControl3.Text")
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(499, 200)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 29
        Me.CancelButton.Text = "&Cancel"
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.Location = New System.Drawing.Point(418, 200)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 30
        Me.OKButton.Text = "&Ok"
        '
        'ExpressionsButton
        '
        Me.ExpressionsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExpressionsButton.Location = New System.Drawing.Point(12, 200)
        Me.ExpressionsButton.Name = "ExpressionsButton"
        Me.ExpressionsButton.Size = New System.Drawing.Size(75, 23)
        Me.ExpressionsButton.TabIndex = 31
        Me.ExpressionsButton.Text = "&Expressions"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(12, 162)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(147, 13)
        Me.LabelControl4.TabIndex = 32
        Me.LabelControl4.Text = "Folder to move message(s) to:"
        '
        'FolderToMoveMessagesToTextbox
        '
        Me.FolderToMoveMessagesToTextbox.Location = New System.Drawing.Point(244, 159)
        Me.FolderToMoveMessagesToTextbox.Name = "FolderToMoveMessagesToTextbox"
        Me.FolderToMoveMessagesToTextbox.Size = New System.Drawing.Size(168, 20)
        Me.FolderToMoveMessagesToTextbox.TabIndex = 33
        '
        'LabelControl5
        '
        Me.LabelControl5.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl5.Appearance.ForeColor = System.Drawing.Color.DarkRed
        Me.LabelControl5.Appearance.Options.UseFont = True
        Me.LabelControl5.Appearance.Options.UseForeColor = True
        Me.LabelControl5.Location = New System.Drawing.Point(418, 162)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(153, 13)
        Me.LabelControl5.TabIndex = 34
        Me.LabelControl5.Text = "Leave blank to delete messages"
        '
        'SlashesLabel
        '
        Me.SlashesLabel.Appearance.BackColor = System.Drawing.Color.White
        Me.SlashesLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SlashesLabel.Appearance.ForeColor = System.Drawing.Color.DarkRed
        Me.SlashesLabel.Appearance.Options.UseBackColor = True
        Me.SlashesLabel.Appearance.Options.UseFont = True
        Me.SlashesLabel.Appearance.Options.UseForeColor = True
        Me.SlashesLabel.Location = New System.Drawing.Point(37, 181)
        Me.SlashesLabel.Name = "SlashesLabel"
        Me.SlashesLabel.Size = New System.Drawing.Size(524, 13)
        Me.SlashesLabel.TabIndex = 35
        Me.SlashesLabel.Text = "Most IMAP servers use periods or forward slashes between folders. (e.g. Inbox.Impo" & _
            "rtant, Input/Important)"
        Me.SlashesLabel.Visible = False
        '
        'EmailSourceDeleteMessageForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(586, 303)
        Me.Controls.Add(Me.SlashesLabel)
        Me.Controls.Add(Me.LabelControl5)
        Me.Controls.Add(Me.FolderToMoveMessagesToTextbox)
        Me.Controls.Add(Me.LabelControl4)
        Me.Controls.Add(Me.ExpressionsButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.LabelControl3)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.MessageIdsVariableComboBox)
        Me.Controls.Add(Me.EmailConnectionManagerComboBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "EmailSourceDeleteMessageForm"
        Me.Text = "TF - Email Source Delete or Move Messages Task"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.EmailConnectionManagerComboBox, 0)
        Me.Controls.SetChildIndex(Me.MessageIdsVariableComboBox, 0)
        Me.Controls.SetChildIndex(Me.LabelControl1, 0)
        Me.Controls.SetChildIndex(Me.LabelControl2, 0)
        Me.Controls.SetChildIndex(Me.LabelControl3, 0)
        Me.Controls.SetChildIndex(Me.OKButton, 0)
        Me.Controls.SetChildIndex(Me.CancelButton, 0)
        Me.Controls.SetChildIndex(Me.ExpressionsButton, 0)
        Me.Controls.SetChildIndex(Me.LabelControl4, 0)
        Me.Controls.SetChildIndex(Me.FolderToMoveMessagesToTextbox, 0)
        Me.Controls.SetChildIndex(Me.LabelControl5, 0)
        Me.Controls.SetChildIndex(Me.SlashesLabel, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmailConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MessageIdsVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FolderToMoveMessagesToTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EmailConnectionManagerComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents MessageIdsVariableComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OKButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ExpressionsButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FolderToMoveMessagesToTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SlashesLabel As DevExpress.XtraEditors.LabelControl
End Class
End Namespace
