Imports DevExpress.XtraEditors

Namespace AdvancedEmailTask.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedEmailForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MailConnectionComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.SendToTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.SendFromTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.SendToCCTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.SendToBCCTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.SubjectTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.PriorityComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.MessageSourceTypeComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.MessageSourceTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.MessageTextbox = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.UsePlainTextCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.PlainTextMessageTextbox = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.AttachmentsTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.LogFilePathTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.cmdCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        Me.LabelControl1.Location = New System.Drawing.Point(12, 73)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Text = "Mail connection:"
        Me.Controls.Add(Me.LabelControl1)
        Me.MailConnectionComboBox.Location = New System.Drawing.Point(180, 70)
        Me.MailConnectionComboBox.Name = "MailConnectionComboBox"
        Me.MailConnectionComboBox.Size = New System.Drawing.Size(300, 20)
        Me.MailConnectionComboBox.TabIndex = 0
        Me.Controls.Add(Me.MailConnectionComboBox)
        Me.LabelControl2.Location = New System.Drawing.Point(12, 99)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Text = "Send to:"
        Me.Controls.Add(Me.LabelControl2)
        Me.SendToTextbox.Location = New System.Drawing.Point(180, 96)
        Me.SendToTextbox.Name = "SendToTextbox"
        Me.SendToTextbox.Size = New System.Drawing.Size(300, 20)
        Me.SendToTextbox.TabIndex = 1
        Me.Controls.Add(Me.SendToTextbox)
        Me.LabelControl3.Location = New System.Drawing.Point(12, 125)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Text = "Send from:"
        Me.Controls.Add(Me.LabelControl3)
        Me.SendFromTextbox.Location = New System.Drawing.Point(180, 122)
        Me.SendFromTextbox.Name = "SendFromTextbox"
        Me.SendFromTextbox.Size = New System.Drawing.Size(300, 20)
        Me.SendFromTextbox.TabIndex = 2
        Me.Controls.Add(Me.SendFromTextbox)
        Me.LabelControl4.Location = New System.Drawing.Point(12, 151)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Text = "CC:"
        Me.Controls.Add(Me.LabelControl4)
        Me.SendToCCTextbox.Location = New System.Drawing.Point(180, 148)
        Me.SendToCCTextbox.Name = "SendToCCTextbox"
        Me.SendToCCTextbox.Size = New System.Drawing.Size(300, 20)
        Me.SendToCCTextbox.TabIndex = 3
        Me.Controls.Add(Me.SendToCCTextbox)
        Me.LabelControl5.Location = New System.Drawing.Point(12, 177)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Text = "BCC:"
        Me.Controls.Add(Me.LabelControl5)
        Me.SendToBCCTextbox.Location = New System.Drawing.Point(180, 174)
        Me.SendToBCCTextbox.Name = "SendToBCCTextbox"
        Me.SendToBCCTextbox.Size = New System.Drawing.Size(300, 20)
        Me.SendToBCCTextbox.TabIndex = 4
        Me.Controls.Add(Me.SendToBCCTextbox)
        Me.LabelControl6.Location = New System.Drawing.Point(12, 203)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Text = "Subject:"
        Me.Controls.Add(Me.LabelControl6)
        Me.SubjectTextbox.Location = New System.Drawing.Point(180, 200)
        Me.SubjectTextbox.Name = "SubjectTextbox"
        Me.SubjectTextbox.Size = New System.Drawing.Size(300, 20)
        Me.SubjectTextbox.TabIndex = 5
        Me.Controls.Add(Me.SubjectTextbox)
        Me.LabelControl7.Location = New System.Drawing.Point(12, 229)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Text = "Priority:"
        Me.Controls.Add(Me.LabelControl7)
        Me.PriorityComboBox.Location = New System.Drawing.Point(180, 226)
        Me.PriorityComboBox.Name = "PriorityComboBox"
        Me.PriorityComboBox.Size = New System.Drawing.Size(300, 20)
        Me.PriorityComboBox.TabIndex = 6
        Me.Controls.Add(Me.PriorityComboBox)
        Me.LabelControl8.Location = New System.Drawing.Point(12, 255)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Text = "Message source:"
        Me.Controls.Add(Me.LabelControl8)
        Me.MessageSourceTypeComboBox.Location = New System.Drawing.Point(180, 252)
        Me.MessageSourceTypeComboBox.Name = "MessageSourceTypeComboBox"
        Me.MessageSourceTypeComboBox.Size = New System.Drawing.Size(300, 20)
        Me.MessageSourceTypeComboBox.TabIndex = 7
        Me.Controls.Add(Me.MessageSourceTypeComboBox)
        Me.LabelControl9.Location = New System.Drawing.Point(12, 281)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Text = "File connection or variable:"
        Me.Controls.Add(Me.LabelControl9)
        Me.MessageSourceTextbox.Location = New System.Drawing.Point(180, 278)
        Me.MessageSourceTextbox.Name = "MessageSourceTextbox"
        Me.MessageSourceTextbox.Size = New System.Drawing.Size(300, 20)
        Me.MessageSourceTextbox.TabIndex = 8
        Me.Controls.Add(Me.MessageSourceTextbox)
        Me.LabelControl10.Location = New System.Drawing.Point(12, 307)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Text = "Message (html):"
        Me.Controls.Add(Me.LabelControl10)
        Me.MessageTextbox.Location = New System.Drawing.Point(180, 304)
        Me.MessageTextbox.Name = "MessageTextbox"
        Me.MessageTextbox.Size = New System.Drawing.Size(300, 60)
        Me.MessageTextbox.TabIndex = 9
        Me.Controls.Add(Me.MessageTextbox)
        Me.UsePlainTextCheckbox.Location = New System.Drawing.Point(180, 370)
        Me.UsePlainTextCheckbox.Name = "UsePlainTextCheckbox"
        Me.UsePlainTextCheckbox.Size = New System.Drawing.Size(300, 20)
        Me.UsePlainTextCheckbox.Properties.Caption = "Send the plain text message"
        Me.UsePlainTextCheckbox.TabIndex = 10
        Me.Controls.Add(Me.UsePlainTextCheckbox)
        Me.LabelControl12.Location = New System.Drawing.Point(12, 399)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Text = "Plain text message:"
        Me.Controls.Add(Me.LabelControl12)
        Me.PlainTextMessageTextbox.Location = New System.Drawing.Point(180, 396)
        Me.PlainTextMessageTextbox.Name = "PlainTextMessageTextbox"
        Me.PlainTextMessageTextbox.Size = New System.Drawing.Size(300, 60)
        Me.PlainTextMessageTextbox.TabIndex = 11
        Me.Controls.Add(Me.PlainTextMessageTextbox)
        Me.LabelControl13.Location = New System.Drawing.Point(12, 465)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Text = "Attachments (separated by |):"
        Me.Controls.Add(Me.LabelControl13)
        Me.AttachmentsTextbox.Location = New System.Drawing.Point(180, 462)
        Me.AttachmentsTextbox.Name = "AttachmentsTextbox"
        Me.AttachmentsTextbox.Size = New System.Drawing.Size(300, 20)
        Me.AttachmentsTextbox.TabIndex = 12
        Me.Controls.Add(Me.AttachmentsTextbox)
        Me.LabelControl14.Location = New System.Drawing.Point(12, 491)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Text = "Log file path:"
        Me.Controls.Add(Me.LabelControl14)
        Me.LogFilePathTextbox.Location = New System.Drawing.Point(180, 488)
        Me.LogFilePathTextbox.Name = "LogFilePathTextbox"
        Me.LogFilePathTextbox.Size = New System.Drawing.Size(300, 20)
        Me.LogFilePathTextbox.TabIndex = 13
        Me.Controls.Add(Me.LogFilePathTextbox)
        Me.SaveButton.Location = New System.Drawing.Point(413, 520)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.Text = "&OK"
        Me.Controls.Add(Me.SaveButton)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(494, 520)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.Text = "&Cancel"
        Me.Controls.Add(Me.cmdCancel)
        Me.ClientSize = New System.Drawing.Size(586, 624)
        Me.Name = "AdvancedEmailForm"
        Me.Text = "TF - Advanced Email and SMS Task"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents MailConnectionComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SendToTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SendFromTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SendToCCTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SendToBCCTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SubjectTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PriorityComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MessageSourceTypeComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MessageSourceTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MessageTextbox As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UsePlainTextCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PlainTextMessageTextbox As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AttachmentsTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LogFilePathTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdCancel As DevExpress.XtraEditors.SimpleButton
End Class
End Namespace
