Imports DevExpress.XtraEditors
Imports Microsoft.VisualBasic.CompilerServices
Imports System.ComponentModel

Namespace DataValidationTransform.UI
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class AddNewExpression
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
        Private components As IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddNewExpression))
            Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
            Me.NonMatchesTextbox = New DevExpress.XtraEditors.TextEdit()
            Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
            Me.MatchExamplesTextbox = New DevExpress.XtraEditors.TextEdit()
            Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
            Me.ExpressionTextbox = New DevExpress.XtraEditors.MemoEdit()
            Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
            Me.ExpressionNameTextbox = New DevExpress.XtraEditors.TextEdit()
            Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
            Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
            Me.btnCancelButton = New DevExpress.XtraEditors.SimpleButton()
            CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.GroupControl1.SuspendLayout()
            CType(Me.NonMatchesTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.MatchExamplesTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ExpressionTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ExpressionNameTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'GroupControl1
            '
            Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
            Me.GroupControl1.AppearanceCaption.Options.UseFont = True
            Me.GroupControl1.Controls.Add(Me.NonMatchesTextbox)
            Me.GroupControl1.Controls.Add(Me.LabelControl4)
            Me.GroupControl1.Controls.Add(Me.MatchExamplesTextbox)
            Me.GroupControl1.Controls.Add(Me.LabelControl3)
            Me.GroupControl1.Controls.Add(Me.ExpressionTextbox)
            Me.GroupControl1.Controls.Add(Me.LabelControl2)
            Me.GroupControl1.Controls.Add(Me.ExpressionNameTextbox)
            Me.GroupControl1.Controls.Add(Me.LabelControl1)
            Me.GroupControl1.Location = New System.Drawing.Point(12, 12)
            Me.GroupControl1.LookAndFeel.SkinName = "Black"
            Me.GroupControl1.LookAndFeel.UseDefaultLookAndFeel = False
            Me.GroupControl1.Name = "GroupControl1"
            Me.GroupControl1.Size = New System.Drawing.Size(475, 167)
            Me.GroupControl1.TabIndex = 0
            Me.GroupControl1.Text = "Add New Expression"
            '
            'NonMatchesTextbox
            '
            Me.NonMatchesTextbox.Location = New System.Drawing.Point(116, 138)
            Me.NonMatchesTextbox.Name = "NonMatchesTextbox"
            Me.NonMatchesTextbox.Size = New System.Drawing.Size(354, 20)
            Me.NonMatchesTextbox.TabIndex = 7
            '
            'LabelControl4
            '
            Me.LabelControl4.Location = New System.Drawing.Point(6, 139)
            Me.LabelControl4.Name = "LabelControl4"
            Me.LabelControl4.Size = New System.Drawing.Size(104, 13)
            Me.LabelControl4.TabIndex = 6
            Me.LabelControl4.Text = "Non-Match Examples:"
            '
            'MatchExamplesTextbox
            '
            Me.MatchExamplesTextbox.Location = New System.Drawing.Point(116, 112)
            Me.MatchExamplesTextbox.Name = "MatchExamplesTextbox"
            Me.MatchExamplesTextbox.Size = New System.Drawing.Size(354, 20)
            Me.MatchExamplesTextbox.TabIndex = 5
            '
            'LabelControl3
            '
            Me.LabelControl3.Location = New System.Drawing.Point(6, 113)
            Me.LabelControl3.Name = "LabelControl3"
            Me.LabelControl3.Size = New System.Drawing.Size(81, 13)
            Me.LabelControl3.TabIndex = 4
            Me.LabelControl3.Text = "Match Examples:"
            '
            'ExpressionTextbox
            '
            Me.ExpressionTextbox.Location = New System.Drawing.Point(116, 49)
            Me.ExpressionTextbox.Name = "ExpressionTextbox"
            Me.ExpressionTextbox.Size = New System.Drawing.Size(354, 57)
            Me.ExpressionTextbox.TabIndex = 3
            '
            'LabelControl2
            '
            Me.LabelControl2.Location = New System.Drawing.Point(6, 52)
            Me.LabelControl2.Name = "LabelControl2"
            Me.LabelControl2.Size = New System.Drawing.Size(56, 13)
            Me.LabelControl2.TabIndex = 2
            Me.LabelControl2.Text = "Expression:"
            '
            'ExpressionNameTextbox
            '
            Me.ExpressionNameTextbox.Location = New System.Drawing.Point(116, 23)
            Me.ExpressionNameTextbox.Name = "ExpressionNameTextbox"
            Me.ExpressionNameTextbox.Size = New System.Drawing.Size(354, 20)
            Me.ExpressionNameTextbox.TabIndex = 1
            '
            'LabelControl1
            '
            Me.LabelControl1.Location = New System.Drawing.Point(6, 24)
            Me.LabelControl1.Name = "LabelControl1"
            Me.LabelControl1.Size = New System.Drawing.Size(86, 13)
            Me.LabelControl1.TabIndex = 0
            Me.LabelControl1.Text = "Expression Name:"
            '
            'SaveButton
            '
            Me.SaveButton.Location = New System.Drawing.Point(331, 185)
            Me.SaveButton.Name = "SaveButton"
            Me.SaveButton.Size = New System.Drawing.Size(75, 23)
            Me.SaveButton.TabIndex = 1
            Me.SaveButton.Text = "&OK"
            '
            'btnCancelButton
            '
            Me.btnCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancelButton.Location = New System.Drawing.Point(412, 185)
            Me.btnCancelButton.Name = "btnCancelButton"
            Me.btnCancelButton.Size = New System.Drawing.Size(75, 23)
            Me.btnCancelButton.TabIndex = 2
            Me.btnCancelButton.Text = "&Cancel"
            '
            'AddNewExpression
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(499, 216)
            Me.Controls.Add(Me.btnCancelButton)
            Me.Controls.Add(Me.SaveButton)
            Me.Controls.Add(Me.GroupControl1)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MaximizeBox = False
            Me.Name = "AddNewExpression"
            Me.Text = "TF - Add New Expression"
            CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.GroupControl1.ResumeLayout(False)
            Me.GroupControl1.PerformLayout()
            CType(Me.NonMatchesTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.MatchExamplesTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ExpressionTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ExpressionNameTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
        Friend WithEvents ExpressionNameTextbox As DevExpress.XtraEditors.TextEdit
        Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents ExpressionTextbox As DevExpress.XtraEditors.MemoEdit
        Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents NonMatchesTextbox As DevExpress.XtraEditors.TextEdit
        Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents MatchExamplesTextbox As DevExpress.XtraEditors.TextEdit
        Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
        Friend WithEvents btnCancelButton As DevExpress.XtraEditors.SimpleButton
    End Class

End Namespace
