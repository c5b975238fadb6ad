Namespace TerminatorDestination.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TerminatorDestinationForm
    Inherits BaseForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TerminatorDestinationForm))
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton
        Me.txtDumpFilePath = New System.Windows.Forms.TextBox
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.chkGenerateFile = New System.Windows.Forms.CheckBox
        Me.cmdCancel = New DevExpress.XtraEditors.SimpleButton
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        Me.txtColSap = New System.Windows.Forms.TextBox
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl
        Me.chkFirstRowColNames = New System.Windows.Forms.CheckBox
        Me.txtRowSap = New System.Windows.Forms.TextBox
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl
        Me.chkUnicode = New System.Windows.Forms.CheckBox
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage
        Me.ColumnsEditor1 = New ZENMEFEN.TaskFactory.TerminatorDestination.UI.ColumnsEditor
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        Me.XtraTabPage2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(612, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 456)
        Me.HelpPanel.Size = New System.Drawing.Size(612, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(578, 5)
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Options.UseTextOptions = True
        Me.LabelControl1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl1.Location = New System.Drawing.Point(12, 65)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(587, 34)
        Me.LabelControl1.TabIndex = 21
        Me.LabelControl1.Text = "Terminator destination is provided free of charge as part of the community editio" & _
            "n of Task Factory by Northwind Data, Inc. Use the terminator destination to ter" & _
            "minate the path of a data flow."
        '
        'SimpleButton1
        '
        Me.SimpleButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton1.Location = New System.Drawing.Point(444, 427)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(75, 23)
        Me.SimpleButton1.TabIndex = 22
        Me.SimpleButton1.Text = "&OK"
        '
        'txtDumpFilePath
        '
        Me.txtDumpFilePath.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtDumpFilePath.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.txtDumpFilePath.Location = New System.Drawing.Point(104, 17)
        Me.txtDumpFilePath.Name = "txtDumpFilePath"
        Me.txtDumpFilePath.Size = New System.Drawing.Size(462, 21)
        Me.txtDumpFilePath.TabIndex = 84
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Options.UseTextOptions = True
        Me.LabelControl2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl2.Location = New System.Drawing.Point(6, 20)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(84, 14)
        Me.LabelControl2.TabIndex = 85
        Me.LabelControl2.Text = "Output File Path"
        '
        'chkGenerateFile
        '
        Me.chkGenerateFile.AutoSize = True
        Me.chkGenerateFile.Location = New System.Drawing.Point(3, 3)
        Me.chkGenerateFile.Name = "chkGenerateFile"
        Me.chkGenerateFile.Size = New System.Drawing.Size(335, 17)
        Me.chkGenerateFile.TabIndex = 86
        Me.chkGenerateFile.Text = "Generate Output File (selected input columns will be be included)"
        Me.chkGenerateFile.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(525, 427)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 87
        Me.cmdCancel.Text = "&Cancel"
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Options.UseTextOptions = True
        Me.LabelControl3.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl3.Location = New System.Drawing.Point(6, 47)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(90, 14)
        Me.LabelControl3.TabIndex = 89
        Me.LabelControl3.Text = "Column Separator"
        '
        'txtColSap
        '
        Me.txtColSap.Location = New System.Drawing.Point(104, 44)
        Me.txtColSap.Name = "txtColSap"
        Me.txtColSap.Size = New System.Drawing.Size(68, 21)
        Me.txtColSap.TabIndex = 90
        Me.txtColSap.Text = ","
        '
        'LabelControl4
        '
        Me.LabelControl4.Appearance.Options.UseTextOptions = True
        Me.LabelControl4.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl4.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl4.Location = New System.Drawing.Point(178, 47)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(218, 42)
        Me.LabelControl4.TabIndex = 91
        Me.LabelControl4.Text = "\t = tab, \r = carriage return, \n =line feed, \r\n = new line"
        '
        'chkFirstRowColNames
        '
        Me.chkFirstRowColNames.AutoSize = True
        Me.chkFirstRowColNames.Checked = True
        Me.chkFirstRowColNames.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFirstRowColNames.Location = New System.Drawing.Point(104, 122)
        Me.chkFirstRowColNames.Name = "chkFirstRowColNames"
        Me.chkFirstRowColNames.Size = New System.Drawing.Size(158, 17)
        Me.chkFirstRowColNames.TabIndex = 92
        Me.chkFirstRowColNames.Text = "First row has column names"
        Me.chkFirstRowColNames.UseVisualStyleBackColor = True
        '
        'txtRowSap
        '
        Me.txtRowSap.Location = New System.Drawing.Point(104, 72)
        Me.txtRowSap.Name = "txtRowSap"
        Me.txtRowSap.Size = New System.Drawing.Size(68, 21)
        Me.txtRowSap.TabIndex = 94
        Me.txtRowSap.Text = "\r\n"
        '
        'LabelControl5
        '
        Me.LabelControl5.Appearance.Options.UseTextOptions = True
        Me.LabelControl5.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl5.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl5.Location = New System.Drawing.Point(6, 75)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(90, 14)
        Me.LabelControl5.TabIndex = 93
        Me.LabelControl5.Text = "Row Separator"
        '
        'chkUnicode
        '
        Me.chkUnicode.AutoSize = True
        Me.chkUnicode.Location = New System.Drawing.Point(104, 99)
        Me.chkUnicode.Name = "chkUnicode"
        Me.chkUnicode.Size = New System.Drawing.Size(64, 17)
        Me.chkUnicode.TabIndex = 95
        Me.chkUnicode.Text = "Unicode"
        Me.chkUnicode.UseVisualStyleBackColor = True
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XtraTabControl1.Location = New System.Drawing.Point(12, 105)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(590, 318)
        Me.XtraTabControl1.TabIndex = 97
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.ColumnsEditor1)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(583, 290)
        Me.XtraTabPage1.Text = "Input Columns"
        '
        'ColumnsEditor1
        '
        Me.ColumnsEditor1.CanAddNewRows = True
        Me.ColumnsEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColumnsEditor1.Location = New System.Drawing.Point(0, 0)
        Me.ColumnsEditor1.Name = "ColumnsEditor1"
        Me.ColumnsEditor1.ShowIncludeColumn = False
        Me.ColumnsEditor1.Size = New System.Drawing.Size(583, 290)
        Me.ColumnsEditor1.TabIndex = 0
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.GroupBox1)
        Me.XtraTabPage2.Controls.Add(Me.chkGenerateFile)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(583, 290)
        Me.XtraTabPage2.Text = "File Output"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LabelControl2)
        Me.GroupBox1.Controls.Add(Me.chkUnicode)
        Me.GroupBox1.Controls.Add(Me.txtDumpFilePath)
        Me.GroupBox1.Controls.Add(Me.txtRowSap)
        Me.GroupBox1.Controls.Add(Me.LabelControl3)
        Me.GroupBox1.Controls.Add(Me.LabelControl5)
        Me.GroupBox1.Controls.Add(Me.txtColSap)
        Me.GroupBox1.Controls.Add(Me.chkFirstRowColNames)
        Me.GroupBox1.Controls.Add(Me.LabelControl4)
        Me.GroupBox1.Enabled = False
        Me.GroupBox1.Location = New System.Drawing.Point(3, 21)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(577, 148)
        Me.GroupBox1.TabIndex = 96
        Me.GroupBox1.TabStop = False
        '
        'TerminatorDestinationForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(612, 530)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.SimpleButton1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(540, 326)
        Me.Name = "TerminatorDestinationForm"
        Me.Text = "TF - Terminator Destination"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.SimpleButton1, 0)
        Me.Controls.SetChildIndex(Me.LabelControl1, 0)
        Me.Controls.SetChildIndex(Me.cmdCancel, 0)
        Me.Controls.SetChildIndex(Me.XtraTabControl1, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.XtraTabPage2.ResumeLayout(False)
        Me.XtraTabPage2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtDumpFilePath As System.Windows.Forms.TextBox
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkGenerateFile As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtColSap As System.Windows.Forms.TextBox
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkFirstRowColNames As System.Windows.Forms.CheckBox
    Friend WithEvents txtRowSap As System.Windows.Forms.TextBox
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkUnicode As System.Windows.Forms.CheckBox
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ColumnsEditor1 As ZENMEFEN.TaskFactory.TerminatorDestination.UI.ColumnsEditor
End Class
End Namespace
