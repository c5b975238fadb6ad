<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FunctionBrowser
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.SplitContainerControl3 = New DevExpress.XtraEditors.SplitContainerControl
        Me.TreeviewPanel = New System.Windows.Forms.Panel
        Me.tvFunctions = New System.Windows.Forms.TreeView
        Me.TopPanel = New System.Windows.Forms.Panel
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.FunctionNameTextbox = New DevExpress.XtraEditors.TextEdit
        Me.XtraScrollableControl1 = New DevExpress.XtraEditors.XtraScrollableControl
        Me.DocumentationPanel = New System.Windows.Forms.Panel
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.HelpButtonPanel = New System.Windows.Forms.Panel
        Me.cmdPopup = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        CType(Me.SplitContainerControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl3.SuspendLayout()
        Me.TreeviewPanel.SuspendLayout()
        Me.TopPanel.SuspendLayout()
        CType(Me.FunctionNameTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraScrollableControl1.SuspendLayout()
        Me.DocumentationPanel.SuspendLayout()
        Me.HelpButtonPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainerControl3
        '
        Me.SplitContainerControl3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl3.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel2
        Me.SplitContainerControl3.Horizontal = False
        Me.SplitContainerControl3.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerControl3.Name = "SplitContainerControl3"
        '
        'SplitContainerControl3.Panel1
        '
        Me.SplitContainerControl3.Panel1.Controls.Add(Me.TreeviewPanel)
        Me.SplitContainerControl3.Panel1.Controls.Add(Me.TopPanel)
        Me.SplitContainerControl3.Panel1.Text = "Panel1"
        '
        'SplitContainerControl3.Panel2
        '
        Me.SplitContainerControl3.Panel2.Controls.Add(Me.XtraScrollableControl1)
        Me.SplitContainerControl3.Panel2.Text = "Panel2"
        Me.SplitContainerControl3.Size = New System.Drawing.Size(465, 277)
        Me.SplitContainerControl3.SplitterPosition = 74
        Me.SplitContainerControl3.TabIndex = 2
        Me.SplitContainerControl3.Text = "SplitContainerControl3"
        '
        'TreeviewPanel
        '
        Me.TreeviewPanel.Controls.Add(Me.tvFunctions)
        Me.TreeviewPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeviewPanel.Location = New System.Drawing.Point(0, 27)
        Me.TreeviewPanel.Name = "TreeviewPanel"
        Me.TreeviewPanel.Size = New System.Drawing.Size(465, 170)
        Me.TreeviewPanel.TabIndex = 7
        '
        'tvFunctions
        '
        Me.tvFunctions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvFunctions.Location = New System.Drawing.Point(0, 0)
        Me.tvFunctions.Name = "tvFunctions"
        Me.tvFunctions.Size = New System.Drawing.Size(465, 170)
        Me.tvFunctions.TabIndex = 1
        '
        'TopPanel
        '
        Me.TopPanel.Controls.Add(Me.LabelControl1)
        Me.TopPanel.Controls.Add(Me.FunctionNameTextbox)
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopPanel.Name = "TopPanel"
        Me.TopPanel.Size = New System.Drawing.Size(465, 27)
        Me.TopPanel.TabIndex = 6
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(3, 7)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(68, 13)
        Me.LabelControl1.TabIndex = 2
        Me.LabelControl1.Text = "Find Function:"
        '
        'FunctionNameTextbox
        '
        Me.FunctionNameTextbox.Location = New System.Drawing.Point(77, 4)
        Me.FunctionNameTextbox.Name = "FunctionNameTextbox"
        Me.FunctionNameTextbox.Size = New System.Drawing.Size(385, 20)
        Me.FunctionNameTextbox.TabIndex = 3
        '
        'XtraScrollableControl1
        '
        Me.XtraScrollableControl1.Controls.Add(Me.DocumentationPanel)
        Me.XtraScrollableControl1.Controls.Add(Me.HelpButtonPanel)
        Me.XtraScrollableControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraScrollableControl1.Location = New System.Drawing.Point(0, 0)
        Me.XtraScrollableControl1.Name = "XtraScrollableControl1"
        Me.XtraScrollableControl1.Size = New System.Drawing.Size(465, 74)
        Me.XtraScrollableControl1.TabIndex = 3
        '
        'DocumentationPanel
        '
        Me.DocumentationPanel.Controls.Add(Me.RichTextBox1)
        Me.DocumentationPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentationPanel.Location = New System.Drawing.Point(0, 0)
        Me.DocumentationPanel.Name = "DocumentationPanel"
        Me.DocumentationPanel.Size = New System.Drawing.Size(465, 51)
        Me.DocumentationPanel.TabIndex = 6
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBox1.Location = New System.Drawing.Point(0, 0)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.RichTextBox1.Size = New System.Drawing.Size(465, 51)
        Me.RichTextBox1.TabIndex = 4
        Me.RichTextBox1.Text = ""
        '
        'HelpButtonPanel
        '
        Me.HelpButtonPanel.Controls.Add(Me.cmdPopup)
        Me.HelpButtonPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HelpButtonPanel.Location = New System.Drawing.Point(0, 51)
        Me.HelpButtonPanel.Name = "HelpButtonPanel"
        Me.HelpButtonPanel.Size = New System.Drawing.Size(465, 23)
        Me.HelpButtonPanel.TabIndex = 5
        '
        'cmdPopup
        '
        Me.cmdPopup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdPopup.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdPopup.Image = My.Resources.help_icon1
        Me.cmdPopup.Location = New System.Drawing.Point(0, 0)
        Me.cmdPopup.Name = "cmdPopup"
        Me.cmdPopup.Size = New System.Drawing.Size(465, 23)
        Me.cmdPopup.TabIndex = 3
        Me.cmdPopup.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.SplitContainerControl3)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(465, 277)
        Me.Panel1.TabIndex = 3
        '
        'FunctionBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Name = "FunctionBrowser"
        Me.Size = New System.Drawing.Size(465, 277)
        CType(Me.SplitContainerControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl3.ResumeLayout(False)
        Me.TreeviewPanel.ResumeLayout(False)
        Me.TopPanel.ResumeLayout(False)
        Me.TopPanel.PerformLayout()
        CType(Me.FunctionNameTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraScrollableControl1.ResumeLayout(False)
        Me.DocumentationPanel.ResumeLayout(False)
        Me.HelpButtonPanel.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainerControl3 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents tvFunctions As System.Windows.Forms.TreeView
    Friend WithEvents XtraScrollableControl1 As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents cmdPopup As System.Windows.Forms.Button
    Friend WithEvents FunctionNameTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TreeviewPanel As System.Windows.Forms.Panel
    Friend WithEvents TopPanel As System.Windows.Forms.Panel
    Friend WithEvents DocumentationPanel As System.Windows.Forms.Panel
    Friend WithEvents HelpButtonPanel As System.Windows.Forms.Panel

End Class
