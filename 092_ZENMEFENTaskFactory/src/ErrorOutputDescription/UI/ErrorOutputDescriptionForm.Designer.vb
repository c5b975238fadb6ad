Namespace ErrorOutputDescription.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ErrorOutputDescriptionForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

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
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ErrorOutputDescriptionForm))
        Me.dataInputOutput = New System.Windows.Forms.DataGridView
        Me.cbIO_TableColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.txtIO_ColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.txtIO_ColumnAlias = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.txtIO_InputName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.txtIO_InputID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.txtIO_LineageID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.OutputColumnsGroupControl = New DevExpress.XtraEditors.GroupControl
        Me.cbLength = New DevExpress.XtraEditors.CheckEdit
        Me.cbErrorColumn = New DevExpress.XtraEditors.CheckEdit
        Me.cbDescription = New DevExpress.XtraEditors.CheckEdit
        Me.cbName = New DevExpress.XtraEditors.CheckEdit
        Me.cbType = New DevExpress.XtraEditors.CheckEdit
        Me.cbComponent = New DevExpress.XtraEditors.CheckEdit
        Me.cbErrorCode = New DevExpress.XtraEditors.CheckEdit
        Me.InputColumnsGroupControl = New DevExpress.XtraEditors.GroupControl
        Me.btnOK = New DevExpress.XtraEditors.SimpleButton
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton
        Me.PageListBox = New DevExpress.XtraEditors.ListBoxControl
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataInputOutput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OutputColumnsGroupControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OutputColumnsGroupControl.SuspendLayout()
        CType(Me.cbLength.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbErrorColumn.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbComponent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbErrorCode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InputColumnsGroupControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.InputColumnsGroupControl.SuspendLayout()
        CType(Me.PageListBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(722, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 483)
        Me.HelpPanel.Size = New System.Drawing.Size(722, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(1004, 5)
        '
        'dataInputOutput
        '
        Me.dataInputOutput.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dataInputOutput.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataInputOutput.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cbIO_TableColumn, Me.txtIO_ColumnName, Me.txtIO_ColumnAlias, Me.txtIO_InputName, Me.txtIO_InputID, Me.txtIO_LineageID})
        Me.dataInputOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataInputOutput.Location = New System.Drawing.Point(2, 22)
        Me.dataInputOutput.Name = "dataInputOutput"
        Me.dataInputOutput.RowHeadersVisible = False
        Me.dataInputOutput.Size = New System.Drawing.Size(515, 359)
        Me.dataInputOutput.TabIndex = 1
        Me.dataInputOutput.Tag = "Choose columns to add to output"
        '
        'cbIO_TableColumn
        '
        Me.cbIO_TableColumn.HeaderText = "Output"
        Me.cbIO_TableColumn.Name = "cbIO_TableColumn"
        Me.cbIO_TableColumn.Width = 50
        '
        'txtIO_ColumnName
        '
        Me.txtIO_ColumnName.HeaderText = "Column"
        Me.txtIO_ColumnName.Name = "txtIO_ColumnName"
        Me.txtIO_ColumnName.ReadOnly = True
        Me.txtIO_ColumnName.Width = 130
        '
        'txtIO_ColumnAlias
        '
        Me.txtIO_ColumnAlias.HeaderText = "Alias"
        Me.txtIO_ColumnAlias.Name = "txtIO_ColumnAlias"
        Me.txtIO_ColumnAlias.Width = 130
        '
        'txtIO_InputName
        '
        Me.txtIO_InputName.HeaderText = "Input"
        Me.txtIO_InputName.Name = "txtIO_InputName"
        Me.txtIO_InputName.ReadOnly = True
        Me.txtIO_InputName.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.txtIO_InputName.Width = 130
        '
        'txtIO_InputID
        '
        Me.txtIO_InputID.HeaderText = "Input ID"
        Me.txtIO_InputID.Name = "txtIO_InputID"
        Me.txtIO_InputID.ReadOnly = True
        Me.txtIO_InputID.Width = 80
        '
        'txtIO_LineageID
        '
        Me.txtIO_LineageID.HeaderText = "Lineage ID"
        Me.txtIO_LineageID.Name = "txtIO_LineageID"
        Me.txtIO_LineageID.ReadOnly = True
        Me.txtIO_LineageID.Width = 85
        '
        'OutputColumnsGroupControl
        '
        Me.OutputColumnsGroupControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.OutputColumnsGroupControl.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OutputColumnsGroupControl.AppearanceCaption.Options.UseFont = True
        Me.OutputColumnsGroupControl.Controls.Add(Me.cbLength)
        Me.OutputColumnsGroupControl.Controls.Add(Me.cbErrorColumn)
        Me.OutputColumnsGroupControl.Controls.Add(Me.cbDescription)
        Me.OutputColumnsGroupControl.Controls.Add(Me.cbName)
        Me.OutputColumnsGroupControl.Controls.Add(Me.cbType)
        Me.OutputColumnsGroupControl.Controls.Add(Me.cbComponent)
        Me.OutputColumnsGroupControl.Controls.Add(Me.cbErrorCode)
        Me.OutputColumnsGroupControl.Location = New System.Drawing.Point(191, 64)
        Me.OutputColumnsGroupControl.Name = "OutputColumnsGroupControl"
        Me.OutputColumnsGroupControl.Size = New System.Drawing.Size(519, 383)
        Me.OutputColumnsGroupControl.TabIndex = 21
        Me.OutputColumnsGroupControl.Text = "Select the columns to be added to the output"
        '
        'cbLength
        '
        Me.cbLength.Location = New System.Drawing.Point(6, 175)
        Me.cbLength.Name = "cbLength"
        Me.cbLength.Properties.Caption = "ColumnLength : Length of the concerned column"
        Me.cbLength.Size = New System.Drawing.Size(376, 18)
        Me.cbLength.TabIndex = 13
        '
        'cbErrorColumn
        '
        Me.cbErrorColumn.Location = New System.Drawing.Point(5, 50)
        Me.cbErrorColumn.Name = "cbErrorColumn"
        Me.cbErrorColumn.Properties.Caption = "ErrorColumn : Column responsible for the error"
        Me.cbErrorColumn.Size = New System.Drawing.Size(390, 18)
        Me.cbErrorColumn.TabIndex = 12
        '
        'cbDescription
        '
        Me.cbDescription.Location = New System.Drawing.Point(6, 75)
        Me.cbDescription.Name = "cbDescription"
        Me.cbDescription.Properties.Caption = "ErrorDescription : Description of the error"
        Me.cbDescription.Size = New System.Drawing.Size(376, 18)
        Me.cbDescription.TabIndex = 11
        '
        'cbName
        '
        Me.cbName.Location = New System.Drawing.Point(6, 125)
        Me.cbName.Name = "cbName"
        Me.cbName.Properties.Caption = "ColumnName : Name of the concerned column (if known)"
        Me.cbName.Size = New System.Drawing.Size(376, 18)
        Me.cbName.TabIndex = 10
        '
        'cbType
        '
        Me.cbType.Location = New System.Drawing.Point(6, 150)
        Me.cbType.Name = "cbType"
        Me.cbType.Properties.Caption = "ColumnType : Datatype of the concerned column"
        Me.cbType.Size = New System.Drawing.Size(376, 18)
        Me.cbType.TabIndex = 9
        '
        'cbComponent
        '
        Me.cbComponent.Location = New System.Drawing.Point(6, 100)
        Me.cbComponent.Name = "cbComponent"
        Me.cbComponent.Properties.Caption = "ComponentName : Name of the component which generated the error"
        Me.cbComponent.Size = New System.Drawing.Size(389, 18)
        Me.cbComponent.TabIndex = 8
        '
        'cbErrorCode
        '
        Me.cbErrorCode.Location = New System.Drawing.Point(5, 25)
        Me.cbErrorCode.Name = "cbErrorCode"
        Me.cbErrorCode.Properties.Caption = "ErrorCode : The SSIS error code"
        Me.cbErrorCode.Size = New System.Drawing.Size(376, 18)
        Me.cbErrorCode.TabIndex = 7
        '
        'InputColumnsGroupControl
        '
        Me.InputColumnsGroupControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.InputColumnsGroupControl.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputColumnsGroupControl.AppearanceCaption.Options.UseFont = True
        Me.InputColumnsGroupControl.Controls.Add(Me.dataInputOutput)
        Me.InputColumnsGroupControl.Location = New System.Drawing.Point(191, 64)
        Me.InputColumnsGroupControl.Name = "InputColumnsGroupControl"
        Me.InputColumnsGroupControl.Size = New System.Drawing.Size(519, 383)
        Me.InputColumnsGroupControl.TabIndex = 22
        Me.InputColumnsGroupControl.Text = "Input columns to be added to output"
        Me.InputColumnsGroupControl.Visible = False
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(554, 454)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 23
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(635, 454)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 24
        Me.btnCancel.Text = "Cancel"
        '
        'PageListBox
        '
        Me.PageListBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PageListBox.Location = New System.Drawing.Point(12, 65)
        Me.PageListBox.Name = "PageListBox"
        Me.PageListBox.Size = New System.Drawing.Size(173, 383)
        Me.PageListBox.TabIndex = 25
        Me.PageListBox.Tag = "Choose a page"
        '
        'ErrorOutputDescriptionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(722, 557)
        Me.Controls.Add(Me.InputColumnsGroupControl)
        Me.Controls.Add(Me.OutputColumnsGroupControl)
        Me.Controls.Add(Me.PageListBox)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(590, 520)
        Me.Name = "ErrorOutputDescriptionForm"
        Me.Text = "TF - Error Output Description"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.btnOK, 0)
        Me.Controls.SetChildIndex(Me.btnCancel, 0)
        Me.Controls.SetChildIndex(Me.PageListBox, 0)
        Me.Controls.SetChildIndex(Me.OutputColumnsGroupControl, 0)
        Me.Controls.SetChildIndex(Me.InputColumnsGroupControl, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataInputOutput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OutputColumnsGroupControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OutputColumnsGroupControl.ResumeLayout(False)
        CType(Me.cbLength.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbErrorColumn.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbComponent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbErrorCode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InputColumnsGroupControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.InputColumnsGroupControl.ResumeLayout(False)
        CType(Me.PageListBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OutputColumnsGroupControl As DevExpress.XtraEditors.GroupControl
    Friend WithEvents InputColumnsGroupControl As DevExpress.XtraEditors.GroupControl
    Friend WithEvents cbErrorCode As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents cbLength As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents cbErrorColumn As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents cbDescription As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents cbName As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents cbType As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents cbComponent As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents btnOK As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Private WithEvents PageListBox As DevExpress.XtraEditors.ListBoxControl
    Private dataInputOutput As System.Windows.Forms.DataGridView
    Private cbIO_TableColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Private txtIO_ColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Private txtIO_ColumnAlias As System.Windows.Forms.DataGridViewTextBoxColumn
    Private txtIO_InputName As System.Windows.Forms.DataGridViewTextBoxColumn
    Private txtIO_InputID As System.Windows.Forms.DataGridViewTextBoxColumn
    Private txtIO_LineageID As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
