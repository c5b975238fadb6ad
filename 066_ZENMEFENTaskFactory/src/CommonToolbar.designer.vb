<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CommonToolbar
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
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.cmAdd = New System.Windows.Forms.ToolStripButton
        Me.cmdCut = New System.Windows.Forms.ToolStripButton
        Me.cmdDuplicate = New System.Windows.Forms.ToolStripButton
        Me.cmdPaste = New System.Windows.Forms.ToolStripButton
        Me.cmdDel = New System.Windows.Forms.ToolStripButton
        Me.cmdEdit = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdUndo = New System.Windows.Forms.ToolStripButton
        Me.cmdRedo = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdFontPlus = New System.Windows.Forms.ToolStripButton
        Me.cmdFontMinus = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdRowUp = New System.Windows.Forms.ToolStripButton
        Me.cmdRowDown = New System.Windows.Forms.ToolStripButton
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmAdd, Me.cmdCut, Me.cmdDuplicate, Me.cmdPaste, Me.cmdDel, Me.cmdEdit, Me.ToolStripSeparator3, Me.cmdUndo, Me.cmdRedo, Me.ToolStripSeparator1, Me.cmdFontPlus, Me.cmdFontMinus, Me.ToolStripSeparator2, Me.cmdRowUp, Me.cmdRowDown})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(579, 23)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmAdd
        '
        Me.cmAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmAdd.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.img_add_file16
        Me.cmAdd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmAdd.Name = "cmAdd"
        Me.cmAdd.Size = New System.Drawing.Size(23, 20)
        Me.cmAdd.Text = "ToolStripButton4"
        Me.cmAdd.ToolTipText = "Add new item"
        '
        'cmdCut
        '
        Me.cmdCut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdCut.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.cut
        Me.cmdCut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCut.Name = "cmdCut"
        Me.cmdCut.Size = New System.Drawing.Size(23, 20)
        Me.cmdCut.Text = "ToolStripButton4"
        Me.cmdCut.ToolTipText = "Cut"
        Me.cmdCut.Visible = False
        '
        'cmdDuplicate
        '
        Me.cmdDuplicate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdDuplicate.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.icon_copy
        Me.cmdDuplicate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDuplicate.Name = "cmdDuplicate"
        Me.cmdDuplicate.Size = New System.Drawing.Size(23, 20)
        Me.cmdDuplicate.Text = "ToolStripButton3"
        Me.cmdDuplicate.ToolTipText = "Copy Selected Item To Clipboard"
        '
        'cmdPaste
        '
        Me.cmdPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdPaste.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.paste
        Me.cmdPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPaste.Name = "cmdPaste"
        Me.cmdPaste.Size = New System.Drawing.Size(23, 20)
        Me.cmdPaste.Text = "ToolStripButton1"
        Me.cmdPaste.ToolTipText = "Paste"
        Me.cmdPaste.Visible = False
        '
        'cmdDel
        '
        Me.cmdDel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdDel.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.img_delete16
        Me.cmdDel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(23, 20)
        Me.cmdDel.Text = "ToolStripButton3"
        Me.cmdDel.ToolTipText = "Delete selected item"
        '
        'cmdEdit
        '
        Me.cmdEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdEdit.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.img_edit
        Me.cmdEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(23, 20)
        Me.cmdEdit.Text = "ToolStripButton1"
        Me.cmdEdit.ToolTipText = "Edit selected item"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 23)
        Me.ToolStripSeparator3.Visible = False
        '
        'cmdUndo
        '
        Me.cmdUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdUndo.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.undo
        Me.cmdUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdUndo.Name = "cmdUndo"
        Me.cmdUndo.Size = New System.Drawing.Size(23, 20)
        Me.cmdUndo.Text = "ToolStripButton2"
        Me.cmdUndo.ToolTipText = "Undo"
        Me.cmdUndo.Visible = False
        '
        'cmdRedo
        '
        Me.cmdRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdRedo.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.redo
        Me.cmdRedo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdRedo.Name = "cmdRedo"
        Me.cmdRedo.Size = New System.Drawing.Size(23, 20)
        Me.cmdRedo.Text = "ToolStripButton3"
        Me.cmdRedo.ToolTipText = "Redo"
        Me.cmdRedo.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 23)
        '
        'cmdFontPlus
        '
        Me.cmdFontPlus.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdFontPlus.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.font_big
        Me.cmdFontPlus.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdFontPlus.Name = "cmdFontPlus"
        Me.cmdFontPlus.Size = New System.Drawing.Size(23, 20)
        Me.cmdFontPlus.Text = "ToolStripButton1"
        Me.cmdFontPlus.ToolTipText = "Increase font size"
        '
        'cmdFontMinus
        '
        Me.cmdFontMinus.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdFontMinus.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.font_sml
        Me.cmdFontMinus.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdFontMinus.Name = "cmdFontMinus"
        Me.cmdFontMinus.Size = New System.Drawing.Size(23, 20)
        Me.cmdFontMinus.Text = "ToolStripButton2"
        Me.cmdFontMinus.ToolTipText = "Decrease font size"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 23)
        '
        'cmdRowUp
        '
        Me.cmdRowUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdRowUp.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.up_arrow
        Me.cmdRowUp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdRowUp.Name = "cmdRowUp"
        Me.cmdRowUp.Size = New System.Drawing.Size(23, 20)
        Me.cmdRowUp.Text = "Move row up"
        '
        'cmdRowDown
        '
        Me.cmdRowDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdRowDown.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.down_arrow
        Me.cmdRowDown.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdRowDown.Name = "cmdRowDown"
        Me.cmdRowDown.Size = New System.Drawing.Size(23, 20)
        Me.cmdRowDown.Text = "Move row down"
        '
        'CommonToolbar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "CommonToolbar"
        Me.Size = New System.Drawing.Size(579, 23)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmAdd As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdDel As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdDuplicate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdFontPlus As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdFontMinus As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdRowUp As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdRowDown As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdPaste As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdUndo As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdRedo As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdCut As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator

End Class
