<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FooterControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FooterControl))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl
        Me.HelpButton = New DevExpress.XtraEditors.SimpleButton
        Me.ExplainLink = New System.Windows.Forms.LinkLabel
        Me.link1 = New System.Windows.Forms.LinkLabel
        Me.link2 = New System.Windows.Forms.LinkLabel
        Me.lblMsg = New System.Windows.Forms.Label
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(4, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(36, 33)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.HelpButton)
        Me.PanelControl1.Controls.Add(Me.ExplainLink)
        Me.PanelControl1.Controls.Add(Me.link1)
        Me.PanelControl1.Controls.Add(Me.link2)
        Me.PanelControl1.Controls.Add(Me.lblMsg)
        Me.PanelControl1.Controls.Add(Me.PictureBox1)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(505, 74)
        Me.PanelControl1.TabIndex = 27
        '
        'HelpButton
        '
        Me.HelpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpButton.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.HelpButton.Appearance.Options.UseBackColor = True
        Me.HelpButton.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.UltraFlat
        Me.HelpButton.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.help_icon1
        Me.HelpButton.Location = New System.Drawing.Point(445, 3)
        Me.HelpButton.Name = "HelpButton"
        Me.HelpButton.Size = New System.Drawing.Size(55, 23)
        Me.HelpButton.TabIndex = 5
        Me.HelpButton.Text = "Help"
        Me.HelpButton.ToolTip = "Visit help page"
        '
        'ExplainLink
        '
        Me.ExplainLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExplainLink.AutoSize = True
        Me.ExplainLink.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExplainLink.LinkColor = System.Drawing.Color.Blue
        Me.ExplainLink.Location = New System.Drawing.Point(150, 56)
        Me.ExplainLink.Name = "ExplainLink"
        Me.ExplainLink.Size = New System.Drawing.Size(47, 13)
        Me.ExplainLink.TabIndex = 4
        Me.ExplainLink.TabStop = True
        Me.ExplainLink.Text = "Explain"
        '
        'link1
        '
        Me.link1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.link1.AutoSize = True
        Me.link1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.link1.LinkColor = System.Drawing.Color.DimGray
        Me.link1.Location = New System.Drawing.Point(4, 56)
        Me.link1.Name = "link1"
        Me.link1.Size = New System.Drawing.Size(113, 13)
        Me.link1.TabIndex = 3
        Me.link1.TabStop = True
        Me.link1.Text = "Community Edition"
        '
        'link2
        '
        Me.link2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.link2.LinkColor = System.Drawing.Color.Maroon
        Me.link2.Location = New System.Drawing.Point(351, 56)
        Me.link2.Name = "link2"
        Me.link2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.link2.Size = New System.Drawing.Size(152, 14)
        Me.link2.TabIndex = 2
        Me.link2.TabStop = True
        Me.link2.Text = "Upgrade to Standard Edition"
        '
        'lblMsg
        '
        Me.lblMsg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(46, 6)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(393, 43)
        Me.lblMsg.TabIndex = 1
        '
        'FooterControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelControl1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "FooterControl"
        Me.Size = New System.Drawing.Size(505, 74)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents link2 As System.Windows.Forms.LinkLabel
    Friend WithEvents link1 As System.Windows.Forms.LinkLabel
    Friend WithEvents ExplainLink As System.Windows.Forms.LinkLabel
    Friend WithEvents HelpButton As DevExpress.XtraEditors.SimpleButton

End Class
