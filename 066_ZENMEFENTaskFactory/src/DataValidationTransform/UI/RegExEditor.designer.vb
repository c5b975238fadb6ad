Namespace DataValidationTransform.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegExEditor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RegExEditor))
        Me.ExpressionTextbox = New DevExpress.XtraEditors.MemoEdit()
        Me.ExpressionsListBox = New DevExpress.XtraEditors.ListBoxControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.DeleteExpressionButton = New DevExpress.XtraEditors.SimpleButton()
        Me.EditExpressionButton = New DevExpress.XtraEditors.SimpleButton()
        Me.AddNewExpressionButton = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl5 = New DevExpress.XtraEditors.GroupControl()
        Me.NonMatchesTextbox = New System.Windows.Forms.RichTextBox()
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
        Me.MatchesTextbox = New System.Windows.Forms.RichTextBox()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.TestTextbox = New System.Windows.Forms.RichTextBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TestExpressionButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancelButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExpressionTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExpressionsListBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.GroupControl5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl5.SuspendLayout()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl4.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(536, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 564)
        Me.HelpPanel.Size = New System.Drawing.Size(536, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(76, 5)
        '
        'ExpressionTextbox
        '
        Me.ExpressionTextbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExpressionTextbox.Location = New System.Drawing.Point(2, 22)
        Me.ExpressionTextbox.Name = "ExpressionTextbox"
        Me.ExpressionTextbox.Properties.ReadOnly = True
        Me.ExpressionTextbox.Size = New System.Drawing.Size(508, 76)
        Me.ExpressionTextbox.TabIndex = 1
        Me.ExpressionTextbox.Tag = "The currently selected regular expression. Click the edit button at the top of th" & _
    "e form to edit this expression"
        '
        'ExpressionsListBox
        '
        Me.ExpressionsListBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExpressionsListBox.Location = New System.Drawing.Point(0, 0)
        Me.ExpressionsListBox.Name = "ExpressionsListBox"
        Me.ExpressionsListBox.Size = New System.Drawing.Size(248, 159)
        Me.ExpressionsListBox.TabIndex = 3
        Me.ExpressionsListBox.Tag = "Select an expression"
        '
        'GroupControl1
        '
        Me.GroupControl1.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.Appearance.Options.UseFont = True
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.SplitContainerControl1)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 65)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(512, 216)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "Regular Expressions Library"
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Location = New System.Drawing.Point(5, 23)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        '
        'SplitContainerControl1.Panel1
        '
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.Panel2)
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.Panel1)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        '
        'SplitContainerControl1.Panel2
        '
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.GroupControl5)
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.GroupControl4)
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(502, 186)
        Me.SplitContainerControl1.SplitterPosition = 248
        Me.SplitContainerControl1.TabIndex = 0
        Me.SplitContainerControl1.Text = "SplitContainerControl1"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ExpressionsListBox)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 27)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(248, 159)
        Me.Panel2.TabIndex = 5
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.DeleteExpressionButton)
        Me.Panel1.Controls.Add(Me.EditExpressionButton)
        Me.Panel1.Controls.Add(Me.AddNewExpressionButton)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(248, 27)
        Me.Panel1.TabIndex = 4
        '
        'DeleteExpressionButton
        '
        Me.DeleteExpressionButton.Location = New System.Drawing.Point(49, 1)
        Me.DeleteExpressionButton.Name = "DeleteExpressionButton"
        Me.DeleteExpressionButton.Size = New System.Drawing.Size(25, 23)
        Me.DeleteExpressionButton.TabIndex = 2
        Me.DeleteExpressionButton.Tag = "Delete the selected expression from the library."
        Me.DeleteExpressionButton.ToolTip = "Delete Expression"
        '
        'EditExpressionButton
        '
        Me.EditExpressionButton.Location = New System.Drawing.Point(26, 1)
        Me.EditExpressionButton.Name = "EditExpressionButton"
        Me.EditExpressionButton.Size = New System.Drawing.Size(25, 23)
        Me.EditExpressionButton.TabIndex = 1
        Me.EditExpressionButton.Tag = "Edit the currently selected expression."
        Me.EditExpressionButton.ToolTip = "Edit Expression"
        '
        'AddNewExpressionButton
        '
        Me.AddNewExpressionButton.Location = New System.Drawing.Point(3, 1)
        Me.AddNewExpressionButton.Name = "AddNewExpressionButton"
        Me.AddNewExpressionButton.Size = New System.Drawing.Size(25, 23)
        Me.AddNewExpressionButton.TabIndex = 0
        Me.AddNewExpressionButton.Tag = "Add a new expression to the library"
        Me.AddNewExpressionButton.ToolTip = "Add New Expression"
        '
        'GroupControl5
        '
        Me.GroupControl5.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl5.AppearanceCaption.Options.UseFont = True
        Me.GroupControl5.Controls.Add(Me.NonMatchesTextbox)
        Me.GroupControl5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupControl5.Location = New System.Drawing.Point(0, 90)
        Me.GroupControl5.Name = "GroupControl5"
        Me.GroupControl5.Size = New System.Drawing.Size(248, 96)
        Me.GroupControl5.TabIndex = 1
        Me.GroupControl5.Tag = "The text here show examples of what text will NOT be matched using the regular ex" & _
    "pression currently selected"
        Me.GroupControl5.Text = "  Non-Matches"
        '
        'NonMatchesTextbox
        '
        Me.NonMatchesTextbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NonMatchesTextbox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.NonMatchesTextbox.ForeColor = System.Drawing.Color.Red
        Me.NonMatchesTextbox.Location = New System.Drawing.Point(2, 22)
        Me.NonMatchesTextbox.Name = "NonMatchesTextbox"
        Me.NonMatchesTextbox.ReadOnly = True
        Me.NonMatchesTextbox.Size = New System.Drawing.Size(244, 72)
        Me.NonMatchesTextbox.TabIndex = 0
        Me.NonMatchesTextbox.Tag = "The text here show examples of what text will NOT be matched using the regular ex" & _
    "pression currently selected"
        Me.NonMatchesTextbox.Text = ""
        '
        'GroupControl4
        '
        Me.GroupControl4.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl4.AppearanceCaption.Options.UseFont = True
        Me.GroupControl4.Controls.Add(Me.MatchesTextbox)
        Me.GroupControl4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl4.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl4.Name = "GroupControl4"
        Me.GroupControl4.Size = New System.Drawing.Size(248, 89)
        Me.GroupControl4.TabIndex = 0
        Me.GroupControl4.Tag = "The text here show examples of what text will be matched using the regular expres" & _
    "sion currently selected"
        Me.GroupControl4.Text = "  Matches"
        '
        'MatchesTextbox
        '
        Me.MatchesTextbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MatchesTextbox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.MatchesTextbox.ForeColor = System.Drawing.Color.Green
        Me.MatchesTextbox.Location = New System.Drawing.Point(2, 22)
        Me.MatchesTextbox.Name = "MatchesTextbox"
        Me.MatchesTextbox.ReadOnly = True
        Me.MatchesTextbox.Size = New System.Drawing.Size(244, 65)
        Me.MatchesTextbox.TabIndex = 0
        Me.MatchesTextbox.Tag = "The text here show examples of what text will be matched using the regular expres" & _
    "sion currently selected"
        Me.MatchesTextbox.Text = ""
        '
        'GroupControl2
        '
        Me.GroupControl2.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl2.AppearanceCaption.Options.UseFont = True
        Me.GroupControl2.Controls.Add(Me.ExpressionTextbox)
        Me.GroupControl2.Location = New System.Drawing.Point(12, 287)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(512, 100)
        Me.GroupControl2.TabIndex = 1
        Me.GroupControl2.Tag = "The currently selected regular expression. Click the edit button at the top of th" & _
    "e form to edit this expression"
        Me.GroupControl2.Text = "Regular Expression"
        '
        'GroupControl3
        '
        Me.GroupControl3.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl3.AppearanceCaption.Options.UseFont = True
        Me.GroupControl3.Controls.Add(Me.Panel4)
        Me.GroupControl3.Controls.Add(Me.Panel3)
        Me.GroupControl3.Location = New System.Drawing.Point(12, 393)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(512, 134)
        Me.GroupControl3.TabIndex = 2
        Me.GroupControl3.Tag = "Enter some text here to test the selected expression. The matched text will show " & _
    "up in green. The invalid text will show up in red."
        Me.GroupControl3.Text = "Test Expression Text - Put each test value on a new line"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.TestTextbox)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(2, 22)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(508, 74)
        Me.Panel4.TabIndex = 4
        '
        'TestTextbox
        '
        Me.TestTextbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TestTextbox.Location = New System.Drawing.Point(0, 0)
        Me.TestTextbox.Name = "TestTextbox"
        Me.TestTextbox.Size = New System.Drawing.Size(508, 74)
        Me.TestTextbox.TabIndex = 0
        Me.TestTextbox.Tag = "Enter some text here to test the selected expression. The matched text will show " & _
    "up in green. The invalid text will show up in red."
        Me.TestTextbox.Text = ""
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.TestExpressionButton)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(2, 96)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(508, 36)
        Me.Panel3.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(3, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(326, 30)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Settings for Ignore Case, Ignore Whitespace and Invariant Culture can be set in t" & _
    "he Options tab of Data Validation Transform"
        '
        'TestExpressionButton
        '
        Me.TestExpressionButton.Location = New System.Drawing.Point(398, 6)
        Me.TestExpressionButton.Name = "TestExpressionButton"
        Me.TestExpressionButton.Size = New System.Drawing.Size(105, 23)
        Me.TestExpressionButton.TabIndex = 1
        Me.TestExpressionButton.Tag = "Test the expression against the text entered."
        Me.TestExpressionButton.Text = "&Test Expression"
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(305, 533)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(138, 23)
        Me.SaveButton.TabIndex = 3
        Me.SaveButton.Tag = "Add the currently selected expression to be used to validate the column data."
        Me.SaveButton.Text = "&Add Validation To Column"
        '
        'btnCancelButton
        '
        Me.btnCancelButton.Location = New System.Drawing.Point(449, 533)
        Me.btnCancelButton.Name = "btnCancelButton"
        Me.btnCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelButton.TabIndex = 4
        Me.btnCancelButton.Text = "&Cancel"
        '
        'RegExEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(536, 638)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.btnCancelButton)
        Me.Controls.Add(Me.GroupControl2)
        Me.Controls.Add(Me.GroupControl3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.LookAndFeel.SkinName = "Black"
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.MaximizeBox = False
        Me.Name = "RegExEditor"
        Me.Text = "TF - Data Validation Regular Expression Editor"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.GroupControl3, 0)
        Me.Controls.SetChildIndex(Me.GroupControl2, 0)
        Me.Controls.SetChildIndex(Me.btnCancelButton, 0)
        Me.Controls.SetChildIndex(Me.SaveButton, 0)
        Me.Controls.SetChildIndex(Me.GroupControl1, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExpressionTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExpressionsListBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.GroupControl5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl5.ResumeLayout(False)
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl4.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ExpressionTextbox As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents ExpressionsListBox As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TestExpressionButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TestTextbox As System.Windows.Forms.RichTextBox
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl5 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents MatchesTextbox As System.Windows.Forms.RichTextBox
    Friend WithEvents NonMatchesTextbox As System.Windows.Forms.RichTextBox
    Friend WithEvents EditExpressionButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DeleteExpressionButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AddNewExpressionButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
End Class
End Namespace
