Namespace DataCleansingTransform.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataCleansingForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataCleansingForm))
        Me.Cancel_Button = New DevExpress.XtraEditors.SimpleButton()
        Me.Save_Button = New DevExpress.XtraEditors.SimpleButton()
        Me.DataCleansingActionGrid1 = New ZENMEFEN.TaskFactory.DataCleansingTransform.UI.DataCleansingActionGrid()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbErrorHandling = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbErrorHandling.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(784, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        Me.TaskNameLabel.Size = New System.Drawing.Size(0, 13)
        Me.TaskNameLabel.Text = ""
        '
        'TaskDescriptionLabel
        '
        Me.TaskDescriptionLabel.Size = New System.Drawing.Size(0, 13)
        Me.TaskDescriptionLabel.Text = ""
        '
        'SpaceLabel
        '
        Me.SpaceLabel.Size = New System.Drawing.Size(0, 13)
        Me.SpaceLabel.Text = ""
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 493)
        Me.HelpPanel.Size = New System.Drawing.Size(784, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(1912, 5)
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(706, 5)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 32
        Me.Cancel_Button.Text = "&Cancel"
        '
        'Save_Button
        '
        Me.Save_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Save_Button.Location = New System.Drawing.Point(625, 5)
        Me.Save_Button.Name = "Save_Button"
        Me.Save_Button.Size = New System.Drawing.Size(75, 23)
        Me.Save_Button.TabIndex = 31
        Me.Save_Button.Text = "&OK"
        '
        'DataCleansingActionGrid1
        '
        Me.DataCleansingActionGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataCleansingActionGrid1.Location = New System.Drawing.Point(0, 0)
        Me.DataCleansingActionGrid1.Name = "DataCleansingActionGrid1"
        Me.DataCleansingActionGrid1.Size = New System.Drawing.Size(784, 401)
        Me.DataCleansingActionGrid1.TabIndex = 33
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(108, 13)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "How to handle errors"
        '
        'cmbErrorHandling
        '
        Me.cmbErrorHandling.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmbErrorHandling.Location = New System.Drawing.Point(118, 6)
        Me.cmbErrorHandling.Name = "cmbErrorHandling"
        Me.cmbErrorHandling.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbErrorHandling.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.cmbErrorHandling.Properties.Items.AddRange(New Object() {"Default", "Fail component", "Redirect row to error output", "Ignore failure"})
        Me.cmbErrorHandling.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.cmbErrorHandling.Size = New System.Drawing.Size(215, 20)
        Me.cmbErrorHandling.TabIndex = 35
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.Cancel_Button)
        Me.BottomPanel.Controls.Add(Me.Save_Button)
        Me.BottomPanel.Controls.Add(Me.cmbErrorHandling)
        Me.BottomPanel.Controls.Add(Me.Label1)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 460)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(784, 33)
        Me.BottomPanel.TabIndex = 37
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.DataCleansingActionGrid1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 59)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(784, 401)
        Me.Panel1.TabIndex = 38
        '
        'DataCleansingForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(784, 567)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.BottomPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "DataCleansingForm"
        Me.Text = "TF - Data Cleansing Transform"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.BottomPanel, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbErrorHandling.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomPanel.ResumeLayout(False)
        Me.BottomPanel.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Cancel_Button As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Save_Button As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DataCleansingActionGrid1 As ZENMEFEN.TaskFactory.DataCleansingTransform.UI.DataCleansingActionGrid
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbErrorHandling As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
End Namespace
