<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseForm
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
		Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
		Me.IconPictureBox = New System.Windows.Forms.PictureBox()
		Me.TaskDescriptionLabel = New DevExpress.XtraEditors.LabelControl()
		Me.TaskNameLabel = New DevExpress.XtraEditors.LabelControl()
		Me.SpaceLabel = New DevExpress.XtraEditors.LabelControl()
		Me.HelpPanel = New ZENMEFEN.TaskFactory.FooterControl()
		CType(Me.PanelControl1, Global.System.ComponentModel.ISupportInitialize).BeginInit()
		Me.PanelControl1.SuspendLayout()
		CType(Me.IconPictureBox, Global.System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'PanelControl1
		'
		Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
		Me.PanelControl1.Appearance.Options.UseBackColor = True
		Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
		Me.PanelControl1.Controls.Add(Me.IconPictureBox)
		Me.PanelControl1.Controls.Add(Me.TaskDescriptionLabel)
		Me.PanelControl1.Controls.Add(Me.TaskNameLabel)
		Me.PanelControl1.Controls.Add(Me.SpaceLabel)
		Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Top
		Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
		Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
		Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
		Me.PanelControl1.Name = "PanelControl1"
		Me.PanelControl1.Size = New System.Drawing.Size(586, 59)
		Me.PanelControl1.TabIndex = 0
		'
		'IconPictureBox
		'
		Me.IconPictureBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.IconPictureBox.BackColor = System.Drawing.Color.White
		Me.IconPictureBox.Location = New System.Drawing.Point(532, 5)
		Me.IconPictureBox.Name = "IconPictureBox"
		Me.IconPictureBox.Size = New System.Drawing.Size(50, 50)
		Me.IconPictureBox.TabIndex = 21
		Me.IconPictureBox.TabStop = False
		'
		'TaskDescriptionLabel
		'
		Me.TaskDescriptionLabel.Location = New System.Drawing.Point(37, 31)
		Me.TaskDescriptionLabel.Name = "TaskDescriptionLabel"
		Me.TaskDescriptionLabel.Size = New System.Drawing.Size(209, 13)
		Me.TaskDescriptionLabel.TabIndex = 16
		Me.TaskDescriptionLabel.Text = "Set the TaskDescription Property in MyBase"
		'
		'TaskNameLabel
		'
		Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
		Me.TaskNameLabel.Appearance.Options.UseFont = True
		Me.TaskNameLabel.Location = New System.Drawing.Point(16, 12)
		Me.TaskNameLabel.Name = "TaskNameLabel"
		Me.TaskNameLabel.Size = New System.Drawing.Size(216, 13)
		Me.TaskNameLabel.TabIndex = 17
		Me.TaskNameLabel.Text = "Set the TaskName Property in MyBase"
		'
		'SpaceLabel
		'
		Me.SpaceLabel.Location = New System.Drawing.Point(577, 31)
		Me.SpaceLabel.Name = "SpaceLabel"
		Me.SpaceLabel.Size = New System.Drawing.Size(6, 13)
		Me.SpaceLabel.TabIndex = 18
		Me.SpaceLabel.Text = "  "
		'
		'HelpPanel
		'
		Me.HelpPanel.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.HelpPanel.EditionLinkUrl = "http://www.vendor.example/pages/?id=taskfactory&ver=1.3.1.0"
		Me.HelpPanel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.HelpPanel.HelpLinkURL = ""
		Me.HelpPanel.Location = New System.Drawing.Point(0, 464)
		Me.HelpPanel.Name = "HelpPanel"
		Me.HelpPanel.Size = New System.Drawing.Size(586, 74)
		Me.HelpPanel.TabIndex = 20
		Me.HelpPanel.UpgradeLinkUrl = "http://www.vendor.example/pages/?id=taskfactory-buy&ver=1.3.1.0"
		'
		'BaseForm
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(586, 538)
		Me.Controls.Add(Me.PanelControl1)
		Me.Controls.Add(Me.HelpPanel)
		Me.MinimumSize = New System.Drawing.Size(400, 300)
		Me.Name = "BaseForm"
		Me.Text = "BaseForm"
		CType(Me.PanelControl1, Global.System.ComponentModel.ISupportInitialize).EndInit()
		Me.PanelControl1.ResumeLayout(False)
		Me.PanelControl1.PerformLayout()
		CType(Me.IconPictureBox, Global.System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Public WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
	Public WithEvents TaskNameLabel As DevExpress.XtraEditors.LabelControl
	Public WithEvents TaskDescriptionLabel As DevExpress.XtraEditors.LabelControl
	Public WithEvents SpaceLabel As DevExpress.XtraEditors.LabelControl
	Public WithEvents HelpPanel As FooterControl
	Public WithEvents IconPictureBox As System.Windows.Forms.PictureBox

End Class
