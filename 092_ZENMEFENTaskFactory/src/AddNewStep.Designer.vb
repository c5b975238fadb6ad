<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddNewStep
    Inherits DevExpress.XtraEditors.XtraForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddNewStep))
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl
        Me.SplitContainerControl2 = New DevExpress.XtraEditors.SplitContainerControl
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl
        Me.StepNameTextbox = New DevExpress.XtraEditors.TextEdit
        Me.ErrorOutputVariableComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.StandardOutputVariableCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.StepCommandTextbox = New DevExpress.XtraEditors.MemoEdit
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl
        Me.WindowStyleLookupEdit = New DevExpress.XtraEditors.LookUpEdit
        Me.TimeoutTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl
        Me.ExitCodeTextbox = New DevExpress.XtraEditors.TextEdit
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.StepDescriptionTextbox = New DevExpress.XtraEditors.MemoEdit
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton
        Me.treeViewVariablesFunctions = New System.Windows.Forms.TreeView
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.SplitContainerControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.StepNameTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorOutputVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StandardOutputVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StepCommandTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WindowStyleLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TimeoutTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExitCodeTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.StepDescriptionTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.SplitContainerControl2)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(502, 442)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "New Step Details"
        '
        'SplitContainerControl2
        '
        Me.SplitContainerControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl2.Horizontal = False
        Me.SplitContainerControl2.Location = New System.Drawing.Point(2, 22)
        Me.SplitContainerControl2.Name = "SplitContainerControl2"
        '
        'SplitContainerControl2.Panel1
        '
        Me.SplitContainerControl2.Panel1.Controls.Add(Me.Panel1)
        Me.SplitContainerControl2.Panel1.Text = "Panel1"
        '
        'SplitContainerControl2.Panel2
        '
        Me.SplitContainerControl2.Panel2.Controls.Add(Me.Panel2)
        Me.SplitContainerControl2.Panel2.Text = "Panel2"
        Me.SplitContainerControl2.Size = New System.Drawing.Size(498, 418)
        Me.SplitContainerControl2.SplitterPosition = 260
        Me.SplitContainerControl2.TabIndex = 30
        Me.SplitContainerControl2.Text = "SplitContainerControl2"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LabelControl1)
        Me.Panel1.Controls.Add(Me.LabelControl8)
        Me.Panel1.Controls.Add(Me.StepNameTextbox)
        Me.Panel1.Controls.Add(Me.ErrorOutputVariableComboBox)
        Me.Panel1.Controls.Add(Me.LabelControl2)
        Me.Panel1.Controls.Add(Me.StandardOutputVariableCombobox)
        Me.Panel1.Controls.Add(Me.StepCommandTextbox)
        Me.Panel1.Controls.Add(Me.LabelControl7)
        Me.Panel1.Controls.Add(Me.LabelControl4)
        Me.Panel1.Controls.Add(Me.WindowStyleLookupEdit)
        Me.Panel1.Controls.Add(Me.TimeoutTextbox)
        Me.Panel1.Controls.Add(Me.LabelControl6)
        Me.Panel1.Controls.Add(Me.LabelControl5)
        Me.Panel1.Controls.Add(Me.ExitCodeTextbox)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(498, 260)
        Me.Panel1.TabIndex = 28
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(4, 6)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(56, 13)
        Me.LabelControl1.TabIndex = 4
        Me.LabelControl1.Text = "Step Name:"
        '
        'LabelControl8
        '
        Me.LabelControl8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl8.Location = New System.Drawing.Point(4, 236)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(106, 13)
        Me.LabelControl8.TabIndex = 27
        Me.LabelControl8.Text = "Error Output Variable:"
        '
        'StepNameTextbox
        '
        Me.StepNameTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StepNameTextbox.Location = New System.Drawing.Point(136, 3)
        Me.StepNameTextbox.Name = "StepNameTextbox"
        Me.StepNameTextbox.Size = New System.Drawing.Size(359, 20)
        Me.StepNameTextbox.TabIndex = 5
        '
        'ErrorOutputVariableComboBox
        '
        Me.ErrorOutputVariableComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ErrorOutputVariableComboBox.Location = New System.Drawing.Point(135, 233)
        Me.ErrorOutputVariableComboBox.Name = "ErrorOutputVariableComboBox"
        Me.ErrorOutputVariableComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ErrorOutputVariableComboBox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.ErrorOutputVariableComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ErrorOutputVariableComboBox.Size = New System.Drawing.Size(359, 20)
        Me.ErrorOutputVariableComboBox.TabIndex = 26
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(4, 32)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(76, 13)
        Me.LabelControl2.TabIndex = 6
        Me.LabelControl2.Text = "Step Command:"
        '
        'StandardOutputVariableCombobox
        '
        Me.StandardOutputVariableCombobox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StandardOutputVariableCombobox.Location = New System.Drawing.Point(135, 208)
        Me.StandardOutputVariableCombobox.Name = "StandardOutputVariableCombobox"
        Me.StandardOutputVariableCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.StandardOutputVariableCombobox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.StandardOutputVariableCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.StandardOutputVariableCombobox.Size = New System.Drawing.Size(359, 20)
        Me.StandardOutputVariableCombobox.TabIndex = 25
        '
        'StepCommandTextbox
        '
        Me.StepCommandTextbox.AllowDrop = True
        Me.StepCommandTextbox.AllowHtmlTextInToolTip = DevExpress.Utils.DefaultBoolean.[False]
        Me.StepCommandTextbox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StepCommandTextbox.Location = New System.Drawing.Point(136, 29)
        Me.StepCommandTextbox.Name = "StepCommandTextbox"
        Me.StepCommandTextbox.Size = New System.Drawing.Size(359, 123)
        Me.StepCommandTextbox.TabIndex = 7
        '
        'LabelControl7
        '
        Me.LabelControl7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl7.Location = New System.Drawing.Point(3, 213)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(126, 13)
        Me.LabelControl7.TabIndex = 14
        Me.LabelControl7.Text = "Standard Output Variable:"
        '
        'LabelControl4
        '
        Me.LabelControl4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl4.Location = New System.Drawing.Point(4, 161)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(93, 13)
        Me.LabelControl4.TabIndex = 8
        Me.LabelControl4.Text = "Timeout (Seconds):"
        '
        'WindowStyleLookupEdit
        '
        Me.WindowStyleLookupEdit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WindowStyleLookupEdit.Location = New System.Drawing.Point(135, 184)
        Me.WindowStyleLookupEdit.Name = "WindowStyleLookupEdit"
        Me.WindowStyleLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.WindowStyleLookupEdit.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.WindowStyleLookupEdit.Properties.NullText = ""
        Me.WindowStyleLookupEdit.Size = New System.Drawing.Size(359, 20)
        Me.WindowStyleLookupEdit.TabIndex = 13
        '
        'TimeoutTextbox
        '
        Me.TimeoutTextbox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TimeoutTextbox.EditValue = "0"
        Me.TimeoutTextbox.Location = New System.Drawing.Point(136, 158)
        Me.TimeoutTextbox.Name = "TimeoutTextbox"
        Me.TimeoutTextbox.Properties.Mask.EditMask = "n0"
        Me.TimeoutTextbox.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.TimeoutTextbox.Size = New System.Drawing.Size(108, 20)
        Me.TimeoutTextbox.TabIndex = 9
        Me.TimeoutTextbox.ToolTip = "Set to 0 for no timeout"
        '
        'LabelControl6
        '
        Me.LabelControl6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl6.Location = New System.Drawing.Point(4, 187)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(69, 13)
        Me.LabelControl6.TabIndex = 12
        Me.LabelControl6.Text = "Window Style:"
        '
        'LabelControl5
        '
        Me.LabelControl5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl5.Location = New System.Drawing.Point(306, 161)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(91, 13)
        Me.LabelControl5.TabIndex = 10
        Me.LabelControl5.Text = "Success Exit Code:"
        '
        'ExitCodeTextbox
        '
        Me.ExitCodeTextbox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExitCodeTextbox.EditValue = "0"
        Me.ExitCodeTextbox.Location = New System.Drawing.Point(403, 158)
        Me.ExitCodeTextbox.Name = "ExitCodeTextbox"
        Me.ExitCodeTextbox.Properties.Mask.EditMask = "n0"
        Me.ExitCodeTextbox.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.ExitCodeTextbox.Size = New System.Drawing.Size(92, 20)
        Me.ExitCodeTextbox.TabIndex = 11
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.StepDescriptionTextbox)
        Me.Panel2.Controls.Add(Me.LabelControl3)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(498, 152)
        Me.Panel2.TabIndex = 10
        '
        'StepDescriptionTextbox
        '
        Me.StepDescriptionTextbox.AllowDrop = True
        Me.StepDescriptionTextbox.AllowHtmlTextInToolTip = DevExpress.Utils.DefaultBoolean.[False]
        Me.StepDescriptionTextbox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StepDescriptionTextbox.Location = New System.Drawing.Point(135, 3)
        Me.StepDescriptionTextbox.Name = "StepDescriptionTextbox"
        Me.StepDescriptionTextbox.Size = New System.Drawing.Size(359, 146)
        Me.StepDescriptionTextbox.TabIndex = 9
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(4, 3)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(82, 13)
        Me.LabelControl3.TabIndex = 8
        Me.LabelControl3.Text = "Step Description:"
        '
        'SimpleButton1
        '
        Me.SimpleButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.SimpleButton1.Location = New System.Drawing.Point(723, 460)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(75, 23)
        Me.SimpleButton1.TabIndex = 26
        Me.SimpleButton1.Text = "&Cancel"
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveButton.Location = New System.Drawing.Point(642, 460)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 25
        Me.SaveButton.Text = "&OK"
        '
        'treeViewVariablesFunctions
        '
        Me.treeViewVariablesFunctions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeViewVariablesFunctions.Location = New System.Drawing.Point(2, 22)
        Me.treeViewVariablesFunctions.Name = "treeViewVariablesFunctions"
        Me.treeViewVariablesFunctions.Size = New System.Drawing.Size(274, 418)
        Me.treeViewVariablesFunctions.TabIndex = 27
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.treeViewVariablesFunctions)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl2.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(278, 442)
        Me.GroupControl2.TabIndex = 28
        Me.GroupControl2.Text = "Variables (Drag to Step Command)"
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainerControl1.Location = New System.Drawing.Point(12, 12)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        '
        'SplitContainerControl1.Panel1
        '
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.GroupControl1)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        '
        'SplitContainerControl1.Panel2
        '
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.GroupControl2)
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(786, 442)
        Me.SplitContainerControl1.SplitterPosition = 502
        Me.SplitContainerControl1.TabIndex = 29
        Me.SplitContainerControl1.Text = "SplitContainerControl1"
        '
        'AddNewStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(811, 495)
        Me.Controls.Add(Me.SplitContainerControl1)
        Me.Controls.Add(Me.SimpleButton1)
        Me.Controls.Add(Me.SaveButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "AddNewStep"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add New Process Step"
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.SplitContainerControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.StepNameTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorOutputVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StandardOutputVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StepCommandTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WindowStyleLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TimeoutTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExitCodeTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.StepDescriptionTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StepCommandTextbox As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StepNameTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents treeViewVariablesFunctions As System.Windows.Forms.TreeView
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents StepDescriptionTextbox As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SplitContainerControl2 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents ExitCodeTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TimeoutTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WindowStyleLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ErrorOutputVariableComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents StandardOutputVariableCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
End Class
