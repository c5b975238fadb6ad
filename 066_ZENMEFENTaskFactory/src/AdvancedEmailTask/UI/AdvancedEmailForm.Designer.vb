Imports DevExpress.XtraEditors

Namespace AdvancedEmailTask.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedEmailForm
    Inherits BaseForm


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
        Me.EmailConnectionManagerComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.SendFromTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.SendToTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.SendToTypeTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.SendToCCTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.SendToBCCTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.SubjectTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.PriorityComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.MessageSourceTypeComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.MessageSourceComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.MessageTextbox = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.UsePlainTextCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.PlainTextMessageTextbox = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.AttachmentsTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.LogFilePathTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.CancelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.OKButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ExpressionsButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmailConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SendFromTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SendToTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SendToTypeTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SendToCCTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SendToBCCTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SubjectTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriorityComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MessageSourceTypeComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MessageSourceComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MessageTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UsePlainTextCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PlainTextMessageTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AttachmentsTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogFilePathTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(526, 5)
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(12, 73)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Text = "Email connection manager (SMTP):"
        '
        'EmailConnectionManagerComboBox
        '
        Me.EmailConnectionManagerComboBox.Location = New System.Drawing.Point(244, 70)
        Me.EmailConnectionManagerComboBox.Name = "EmailConnectionManagerComboBox"
        Me.EmailConnectionManagerComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EmailConnectionManagerComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.EmailConnectionManagerComboBox.Size = New System.Drawing.Size(330, 20)
        Me.EmailConnectionManagerComboBox.TabIndex = 0
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(12, 99)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Text = "Send from:"
        '
        'SendFromTextbox
        '
        Me.SendFromTextbox.Location = New System.Drawing.Point(244, 96)
        Me.SendFromTextbox.Name = "SendFromTextbox"
        Me.SendFromTextbox.Size = New System.Drawing.Size(330, 20)
        Me.SendFromTextbox.TabIndex = 1
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(12, 125)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Text = "Send to:"
        '
        'SendToTextbox
        '
        Me.SendToTextbox.Location = New System.Drawing.Point(244, 122)
        Me.SendToTextbox.Name = "SendToTextbox"
        Me.SendToTextbox.Size = New System.Drawing.Size(330, 20)
        Me.SendToTextbox.TabIndex = 2
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(12, 151)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Text = "Send to type:"
        '
        'SendToTypeTextbox
        '
        Me.SendToTypeTextbox.Location = New System.Drawing.Point(244, 148)
        Me.SendToTypeTextbox.Name = "SendToTypeTextbox"
        Me.SendToTypeTextbox.Size = New System.Drawing.Size(330, 20)
        Me.SendToTypeTextbox.TabIndex = 3
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(12, 177)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Text = "CC:"
        '
        'SendToCCTextbox
        '
        Me.SendToCCTextbox.Location = New System.Drawing.Point(244, 174)
        Me.SendToCCTextbox.Name = "SendToCCTextbox"
        Me.SendToCCTextbox.Size = New System.Drawing.Size(330, 20)
        Me.SendToCCTextbox.TabIndex = 4
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(12, 203)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Text = "BCC:"
        '
        'SendToBCCTextbox
        '
        Me.SendToBCCTextbox.Location = New System.Drawing.Point(244, 200)
        Me.SendToBCCTextbox.Name = "SendToBCCTextbox"
        Me.SendToBCCTextbox.Size = New System.Drawing.Size(330, 20)
        Me.SendToBCCTextbox.TabIndex = 5
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(12, 229)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Text = "Subject:"
        '
        'SubjectTextbox
        '
        Me.SubjectTextbox.Location = New System.Drawing.Point(244, 226)
        Me.SubjectTextbox.Name = "SubjectTextbox"
        Me.SubjectTextbox.Size = New System.Drawing.Size(330, 20)
        Me.SubjectTextbox.TabIndex = 6
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(12, 255)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Text = "Priority:"
        '
        'PriorityComboBox
        '
        Me.PriorityComboBox.Location = New System.Drawing.Point(244, 252)
        Me.PriorityComboBox.Name = "PriorityComboBox"
        Me.PriorityComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PriorityComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.PriorityComboBox.Size = New System.Drawing.Size(330, 20)
        Me.PriorityComboBox.TabIndex = 7
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(12, 281)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Text = "Message source:"
        '
        'MessageSourceTypeComboBox
        '
        Me.MessageSourceTypeComboBox.Location = New System.Drawing.Point(244, 278)
        Me.MessageSourceTypeComboBox.Name = "MessageSourceTypeComboBox"
        Me.MessageSourceTypeComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.MessageSourceTypeComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.MessageSourceTypeComboBox.Size = New System.Drawing.Size(330, 20)
        Me.MessageSourceTypeComboBox.TabIndex = 8
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(12, 307)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Text = "File connection or variable:"
        '
        'MessageSourceComboBox
        '
        Me.MessageSourceComboBox.Location = New System.Drawing.Point(244, 304)
        Me.MessageSourceComboBox.Name = "MessageSourceComboBox"
        Me.MessageSourceComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.MessageSourceComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.MessageSourceComboBox.Size = New System.Drawing.Size(330, 20)
        Me.MessageSourceComboBox.TabIndex = 9
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(12, 333)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Text = "Message (html):"
        '
        'MessageTextbox
        '
        Me.MessageTextbox.Location = New System.Drawing.Point(244, 330)
        Me.MessageTextbox.Name = "MessageTextbox"
        Me.MessageTextbox.Size = New System.Drawing.Size(330, 60)
        Me.MessageTextbox.TabIndex = 10
        '
        'UsePlainTextCheckbox
        '
        Me.UsePlainTextCheckbox.Location = New System.Drawing.Point(244, 396)
        Me.UsePlainTextCheckbox.Name = "UsePlainTextCheckbox"
        Me.UsePlainTextCheckbox.Properties.Caption = "Send the plain text message"
        Me.UsePlainTextCheckbox.Size = New System.Drawing.Size(330, 20)
        Me.UsePlainTextCheckbox.TabIndex = 11
        '
        'LabelControl12
        '
        Me.LabelControl12.Location = New System.Drawing.Point(12, 425)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Text = "Plain text message:"
        '
        'PlainTextMessageTextbox
        '
        Me.PlainTextMessageTextbox.Location = New System.Drawing.Point(244, 422)
        Me.PlainTextMessageTextbox.Name = "PlainTextMessageTextbox"
        Me.PlainTextMessageTextbox.Size = New System.Drawing.Size(330, 60)
        Me.PlainTextMessageTextbox.TabIndex = 12
        '
        'LabelControl13
        '
        Me.LabelControl13.Location = New System.Drawing.Point(12, 491)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Text = "Attachments (separated by |):"
        '
        'AttachmentsTextbox
        '
        Me.AttachmentsTextbox.Location = New System.Drawing.Point(244, 488)
        Me.AttachmentsTextbox.Name = "AttachmentsTextbox"
        Me.AttachmentsTextbox.Size = New System.Drawing.Size(330, 20)
        Me.AttachmentsTextbox.TabIndex = 13
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(12, 517)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Text = "Log file path:"
        '
        'LogFilePathTextbox
        '
        Me.LogFilePathTextbox.Location = New System.Drawing.Point(244, 514)
        Me.LogFilePathTextbox.Name = "LogFilePathTextbox"
        Me.LogFilePathTextbox.Size = New System.Drawing.Size(330, 20)
        Me.LogFilePathTextbox.TabIndex = 14
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(499, 546)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 15
        Me.CancelButton.Text = "&Cancel"
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.Location = New System.Drawing.Point(418, 546)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 16
        Me.OKButton.Text = "&Ok"
        '
        'ExpressionsButton
        '
        Me.ExpressionsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExpressionsButton.Location = New System.Drawing.Point(12, 546)
        Me.ExpressionsButton.Name = "ExpressionsButton"
        Me.ExpressionsButton.Size = New System.Drawing.Size(75, 23)
        Me.ExpressionsButton.TabIndex = 17
        Me.ExpressionsButton.Text = "&Expressions"
        '
        'AdvancedEmailForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(586, 650)
        Me.Controls.Add(Me.EmailConnectionManagerComboBox)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.SendFromTextbox)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.SendToTextbox)
        Me.Controls.Add(Me.LabelControl3)
        Me.Controls.Add(Me.SendToTypeTextbox)
        Me.Controls.Add(Me.LabelControl4)
        Me.Controls.Add(Me.SendToCCTextbox)
        Me.Controls.Add(Me.LabelControl5)
        Me.Controls.Add(Me.SendToBCCTextbox)
        Me.Controls.Add(Me.LabelControl6)
        Me.Controls.Add(Me.SubjectTextbox)
        Me.Controls.Add(Me.LabelControl7)
        Me.Controls.Add(Me.PriorityComboBox)
        Me.Controls.Add(Me.LabelControl8)
        Me.Controls.Add(Me.MessageSourceTypeComboBox)
        Me.Controls.Add(Me.LabelControl9)
        Me.Controls.Add(Me.MessageSourceComboBox)
        Me.Controls.Add(Me.LabelControl10)
        Me.Controls.Add(Me.MessageTextbox)
        Me.Controls.Add(Me.LabelControl11)
        Me.Controls.Add(Me.UsePlainTextCheckbox)
        Me.Controls.Add(Me.PlainTextMessageTextbox)
        Me.Controls.Add(Me.LabelControl12)
        Me.Controls.Add(Me.AttachmentsTextbox)
        Me.Controls.Add(Me.LabelControl13)
        Me.Controls.Add(Me.LogFilePathTextbox)
        Me.Controls.Add(Me.LabelControl14)
        Me.Controls.Add(Me.ExpressionsButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "AdvancedEmailForm"
        Me.Text = "TF - Advanced Email and SMS Task"
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmailConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SendFromTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SendToTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SendToTypeTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SendToCCTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SendToBCCTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SubjectTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriorityComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MessageSourceTypeComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MessageSourceComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MessageTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UsePlainTextCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PlainTextMessageTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AttachmentsTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogFilePathTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EmailConnectionManagerComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SendFromTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SendToTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SendToTypeTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SendToCCTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SendToBCCTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SubjectTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PriorityComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MessageSourceTypeComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MessageSourceComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MessageTextbox As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UsePlainTextCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PlainTextMessageTextbox As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AttachmentsTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LogFilePathTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OKButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ExpressionsButton As DevExpress.XtraEditors.SimpleButton

End Class
End Namespace
