Namespace HttpDownloadFileTask.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HttpDownloadFileTaskForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HttpDownloadFileTaskForm))
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl
        Me.FileToDownloadExpressionTextbox = New DevExpress.XtraEditors.ButtonEdit
        Me.FileToDownloadStoredLookupEdit = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.FileToDownloadVariableCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.FileToDownloadTextbox = New DevExpress.XtraEditors.TextEdit
        Me.FileToDownloadLabel = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.HttpConnectionManagerCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl
        Me.LocalFileStorageValueLookupEdit = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        Me.OverwriteLocalFileCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.LocalFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.LocalFileTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LocalFileExpressionTextbox = New DevExpress.XtraEditors.ButtonEdit
        Me.LocalFileConnectionManagerCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.LocalFileVariablesCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.StopPackageOnFailureCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.ExpressionsButton = New DevExpress.XtraEditors.SimpleButton
        Me.CancelButton = New DevExpress.XtraEditors.SimpleButton
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.FileToDownloadExpressionTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileToDownloadStoredLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileToDownloadVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileToDownloadTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HttpConnectionManagerCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.LocalFileStorageValueLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OverwriteLocalFileCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LocalFileTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LocalFileExpressionTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LocalFileConnectionManagerCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LocalFileVariablesCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StopPackageOnFailureCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.HelpPanel.Location = New System.Drawing.Point(0, 342)
        Me.HelpPanel.Size = New System.Drawing.Size(582, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(522, 5)
        '
        'GroupControl1
        '
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.FileToDownloadExpressionTextbox)
        Me.GroupControl1.Controls.Add(Me.FileToDownloadStoredLookupEdit)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.FileToDownloadVariableCombobox)
        Me.GroupControl1.Controls.Add(Me.FileToDownloadTextbox)
        Me.GroupControl1.Controls.Add(Me.FileToDownloadLabel)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 115)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(562, 83)
        Me.GroupControl1.TabIndex = 21
        Me.GroupControl1.Text = "File To Download"
        '
        'FileToDownloadExpressionTextbox
        '
        Me.FileToDownloadExpressionTextbox.Location = New System.Drawing.Point(198, 50)
        Me.FileToDownloadExpressionTextbox.Name = "FileToDownloadExpressionTextbox"
        Me.FileToDownloadExpressionTextbox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.FileToDownloadExpressionTextbox.Size = New System.Drawing.Size(358, 20)
        Me.FileToDownloadExpressionTextbox.TabIndex = 48
        Me.FileToDownloadExpressionTextbox.Visible = False
        '
        'FileToDownloadStoredLookupEdit
        '
        Me.FileToDownloadStoredLookupEdit.Location = New System.Drawing.Point(199, 25)
        Me.FileToDownloadStoredLookupEdit.Name = "FileToDownloadStoredLookupEdit"
        Me.FileToDownloadStoredLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FileToDownloadStoredLookupEdit.Properties.NullText = "<Select Path Storage>"
        Me.FileToDownloadStoredLookupEdit.Size = New System.Drawing.Size(358, 20)
        Me.FileToDownloadStoredLookupEdit.TabIndex = 47
        Me.FileToDownloadStoredLookupEdit.Tag = "Select where to enter value"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(7, 28)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(174, 13)
        Me.LabelControl2.TabIndex = 46
        Me.LabelControl2.Text = "Where is the path to the file stored?"
        '
        'FileToDownloadVariableCombobox
        '
        Me.FileToDownloadVariableCombobox.Location = New System.Drawing.Point(199, 50)
        Me.FileToDownloadVariableCombobox.Name = "FileToDownloadVariableCombobox"
        Me.FileToDownloadVariableCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FileToDownloadVariableCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.FileToDownloadVariableCombobox.Size = New System.Drawing.Size(358, 20)
        Me.FileToDownloadVariableCombobox.TabIndex = 43
        Me.FileToDownloadVariableCombobox.Visible = False
        '
        'FileToDownloadTextbox
        '
        Me.FileToDownloadTextbox.Location = New System.Drawing.Point(199, 50)
        Me.FileToDownloadTextbox.Name = "FileToDownloadTextbox"
        Me.FileToDownloadTextbox.Size = New System.Drawing.Size(358, 20)
        Me.FileToDownloadTextbox.TabIndex = 45
        '
        'FileToDownloadLabel
        '
        Me.FileToDownloadLabel.Location = New System.Drawing.Point(7, 53)
        Me.FileToDownloadLabel.Name = "FileToDownloadLabel"
        Me.FileToDownloadLabel.Size = New System.Drawing.Size(152, 13)
        Me.FileToDownloadLabel.TabIndex = 44
        Me.FileToDownloadLabel.Text = "Enter Path of File To Download:"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(12, 68)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(131, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "HTTP Connection Manager:"
        '
        'HttpConnectionManagerCombobox
        '
        Me.HttpConnectionManagerCombobox.Location = New System.Drawing.Point(148, 65)
        Me.HttpConnectionManagerCombobox.Name = "HttpConnectionManagerCombobox"
        Me.HttpConnectionManagerCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.HttpConnectionManagerCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.HttpConnectionManagerCombobox.Size = New System.Drawing.Size(426, 20)
        Me.HttpConnectionManagerCombobox.TabIndex = 42
        '
        'GroupControl2
        '
        Me.GroupControl2.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl2.AppearanceCaption.Options.UseFont = True
        Me.GroupControl2.Controls.Add(Me.LocalFileStorageValueLookupEdit)
        Me.GroupControl2.Controls.Add(Me.LabelControl3)
        Me.GroupControl2.Controls.Add(Me.OverwriteLocalFileCheckbox)
        Me.GroupControl2.Controls.Add(Me.LocalFileLabel)
        Me.GroupControl2.Controls.Add(Me.LocalFileTextbox)
        Me.GroupControl2.Controls.Add(Me.LocalFileExpressionTextbox)
        Me.GroupControl2.Controls.Add(Me.LocalFileConnectionManagerCombobox)
        Me.GroupControl2.Controls.Add(Me.LocalFileVariablesCombobox)
        Me.GroupControl2.Location = New System.Drawing.Point(12, 204)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(562, 99)
        Me.GroupControl2.TabIndex = 43
        Me.GroupControl2.Text = "Local File"
        '
        'LocalFileStorageValueLookupEdit
        '
        Me.LocalFileStorageValueLookupEdit.Location = New System.Drawing.Point(199, 25)
        Me.LocalFileStorageValueLookupEdit.Name = "LocalFileStorageValueLookupEdit"
        Me.LocalFileStorageValueLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.LocalFileStorageValueLookupEdit.Properties.NullText = "<Select Path Storage>"
        Me.LocalFileStorageValueLookupEdit.Size = New System.Drawing.Size(358, 20)
        Me.LocalFileStorageValueLookupEdit.TabIndex = 49
        Me.LocalFileStorageValueLookupEdit.Tag = "Select where to enter value"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(7, 28)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(174, 13)
        Me.LabelControl3.TabIndex = 48
        Me.LabelControl3.Text = "Where is the path to the file stored?"
        '
        'OverwriteLocalFileCheckbox
        '
        Me.OverwriteLocalFileCheckbox.Location = New System.Drawing.Point(5, 76)
        Me.OverwriteLocalFileCheckbox.Name = "OverwriteLocalFileCheckbox"
        Me.OverwriteLocalFileCheckbox.Properties.Caption = "Overwrite Local File?"
        Me.OverwriteLocalFileCheckbox.Size = New System.Drawing.Size(295, 18)
        Me.OverwriteLocalFileCheckbox.TabIndex = 46
        '
        'LocalFileLabel
        '
        Me.LocalFileLabel.Location = New System.Drawing.Point(7, 53)
        Me.LocalFileLabel.Name = "LocalFileLabel"
        Me.LocalFileLabel.Size = New System.Drawing.Size(149, 13)
        Me.LocalFileLabel.TabIndex = 44
        Me.LocalFileLabel.Text = "Local File Connection Manager:"
        '
        'LocalFileTextbox
        '
        Me.LocalFileTextbox.Location = New System.Drawing.Point(199, 50)
        Me.LocalFileTextbox.Name = "LocalFileTextbox"
        Me.LocalFileTextbox.Size = New System.Drawing.Size(358, 20)
        Me.LocalFileTextbox.TabIndex = 48
        '
        'LocalFileExpressionTextbox
        '
        Me.LocalFileExpressionTextbox.Location = New System.Drawing.Point(200, 50)
        Me.LocalFileExpressionTextbox.Name = "LocalFileExpressionTextbox"
        Me.LocalFileExpressionTextbox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.LocalFileExpressionTextbox.Size = New System.Drawing.Size(358, 20)
        Me.LocalFileExpressionTextbox.TabIndex = 50
        Me.LocalFileExpressionTextbox.Visible = False
        '
        'LocalFileConnectionManagerCombobox
        '
        Me.LocalFileConnectionManagerCombobox.Location = New System.Drawing.Point(199, 50)
        Me.LocalFileConnectionManagerCombobox.Name = "LocalFileConnectionManagerCombobox"
        Me.LocalFileConnectionManagerCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.LocalFileConnectionManagerCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.LocalFileConnectionManagerCombobox.Size = New System.Drawing.Size(357, 20)
        Me.LocalFileConnectionManagerCombobox.TabIndex = 45
        Me.LocalFileConnectionManagerCombobox.Visible = False
        '
        'LocalFileVariablesCombobox
        '
        Me.LocalFileVariablesCombobox.Location = New System.Drawing.Point(199, 50)
        Me.LocalFileVariablesCombobox.Name = "LocalFileVariablesCombobox"
        Me.LocalFileVariablesCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.LocalFileVariablesCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.LocalFileVariablesCombobox.Size = New System.Drawing.Size(358, 20)
        Me.LocalFileVariablesCombobox.TabIndex = 43
        Me.LocalFileVariablesCombobox.Visible = False
        '
        'StopPackageOnFailureCheckbox
        '
        Me.StopPackageOnFailureCheckbox.Location = New System.Drawing.Point(14, 91)
        Me.StopPackageOnFailureCheckbox.Name = "StopPackageOnFailureCheckbox"
        Me.StopPackageOnFailureCheckbox.Properties.Caption = "Stop Package On Task Failure?"
        Me.StopPackageOnFailureCheckbox.Size = New System.Drawing.Size(295, 18)
        Me.StopPackageOnFailureCheckbox.TabIndex = 47
        '
        'ExpressionsButton
        '
        Me.ExpressionsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExpressionsButton.Location = New System.Drawing.Point(12, 309)
        Me.ExpressionsButton.Name = "ExpressionsButton"
        Me.ExpressionsButton.Size = New System.Drawing.Size(75, 23)
        Me.ExpressionsButton.TabIndex = 50
        Me.ExpressionsButton.Text = "&Expressions"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(499, 309)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 49
        Me.CancelButton.Text = "Cancel"
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveButton.Location = New System.Drawing.Point(418, 309)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 48
        Me.SaveButton.Text = "Save"
        '
        'HttpDownloadFileTaskForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(582, 416)
        Me.Controls.Add(Me.ExpressionsButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.StopPackageOnFailureCheckbox)
        Me.Controls.Add(Me.GroupControl2)
        Me.Controls.Add(Me.HttpConnectionManagerCombobox)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.LabelControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "HttpDownloadFileTaskForm"
        Me.Text = "TF HTTP Download File Task"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.LabelControl1, 0)
        Me.Controls.SetChildIndex(Me.GroupControl1, 0)
        Me.Controls.SetChildIndex(Me.HttpConnectionManagerCombobox, 0)
        Me.Controls.SetChildIndex(Me.GroupControl2, 0)
        Me.Controls.SetChildIndex(Me.StopPackageOnFailureCheckbox, 0)
        Me.Controls.SetChildIndex(Me.SaveButton, 0)
        Me.Controls.SetChildIndex(Me.CancelButton, 0)
        Me.Controls.SetChildIndex(Me.ExpressionsButton, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.FileToDownloadExpressionTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileToDownloadStoredLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileToDownloadVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileToDownloadTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HttpConnectionManagerCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.LocalFileStorageValueLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OverwriteLocalFileCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LocalFileTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LocalFileExpressionTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LocalFileConnectionManagerCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LocalFileVariablesCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StopPackageOnFailureCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents HttpConnectionManagerCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FileToDownloadTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FileToDownloadLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FileToDownloadVariableCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LocalFileVariablesCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LocalFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LocalFileConnectionManagerCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents OverwriteLocalFileCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents StopPackageOnFailureCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ExpressionsButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FileToDownloadStoredLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents FileToDownloadExpressionTextbox As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents LocalFileStorageValueLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LocalFileExpressionTextbox As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents LocalFileTextbox As DevExpress.XtraEditors.TextEdit

End Class
End Namespace
