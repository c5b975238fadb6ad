Namespace TimerTask.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TimerTaskForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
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
        Me.ExpressionsButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CancelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.OKButton = New DevExpress.XtraEditors.SimpleButton()
        Me.TaskSettingsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.TimerFromComboBox = New DevExpress.XtraEditors.LookUpEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.DateTimeVariableComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SecondsUD = New System.Windows.Forms.NumericUpDown()
        Me.MinutesUD = New System.Windows.Forms.NumericUpDown()
        Me.VariableRB = New System.Windows.Forms.RadioButton()
        Me.ExactDateRB = New System.Windows.Forms.RadioButton()
        Me.PauseForRB = New System.Windows.Forms.RadioButton()
        Me.DaysUD = New System.Windows.Forms.NumericUpDown()
        Me.HoursUD = New System.Windows.Forms.NumericUpDown()
        Me.ExactDateEdit = New DevExpress.XtraEditors.DateEdit()
        Me.ExactTimeEdit = New DevExpress.XtraEditors.TimeEdit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TaskSettingsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TaskSettingsGroup.SuspendLayout()
        CType(Me.TimerFromComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DateTimeVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SecondsUD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MinutesUD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DaysUD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HoursUD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExactDateEdit.Properties.VistaTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExactDateEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExactTimeEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(497, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 301)
        Me.HelpPanel.Size = New System.Drawing.Size(497, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(262, 4)
        '
        'ExpressionsButton
        '
        Me.ExpressionsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExpressionsButton.Location = New System.Drawing.Point(12, 267)
        Me.ExpressionsButton.Name = "ExpressionsButton"
        Me.ExpressionsButton.Size = New System.Drawing.Size(75, 23)
        Me.ExpressionsButton.TabIndex = 34
        Me.ExpressionsButton.Text = "&Expressions"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(410, 267)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 32
        Me.CancelButton.Text = "&Cancel"
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.Location = New System.Drawing.Point(325, 267)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 33
        Me.OKButton.Text = "&Ok"
        '
        'TaskSettingsGroup
        '
        Me.TaskSettingsGroup.Controls.Add(Me.TimerFromComboBox)
        Me.TaskSettingsGroup.Controls.Add(Me.LabelControl5)
        Me.TaskSettingsGroup.Controls.Add(Me.LabelControl4)
        Me.TaskSettingsGroup.Controls.Add(Me.LabelControl3)
        Me.TaskSettingsGroup.Controls.Add(Me.LabelControl2)
        Me.TaskSettingsGroup.Controls.Add(Me.LabelControl1)
        Me.TaskSettingsGroup.Controls.Add(Me.DateTimeVariableComboBox)
        Me.TaskSettingsGroup.Controls.Add(Me.SecondsUD)
        Me.TaskSettingsGroup.Controls.Add(Me.MinutesUD)
        Me.TaskSettingsGroup.Controls.Add(Me.VariableRB)
        Me.TaskSettingsGroup.Controls.Add(Me.ExactDateRB)
        Me.TaskSettingsGroup.Controls.Add(Me.PauseForRB)
        Me.TaskSettingsGroup.Controls.Add(Me.DaysUD)
        Me.TaskSettingsGroup.Controls.Add(Me.HoursUD)
        Me.TaskSettingsGroup.Controls.Add(Me.ExactDateEdit)
        Me.TaskSettingsGroup.Controls.Add(Me.ExactTimeEdit)
        Me.TaskSettingsGroup.Location = New System.Drawing.Point(12, 65)
        Me.TaskSettingsGroup.Name = "TaskSettingsGroup"
        Me.TaskSettingsGroup.Size = New System.Drawing.Size(475, 180)
        Me.TaskSettingsGroup.TabIndex = 35
        Me.TaskSettingsGroup.Text = "Task Settings"
        '
        'TimerFromComboBox
        '
        Me.TimerFromComboBox.Location = New System.Drawing.Point(169, 76)
        Me.TimerFromComboBox.Name = "TimerFromComboBox"
        Me.TimerFromComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TimerFromComboBox.Properties.NullText = ""
        Me.TimerFromComboBox.Size = New System.Drawing.Size(86, 20)
        Me.TimerFromComboBox.TabIndex = 39
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(169, 29)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(24, 13)
        Me.LabelControl5.TabIndex = 38
        Me.LabelControl5.Text = "Days"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(215, 29)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(28, 13)
        Me.LabelControl4.TabIndex = 38
        Me.LabelControl4.Text = "Hours"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(261, 29)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl3.TabIndex = 37
        Me.LabelControl3.Text = "Minutes"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(308, 29)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(40, 13)
        Me.LabelControl2.TabIndex = 36
        Me.LabelControl2.Text = "Seconds"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(27, 79)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(124, 13)
        Me.LabelControl1.TabIndex = 35
        Me.LabelControl1.Text = "after the start time of the"
        '
        'DateTimeVariableComboBox
        '
        Me.DateTimeVariableComboBox.Location = New System.Drawing.Point(307, 147)
        Me.DateTimeVariableComboBox.Name = "DateTimeVariableComboBox"
        Me.DateTimeVariableComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DateTimeVariableComboBox.Size = New System.Drawing.Size(159, 20)
        Me.DateTimeVariableComboBox.TabIndex = 34
        '
        'SecondsUD
        '
        Me.SecondsUD.Location = New System.Drawing.Point(307, 48)
        Me.SecondsUD.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me.SecondsUD.Name = "SecondsUD"
        Me.SecondsUD.Size = New System.Drawing.Size(40, 21)
        Me.SecondsUD.TabIndex = 32
        '
        'MinutesUD
        '
        Me.MinutesUD.Location = New System.Drawing.Point(261, 48)
        Me.MinutesUD.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me.MinutesUD.Name = "MinutesUD"
        Me.MinutesUD.Size = New System.Drawing.Size(40, 21)
        Me.MinutesUD.TabIndex = 31
        '
        'VariableRB
        '
        Me.VariableRB.AutoSize = True
        Me.VariableRB.Location = New System.Drawing.Point(8, 148)
        Me.VariableRB.Name = "VariableRB"
        Me.VariableRB.Size = New System.Drawing.Size(270, 17)
        Me.VariableRB.TabIndex = 28
        Me.VariableRB.TabStop = True
        Me.VariableRB.Text = "Use a variable for the date and time to pause until:"
        Me.VariableRB.UseVisualStyleBackColor = True
        '
        'ExactDateRB
        '
        Me.ExactDateRB.AutoSize = True
        Me.ExactDateRB.Location = New System.Drawing.Point(8, 107)
        Me.ExactDateRB.Name = "ExactDateRB"
        Me.ExactDateRB.Size = New System.Drawing.Size(201, 17)
        Me.ExactDateRB.TabIndex = 27
        Me.ExactDateRB.TabStop = True
        Me.ExactDateRB.Text = "Enter a date and time to pause until:"
        Me.ExactDateRB.UseVisualStyleBackColor = True
        '
        'PauseForRB
        '
        Me.PauseForRB.AutoSize = True
        Me.PauseForRB.Location = New System.Drawing.Point(8, 50)
        Me.PauseForRB.Name = "PauseForRB"
        Me.PauseForRB.Size = New System.Drawing.Size(74, 17)
        Me.PauseForRB.TabIndex = 26
        Me.PauseForRB.TabStop = True
        Me.PauseForRB.Text = "Pause for "
        Me.PauseForRB.UseVisualStyleBackColor = True
        '
        'DaysUD
        '
        Me.DaysUD.Location = New System.Drawing.Point(169, 48)
        Me.DaysUD.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.DaysUD.Name = "DaysUD"
        Me.DaysUD.Size = New System.Drawing.Size(40, 21)
        Me.DaysUD.TabIndex = 25
        '
        'HoursUD
        '
        Me.HoursUD.Location = New System.Drawing.Point(215, 48)
        Me.HoursUD.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.HoursUD.Name = "HoursUD"
        Me.HoursUD.Size = New System.Drawing.Size(40, 21)
        Me.HoursUD.TabIndex = 25
        '
        'ExactDateEdit
        '
        Me.ExactDateEdit.EditValue = Nothing
        Me.ExactDateEdit.Location = New System.Drawing.Point(241, 107)
        Me.ExactDateEdit.Name = "ExactDateEdit"
        Me.ExactDateEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ExactDateEdit.Properties.VistaTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.ExactDateEdit.Size = New System.Drawing.Size(115, 20)
        Me.ExactDateEdit.TabIndex = 24
        '
        'ExactTimeEdit
        '
        Me.ExactTimeEdit.EditValue = New Date(2012, 3, 29, 0, 0, 0, 0)
        Me.ExactTimeEdit.Location = New System.Drawing.Point(362, 107)
        Me.ExactTimeEdit.Name = "ExactTimeEdit"
        Me.ExactTimeEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.ExactTimeEdit.Size = New System.Drawing.Size(102, 20)
        Me.ExactTimeEdit.TabIndex = 23
        '
        'TimerTaskForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(497, 375)
        Me.Controls.Add(Me.ExpressionsButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.TaskSettingsGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(410, 306)
        Me.Name = "TimerTaskForm"
        Me.Text = "TF - Timer Task"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.TaskSettingsGroup, 0)
        Me.Controls.SetChildIndex(Me.OKButton, 0)
        Me.Controls.SetChildIndex(Me.CancelButton, 0)
        Me.Controls.SetChildIndex(Me.ExpressionsButton, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TaskSettingsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TaskSettingsGroup.ResumeLayout(False)
        Me.TaskSettingsGroup.PerformLayout()
        CType(Me.TimerFromComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DateTimeVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SecondsUD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MinutesUD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DaysUD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HoursUD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExactDateEdit.Properties.VistaTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExactDateEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExactTimeEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ExpressionsButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OKButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TaskSettingsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DateTimeVariableComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SecondsUD As System.Windows.Forms.NumericUpDown
    Friend WithEvents MinutesUD As System.Windows.Forms.NumericUpDown
    Friend WithEvents VariableRB As System.Windows.Forms.RadioButton
    Friend WithEvents ExactDateRB As System.Windows.Forms.RadioButton
    Friend WithEvents PauseForRB As System.Windows.Forms.RadioButton
    Friend WithEvents HoursUD As System.Windows.Forms.NumericUpDown
    Friend WithEvents ExactDateEdit As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ExactTimeEdit As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents TimerFromComboBox As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DaysUD As System.Windows.Forms.NumericUpDown
End Class
End Namespace
