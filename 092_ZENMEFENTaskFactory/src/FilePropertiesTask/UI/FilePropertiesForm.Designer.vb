Namespace FilePropertiesTask.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FilePropertiesForm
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
    Friend WithEvents cboSourcePathVariable As System.Windows.Forms.ComboBox
    Friend WithEvents lblError As System.Windows.Forms.Label
    Friend WithEvents FilePropertiesGrid As System.Windows.Forms.PropertyGrid
    Friend WithEvents toolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkStopPackageExecution As System.Windows.Forms.CheckBox
    Friend WithEvents errorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents cboFileConnectionManager As System.Windows.Forms.ComboBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FilePropertiesForm))
        Me.cboSourcePathVariable = New System.Windows.Forms.ComboBox()
        Me.lblError = New System.Windows.Forms.Label()
        Me.FilePropertiesGrid = New System.Windows.Forms.PropertyGrid()
        Me.cboFileConnectionManager = New System.Windows.Forms.ComboBox()
        Me.chkStopPackageExecution = New System.Windows.Forms.CheckBox()
        Me.toolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.errorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.lblVariable = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.btnOKNew = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancelNew = New DevExpress.XtraEditors.SimpleButton()
        Me.btnAboutNew = New DevExpress.XtraEditors.SimpleButton()
        Me.ExpressionsButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.errorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(582, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.Location = New System.Drawing.Point(0, 466)
        Me.HelpPanel.Size = New System.Drawing.Size(582, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(522, 5)
        '
        'cboSourcePathVariable
        '
        Me.cboSourcePathVariable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboSourcePathVariable.DisplayMember = "True"
        Me.cboSourcePathVariable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSourcePathVariable.FormattingEnabled = True
        Me.cboSourcePathVariable.Items.AddRange(New Object() {"Variable", "Connection Manager"})
        Me.cboSourcePathVariable.Location = New System.Drawing.Point(190, 27)
        Me.cboSourcePathVariable.Name = "cboSourcePathVariable"
        Me.cboSourcePathVariable.Size = New System.Drawing.Size(365, 21)
        Me.cboSourcePathVariable.TabIndex = 1
        Me.cboSourcePathVariable.ValueMember = "True"
        '
        'lblError
        '
        Me.lblError.AutoSize = True
        Me.lblError.ForeColor = System.Drawing.Color.Red
        Me.lblError.Location = New System.Drawing.Point(213, 78)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(120, 13)
        Me.lblError.TabIndex = 7
        Me.lblError.Text = "* Must select a variable"
        Me.lblError.Visible = False
        '
        'FilePropertiesGrid
        '
        Me.FilePropertiesGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FilePropertiesGrid.Location = New System.Drawing.Point(11, 174)
        Me.FilePropertiesGrid.Name = "FilePropertiesGrid"
        Me.FilePropertiesGrid.Size = New System.Drawing.Size(558, 254)
        Me.FilePropertiesGrid.TabIndex = 1
        Me.FilePropertiesGrid.Tag = "Map the properties of the file on the left of the grid to package properties on t" & _
            "he right side of the grid."
        '
        'cboFileConnectionManager
        '
        Me.cboFileConnectionManager.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboFileConnectionManager.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFileConnectionManager.FormattingEnabled = True
        Me.cboFileConnectionManager.Items.AddRange(New Object() {"Not Selected", "New Variable"})
        Me.cboFileConnectionManager.Location = New System.Drawing.Point(190, 51)
        Me.cboFileConnectionManager.Name = "cboFileConnectionManager"
        Me.cboFileConnectionManager.Size = New System.Drawing.Size(365, 21)
        Me.cboFileConnectionManager.TabIndex = 3
        Me.cboFileConnectionManager.Visible = False
        '
        'chkStopPackageExecution
        '
        Me.chkStopPackageExecution.AutoSize = True
        Me.chkStopPackageExecution.Location = New System.Drawing.Point(190, 78)
        Me.chkStopPackageExecution.Name = "chkStopPackageExecution"
        Me.chkStopPackageExecution.Size = New System.Drawing.Size(15, 14)
        Me.chkStopPackageExecution.TabIndex = 5
        Me.chkStopPackageExecution.UseVisualStyleBackColor = True
        '
        'errorProvider1
        '
        Me.errorProvider1.ContainerControl = Me
        '
        'GroupControl1
        '
        Me.GroupControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Controls.Add(Me.lblVariable)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.chkStopPackageExecution)
        Me.GroupControl1.Controls.Add(Me.lblError)
        Me.GroupControl1.Controls.Add(Me.cboSourcePathVariable)
        Me.GroupControl1.Controls.Add(Me.cboFileConnectionManager)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 65)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(560, 106)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "Task Settings"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(8, 78)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(140, 13)
        Me.LabelControl3.TabIndex = 4
        Me.LabelControl3.Tag = "Do you want this package to stop processing if the file cannot be found?"
        Me.LabelControl3.Text = "Fail package if file not found?"
        '
        'lblVariable
        '
        Me.lblVariable.Location = New System.Drawing.Point(8, 54)
        Me.lblVariable.Name = "lblVariable"
        Me.lblVariable.Size = New System.Drawing.Size(133, 13)
        Me.lblVariable.TabIndex = 2
        Me.lblVariable.Text = "Select connection manager:"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(8, 30)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(81, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Tag = "Select whether the path to file is a connection manager or variable"
        Me.LabelControl1.Text = "Source path is a:"
        '
        'btnOKNew
        '
        Me.btnOKNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOKNew.Location = New System.Drawing.Point(411, 434)
        Me.btnOKNew.Name = "btnOKNew"
        Me.btnOKNew.Size = New System.Drawing.Size(75, 23)
        Me.btnOKNew.TabIndex = 3
        Me.btnOKNew.Text = "&OK"
        '
        'btnCancelNew
        '
        Me.btnCancelNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelNew.Location = New System.Drawing.Point(492, 434)
        Me.btnCancelNew.Name = "btnCancelNew"
        Me.btnCancelNew.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelNew.TabIndex = 4
        Me.btnCancelNew.Text = "&Cancel"
        '
        'btnAboutNew
        '
        Me.btnAboutNew.Location = New System.Drawing.Point(270, 460)
        Me.btnAboutNew.Name = "btnAboutNew"
        Me.btnAboutNew.Size = New System.Drawing.Size(75, 23)
        Me.btnAboutNew.TabIndex = 2
        Me.btnAboutNew.Text = "About"
        Me.btnAboutNew.Visible = False
        '
        'ExpressionsButton
        '
        Me.ExpressionsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExpressionsButton.Location = New System.Drawing.Point(11, 434)
        Me.ExpressionsButton.Name = "ExpressionsButton"
        Me.ExpressionsButton.Size = New System.Drawing.Size(75, 23)
        Me.ExpressionsButton.TabIndex = 2
        Me.ExpressionsButton.Text = "&Expressions"
        '
        'FilePropertiesForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(582, 540)
        Me.Controls.Add(Me.ExpressionsButton)
        Me.Controls.Add(Me.btnAboutNew)
        Me.Controls.Add(Me.btnCancelNew)
        Me.Controls.Add(Me.btnOKNew)
        Me.Controls.Add(Me.FilePropertiesGrid)
        Me.Controls.Add(Me.GroupControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.LookAndFeel.SkinName = "Black"
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.MinimumSize = New System.Drawing.Size(590, 520)
        Me.Name = "FilePropertiesForm"
        Me.Text = "TF - File Properties Task"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.GroupControl1, 0)
        Me.Controls.SetChildIndex(Me.FilePropertiesGrid, 0)
        Me.Controls.SetChildIndex(Me.btnOKNew, 0)
        Me.Controls.SetChildIndex(Me.btnCancelNew, 0)
        Me.Controls.SetChildIndex(Me.btnAboutNew, 0)
        Me.Controls.SetChildIndex(Me.ExpressionsButton, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.errorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btnOKNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancelNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnAboutNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblVariable As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ExpressionsButton As DevExpress.XtraEditors.SimpleButton

End Class
End Namespace
