<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExceptionDialog
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExceptionDialog))
        Me.txtMessage = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdSendError = New System.Windows.Forms.Button()
        Me.linkShowAdditionalInfo = New System.Windows.Forms.LinkLabel()
        Me.txtAdditionalInfo = New System.Windows.Forms.TextBox()
        Me.pnlMessage = New System.Windows.Forms.Panel()
        Me.pnlFeedback = New System.Windows.Forms.Panel()
        Me.txtFeedback = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblProcessMsg = New System.Windows.Forms.Label()
        Me.picProgress = New System.Windows.Forms.PictureBox()
        Me.LinkResolution1 = New System.Windows.Forms.LinkLabel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMessage.SuspendLayout()
        Me.pnlFeedback.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtMessage
        '
        Me.txtMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMessage.Location = New System.Drawing.Point(0, 0)
        Me.txtMessage.Multiline = True
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.ReadOnly = True
        Me.txtMessage.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtMessage.Size = New System.Drawing.Size(428, 89)
        Me.txtMessage.TabIndex = 1
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(2, 10)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Location = New System.Drawing.Point(-3, 122)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(492, 6)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(397, 133)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdSendError
        '
        Me.cmdSendError.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSendError.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSendError.Image = CType(resources.GetObject("cmdSendError.Image"), System.Drawing.Image)
        Me.cmdSendError.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSendError.Location = New System.Drawing.Point(206, 133)
        Me.cmdSendError.Name = "cmdSendError"
        Me.cmdSendError.Size = New System.Drawing.Size(185, 23)
        Me.cmdSendError.TabIndex = 0
        Me.cmdSendError.Text = "Report Error/Find Solution  "
        Me.cmdSendError.UseVisualStyleBackColor = True
        '
        'linkShowAdditionalInfo
        '
        Me.linkShowAdditionalInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.linkShowAdditionalInfo.Image = CType(resources.GetObject("linkShowAdditionalInfo.Image"), System.Drawing.Image)
        Me.linkShowAdditionalInfo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.linkShowAdditionalInfo.Location = New System.Drawing.Point(12, 140)
        Me.linkShowAdditionalInfo.Name = "linkShowAdditionalInfo"
        Me.linkShowAdditionalInfo.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.linkShowAdditionalInfo.Size = New System.Drawing.Size(174, 17)
        Me.linkShowAdditionalInfo.TabIndex = 2
        Me.linkShowAdditionalInfo.TabStop = True
        Me.linkShowAdditionalInfo.Text = "Show Additional Information"
        '
        'txtAdditionalInfo
        '
        Me.txtAdditionalInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtAdditionalInfo.Location = New System.Drawing.Point(3, 98)
        Me.txtAdditionalInfo.Multiline = True
        Me.txtAdditionalInfo.Name = "txtAdditionalInfo"
        Me.txtAdditionalInfo.ReadOnly = True
        Me.txtAdditionalInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtAdditionalInfo.Size = New System.Drawing.Size(428, 15)
        Me.txtAdditionalInfo.TabIndex = 8
        Me.txtAdditionalInfo.Visible = False
        '
        'pnlMessage
        '
        Me.pnlMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMessage.Controls.Add(Me.txtMessage)
        Me.pnlMessage.Location = New System.Drawing.Point(3, 3)
        Me.pnlMessage.Name = "pnlMessage"
        Me.TableLayoutPanel1.SetRowSpan(Me.pnlMessage, 2)
        Me.pnlMessage.Size = New System.Drawing.Size(428, 89)
        Me.pnlMessage.TabIndex = 10
        '
        'pnlFeedback
        '
        Me.pnlFeedback.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFeedback.Controls.Add(Me.txtFeedback)
        Me.pnlFeedback.Controls.Add(Me.Label2)
        Me.pnlFeedback.Controls.Add(Me.Label1)
        Me.pnlFeedback.Controls.Add(Me.txtEmail)
        Me.pnlFeedback.Location = New System.Drawing.Point(38, 8)
        Me.pnlFeedback.Name = "pnlFeedback"
        Me.pnlFeedback.Size = New System.Drawing.Size(434, 107)
        Me.pnlFeedback.TabIndex = 11
        Me.pnlFeedback.Visible = False
        '
        'txtFeedback
        '
        Me.txtFeedback.AcceptsReturn = True
        Me.txtFeedback.AcceptsTab = True
        Me.txtFeedback.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFeedback.Location = New System.Drawing.Point(3, 18)
        Me.txtFeedback.Multiline = True
        Me.txtFeedback.Name = "txtFeedback"
        Me.txtFeedback.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtFeedback.Size = New System.Drawing.Size(428, 61)
        Me.txtFeedback.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(2, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(278, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Additional Info (e.g. describe how did you get this error)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(2, 90)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Email Address (Optional)"
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(130, 84)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(174, 21)
        Me.txtEmail.TabIndex = 1
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.lblProcessMsg)
        Me.Panel3.Controls.Add(Me.picProgress)
        Me.Panel3.Controls.Add(Me.LinkResolution1)
        Me.Panel3.Location = New System.Drawing.Point(38, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(434, 107)
        Me.Panel3.TabIndex = 12
        Me.Panel3.Visible = False
        '
        'lblProcessMsg
        '
        Me.lblProcessMsg.BackColor = System.Drawing.Color.White
        Me.lblProcessMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProcessMsg.ForeColor = System.Drawing.Color.Maroon
        Me.lblProcessMsg.Location = New System.Drawing.Point(34, 14)
        Me.lblProcessMsg.Name = "lblProcessMsg"
        Me.lblProcessMsg.Size = New System.Drawing.Size(365, 13)
        Me.lblProcessMsg.TabIndex = 2
        Me.lblProcessMsg.Text = "Please wait... searching for resolution. It may take few seconds."
        Me.lblProcessMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'picProgress
        '
        Me.picProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picProgress.BackColor = System.Drawing.Color.White
        Me.picProgress.Image = CType(resources.GetObject("picProgress.Image"), System.Drawing.Image)
        Me.picProgress.Location = New System.Drawing.Point(1, 30)
        Me.picProgress.Name = "picProgress"
        Me.picProgress.Size = New System.Drawing.Size(429, 39)
        Me.picProgress.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picProgress.TabIndex = 1
        Me.picProgress.TabStop = False
        '
        'LinkResolution1
        '
        Me.LinkResolution1.BackColor = System.Drawing.Color.White
        Me.LinkResolution1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinkResolution1.Location = New System.Drawing.Point(0, 0)
        Me.LinkResolution1.Name = "LinkResolution1"
        Me.LinkResolution1.Size = New System.Drawing.Size(432, 105)
        Me.LinkResolution1.TabIndex = 0
        Me.LinkResolution1.TabStop = True
        Me.LinkResolution1.Text = "No resolution found for this error. Click here to search manually."
        Me.LinkResolution1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.pnlMessage, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtAdditionalInfo, 0, 1)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(38, 8)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(434, 116)
        Me.TableLayoutPanel1.TabIndex = 13
        '
        'ExceptionDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 162)
        Me.Controls.Add(Me.linkShowAdditionalInfo)
        Me.Controls.Add(Me.cmdSendError)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.pnlFeedback)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 189)
        Me.Name = "ExceptionDialog"
        Me.ShowIcon = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Error"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMessage.ResumeLayout(False)
        Me.pnlMessage.PerformLayout()
        Me.pnlFeedback.ResumeLayout(False)
        Me.pnlFeedback.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdSendError As System.Windows.Forms.Button
    Friend WithEvents linkShowAdditionalInfo As System.Windows.Forms.LinkLabel
    Friend WithEvents txtAdditionalInfo As System.Windows.Forms.TextBox
    Friend WithEvents pnlMessage As System.Windows.Forms.Panel
    Friend WithEvents pnlFeedback As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents LinkResolution1 As System.Windows.Forms.LinkLabel
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFeedback As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents picProgress As System.Windows.Forms.PictureBox
    Friend WithEvents lblProcessMsg As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
End Class
