Namespace EmailSource.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailSourceForm
  Inherits BaseForm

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
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EmailSourceForm))
    Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
    Me.EmailConnectionManagerComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
    Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
    Me.ColumnsGroup = New DevExpress.XtraEditors.GroupControl()
    Me.PopupContainerControl1 = New DevExpress.XtraEditors.PopupContainerControl()
    Me.FilterCancelButton = New DevExpress.XtraEditors.SimpleButton()
    Me.ClearFilterButton = New DevExpress.XtraEditors.SimpleButton()
    Me.FilterOK = New DevExpress.XtraEditors.SimpleButton()
    Me.FilterEditTextbox = New DevExpress.XtraEditors.TextEdit()
    Me.FilterComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
    Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
    Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.UseInOutputColumn = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.RepositoryItemCheckEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
    Me.ColumnNameOutput = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.FilterColumn = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.RepositoryItemPopupContainerEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit()
    Me.OnTruncateColumn = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.RepositoryItemLookUpEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
    Me.OnErrorColumn = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
    Me.RepositoryItemPopupContainerEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit()
    Me.RepositoryItemLookUpEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
    Me.btnCancelButton = New DevExpress.XtraEditors.SimpleButton()
    Me.SqlLabel = New DevExpress.XtraEditors.LabelControl()
    Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
    Me.DirectoryTextbox = New DevExpress.XtraEditors.ButtonEdit()
    Me.MessagesVariableComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
    Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
    Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
    CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.PanelControl1.SuspendLayout()
    CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.EmailConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.ColumnsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.ColumnsGroup.SuspendLayout()
    CType(Me.PopupContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.PopupContainerControl1.SuspendLayout()
    CType(Me.FilterEditTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.FilterComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.RepositoryItemPopupContainerEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.RepositoryItemLookUpEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.RepositoryItemPopupContainerEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.RepositoryItemLookUpEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.DirectoryTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.MessagesVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'PanelControl1
    '
    Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
    Me.PanelControl1.Appearance.Options.UseBackColor = True
    Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
    Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
    Me.PanelControl1.Size = New System.Drawing.Size(669, 59)
    '
    'TaskNameLabel
    '
    Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
    Me.TaskNameLabel.Appearance.Options.UseFont = True
    '
    'HelpPanel
    '
    Me.HelpPanel.EditionLinkUrl = ""
    Me.HelpPanel.Location = New System.Drawing.Point(0, 459)
    Me.HelpPanel.Size = New System.Drawing.Size(669, 74)
    '
    'IconPictureBox
    '
    Me.IconPictureBox.Location = New System.Drawing.Point(858, 5)
    '
    'SaveButton
    '
    Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.SaveButton.Location = New System.Drawing.Point(501, 427)
    Me.SaveButton.Name = "SaveButton"
    Me.SaveButton.Size = New System.Drawing.Size(77, 23)
    Me.SaveButton.TabIndex = 0
    Me.SaveButton.Text = "OK"
    '
    'EmailConnectionManagerComboBox
    '
    Me.EmailConnectionManagerComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.EmailConnectionManagerComboBox.Location = New System.Drawing.Point(132, 65)
    Me.EmailConnectionManagerComboBox.Name = "EmailConnectionManagerComboBox"
    Me.EmailConnectionManagerComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
    Me.EmailConnectionManagerComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
    Me.EmailConnectionManagerComboBox.Size = New System.Drawing.Size(527, 20)
    Me.EmailConnectionManagerComboBox.TabIndex = 1
    Me.EmailConnectionManagerComboBox.Tag = "Choose the POP3/IMAP email connection manager used to read the messages from the m" & _
"ailbox"
    '
    'LabelControl1
    '
    Me.LabelControl1.Location = New System.Drawing.Point(12, 68)
    Me.LabelControl1.Name = "LabelControl1"
    Me.LabelControl1.Size = New System.Drawing.Size(85, 13)
    Me.LabelControl1.TabIndex = 2
    Me.LabelControl1.Text = "Email Connection:"
    '
    'ColumnsGroup
    '
    Me.ColumnsGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ColumnsGroup.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
    Me.ColumnsGroup.AppearanceCaption.Options.UseFont = True
    Me.ColumnsGroup.Controls.Add(Me.PopupContainerControl1)
    Me.ColumnsGroup.Controls.Add(Me.GridControl1)
    Me.ColumnsGroup.Location = New System.Drawing.Point(12, 156)
    Me.ColumnsGroup.Name = "ColumnsGroup"
    Me.ColumnsGroup.Size = New System.Drawing.Size(647, 214)
    Me.ColumnsGroup.TabIndex = 3
    Me.ColumnsGroup.Text = "Columns"
    '
    'PopupContainerControl1
    '
    Me.PopupContainerControl1.Controls.Add(Me.FilterCancelButton)
    Me.PopupContainerControl1.Controls.Add(Me.ClearFilterButton)
    Me.PopupContainerControl1.Controls.Add(Me.FilterOK)
    Me.PopupContainerControl1.Controls.Add(Me.FilterEditTextbox)
    Me.PopupContainerControl1.Controls.Add(Me.FilterComboBox)
    Me.PopupContainerControl1.Location = New System.Drawing.Point(292, 106)
    Me.PopupContainerControl1.Name = "PopupContainerControl1"
    Me.PopupContainerControl1.Size = New System.Drawing.Size(299, 57)
    Me.PopupContainerControl1.TabIndex = 24
    '
    'FilterCancelButton
    '
    Me.FilterCancelButton.Location = New System.Drawing.Point(218, 29)
    Me.FilterCancelButton.Name = "FilterCancelButton"
    Me.FilterCancelButton.Size = New System.Drawing.Size(75, 23)
    Me.FilterCancelButton.TabIndex = 8
    Me.FilterCancelButton.Text = "Cancel"
    '
    'ClearFilterButton
    '
    Me.ClearFilterButton.Location = New System.Drawing.Point(3, 29)
    Me.ClearFilterButton.Name = "ClearFilterButton"
    Me.ClearFilterButton.Size = New System.Drawing.Size(75, 23)
    Me.ClearFilterButton.TabIndex = 7
    Me.ClearFilterButton.Text = "Clear Filter"
    Me.ClearFilterButton.Visible = False
    '
    'FilterOK
    '
    Me.FilterOK.Location = New System.Drawing.Point(137, 29)
    Me.FilterOK.Name = "FilterOK"
    Me.FilterOK.Size = New System.Drawing.Size(75, 23)
    Me.FilterOK.TabIndex = 6
    Me.FilterOK.Text = "OK"
    '
    'FilterEditTextbox
    '
    Me.FilterEditTextbox.Location = New System.Drawing.Point(148, 3)
    Me.FilterEditTextbox.Name = "FilterEditTextbox"
    Me.FilterEditTextbox.Size = New System.Drawing.Size(145, 20)
    Me.FilterEditTextbox.TabIndex = 5
    '
    'FilterComboBox
    '
    Me.FilterComboBox.Location = New System.Drawing.Point(3, 3)
    Me.FilterComboBox.Name = "FilterComboBox"
    Me.FilterComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
    Me.FilterComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
    Me.FilterComboBox.Size = New System.Drawing.Size(139, 20)
    Me.FilterComboBox.TabIndex = 4
    '
    'GridControl1
    '
    Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.GridControl1.Location = New System.Drawing.Point(2, 22)
    Me.GridControl1.MainView = Me.GridView1
    Me.GridControl1.Name = "GridControl1"
    Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemCheckEdit2, Me.RepositoryItemPopupContainerEdit2, Me.RepositoryItemLookUpEdit2})
    Me.GridControl1.Size = New System.Drawing.Size(643, 190)
    Me.GridControl1.TabIndex = 23
    Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
    '
    'GridView1
    '
    Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.UseInOutputColumn, Me.ColumnNameOutput, Me.FilterColumn, Me.OnTruncateColumn, Me.OnErrorColumn})
    Me.GridView1.GridControl = Me.GridControl1
    Me.GridView1.Name = "GridView1"
    Me.GridView1.OptionsFilter.AllowColumnMRUFilterList = False
    Me.GridView1.OptionsFilter.AllowFilterEditor = False
    Me.GridView1.OptionsFilter.AllowMRUFilterList = False
    Me.GridView1.OptionsView.ShowGroupPanel = False
    '
    'UseInOutputColumn
    '
    Me.UseInOutputColumn.Caption = "Include"
    Me.UseInOutputColumn.ColumnEdit = Me.RepositoryItemCheckEdit2
    Me.UseInOutputColumn.FieldName = "UseInOutput"
    Me.UseInOutputColumn.Name = "UseInOutputColumn"
    Me.UseInOutputColumn.OptionsColumn.ShowCaption = False
    Me.UseInOutputColumn.OptionsFilter.AllowAutoFilter = False
    Me.UseInOutputColumn.OptionsFilter.AllowFilter = False
    Me.UseInOutputColumn.Width = 20
    '
    'RepositoryItemCheckEdit2
    '
    Me.RepositoryItemCheckEdit2.AutoHeight = False
    Me.RepositoryItemCheckEdit2.Name = "RepositoryItemCheckEdit2"
    '
    'ColumnNameOutput
    '
    Me.ColumnNameOutput.Caption = "Column Name"
    Me.ColumnNameOutput.FieldName = "ColumnName"
    Me.ColumnNameOutput.Name = "ColumnNameOutput"
    Me.ColumnNameOutput.OptionsColumn.AllowEdit = False
    Me.ColumnNameOutput.OptionsFilter.AllowAutoFilter = False
    Me.ColumnNameOutput.OptionsFilter.AllowFilter = False
    Me.ColumnNameOutput.Visible = True
    Me.ColumnNameOutput.VisibleIndex = 0
    Me.ColumnNameOutput.Width = 158
    '
    'FilterColumn
    '
    Me.FilterColumn.Caption = "Filter"
    Me.FilterColumn.ColumnEdit = Me.RepositoryItemPopupContainerEdit2
    Me.FilterColumn.FieldName = "FilterSet"
    Me.FilterColumn.Name = "FilterColumn"
    Me.FilterColumn.OptionsFilter.AllowAutoFilter = False
    Me.FilterColumn.OptionsFilter.AllowFilter = False
    Me.FilterColumn.Visible = True
    Me.FilterColumn.VisibleIndex = 1
    Me.FilterColumn.Width = 303
    '
    'RepositoryItemPopupContainerEdit2
    '
    Me.RepositoryItemPopupContainerEdit2.AutoHeight = False
    Me.RepositoryItemPopupContainerEdit2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
    Me.RepositoryItemPopupContainerEdit2.CloseOnLostFocus = False
    Me.RepositoryItemPopupContainerEdit2.CloseOnOuterMouseClick = False
    Me.RepositoryItemPopupContainerEdit2.Name = "RepositoryItemPopupContainerEdit2"
    Me.RepositoryItemPopupContainerEdit2.PopupControl = Me.PopupContainerControl1
    Me.RepositoryItemPopupContainerEdit2.PopupSizeable = False
    Me.RepositoryItemPopupContainerEdit2.ShowPopupCloseButton = False
    '
    'OnTruncateColumn
    '
    Me.OnTruncateColumn.Caption = "On Truncation"
    Me.OnTruncateColumn.ColumnEdit = Me.RepositoryItemLookUpEdit2
    Me.OnTruncateColumn.FieldName = "OnTruncation"
    Me.OnTruncateColumn.Name = "OnTruncateColumn"
    Me.OnTruncateColumn.OptionsFilter.AllowAutoFilter = False
    Me.OnTruncateColumn.OptionsFilter.AllowFilter = False
    Me.OnTruncateColumn.Visible = True
    Me.OnTruncateColumn.VisibleIndex = 2
    Me.OnTruncateColumn.Width = 98
    '
    'RepositoryItemLookUpEdit2
    '
    Me.RepositoryItemLookUpEdit2.AutoHeight = False
    Me.RepositoryItemLookUpEdit2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
    Me.RepositoryItemLookUpEdit2.Name = "RepositoryItemLookUpEdit2"
    '
    'OnErrorColumn
    '
    Me.OnErrorColumn.Caption = "On Error"
    Me.OnErrorColumn.ColumnEdit = Me.RepositoryItemLookUpEdit2
    Me.OnErrorColumn.FieldName = "OnError"
    Me.OnErrorColumn.Name = "OnErrorColumn"
    Me.OnErrorColumn.OptionsFilter.AllowAutoFilter = False
    Me.OnErrorColumn.OptionsFilter.AllowFilter = False
    Me.OnErrorColumn.Visible = True
    Me.OnErrorColumn.VisibleIndex = 3
    Me.OnErrorColumn.Width = 93
    '
    'RepositoryItemCheckEdit1
    '
    Me.RepositoryItemCheckEdit1.AutoHeight = False
    Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
    '
    'RepositoryItemPopupContainerEdit1
    '
    Me.RepositoryItemPopupContainerEdit1.AutoHeight = False
    Me.RepositoryItemPopupContainerEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
    Me.RepositoryItemPopupContainerEdit1.CloseOnLostFocus = False
    Me.RepositoryItemPopupContainerEdit1.CloseOnOuterMouseClick = False
    Me.RepositoryItemPopupContainerEdit1.Name = "RepositoryItemPopupContainerEdit1"
    Me.RepositoryItemPopupContainerEdit1.PopupSizeable = False
    Me.RepositoryItemPopupContainerEdit1.ShowPopupCloseButton = False
    '
    'RepositoryItemLookUpEdit1
    '
    Me.RepositoryItemLookUpEdit1.AutoHeight = False
    Me.RepositoryItemLookUpEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
    Me.RepositoryItemLookUpEdit1.Name = "RepositoryItemLookUpEdit1"
    '
    'btnCancelButton
    '
    Me.btnCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancelButton.Location = New System.Drawing.Point(582, 427)
    Me.btnCancelButton.Name = "btnCancelButton"
    Me.btnCancelButton.Size = New System.Drawing.Size(77, 23)
    Me.btnCancelButton.TabIndex = 21
    Me.btnCancelButton.Text = "&Cancel"
    '
    'SqlLabel
    '
    Me.SqlLabel.AllowHtmlString = True
    Me.SqlLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.SqlLabel.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.SqlLabel.Appearance.Options.UseBackColor = True
    Me.SqlLabel.Appearance.Options.UseTextOptions = True
    Me.SqlLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
    Me.SqlLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
    Me.SqlLabel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
    Me.SqlLabel.Location = New System.Drawing.Point(13, 376)
    Me.SqlLabel.Name = "SqlLabel"
    Me.SqlLabel.Padding = New System.Windows.Forms.Padding(3)
    Me.SqlLabel.Size = New System.Drawing.Size(646, 45)
    Me.SqlLabel.TabIndex = 22
    '
    'LabelControl2
    '
    Me.LabelControl2.Location = New System.Drawing.Point(12, 97)
    Me.LabelControl2.Name = "LabelControl2"
    Me.LabelControl2.Size = New System.Drawing.Size(112, 13)
    Me.LabelControl2.TabIndex = 23
    Me.LabelControl2.Text = "Attachments Directory:"
    '
    'DirectoryTextbox
    '
    Me.DirectoryTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.DirectoryTextbox.Location = New System.Drawing.Point(132, 92)
    Me.DirectoryTextbox.Name = "DirectoryTextbox"
    Me.DirectoryTextbox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
    Me.DirectoryTextbox.Size = New System.Drawing.Size(527, 20)
    Me.DirectoryTextbox.TabIndex = 24
    Me.DirectoryTextbox.Tag = "Choose the directory where the email attachments will be saved."
    '
    'MessagesVariableComboBox
    '
    Me.MessagesVariableComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.MessagesVariableComboBox.Location = New System.Drawing.Point(132, 118)
    Me.MessagesVariableComboBox.Name = "MessagesVariableComboBox"
    Me.MessagesVariableComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
    Me.MessagesVariableComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
    Me.MessagesVariableComboBox.Size = New System.Drawing.Size(527, 20)
    Me.MessagesVariableComboBox.TabIndex = 25
    Me.MessagesVariableComboBox.Tag = "Choose the variable that will store the messages downloaded to be used with the E" & _
"mail Source Delete Messages Task"
    '
    'LabelControl3
    '
    Me.LabelControl3.Location = New System.Drawing.Point(12, 121)
    Me.LabelControl3.Name = "LabelControl3"
    Me.LabelControl3.Size = New System.Drawing.Size(92, 13)
    Me.LabelControl3.TabIndex = 26
    Me.LabelControl3.Text = "Messages Variable:"
    '
    'LabelControl4
    '
    Me.LabelControl4.Appearance.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.LabelControl4.Appearance.Options.UseFont = True
    Me.LabelControl4.Location = New System.Drawing.Point(13, 140)
    Me.LabelControl4.Name = "LabelControl4"
    Me.LabelControl4.Size = New System.Drawing.Size(162, 11)
    Me.LabelControl4.TabIndex = 27
    Me.LabelControl4.Text = "(*For Use With Delete Messages Task)"
    '
    'EmailSourceForm
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(669, 533)
    Me.Controls.Add(Me.LabelControl4)
    Me.Controls.Add(Me.MessagesVariableComboBox)
    Me.Controls.Add(Me.LabelControl3)
    Me.Controls.Add(Me.DirectoryTextbox)
    Me.Controls.Add(Me.LabelControl2)
    Me.Controls.Add(Me.SqlLabel)
    Me.Controls.Add(Me.btnCancelButton)
    Me.Controls.Add(Me.EmailConnectionManagerComboBox)
    Me.Controls.Add(Me.ColumnsGroup)
    Me.Controls.Add(Me.SaveButton)
    Me.Controls.Add(Me.LabelControl1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MinimumSize = New System.Drawing.Size(394, 291)
    Me.Name = "EmailSourceForm"
    Me.Text = "TF - Email Source"
    Me.Controls.SetChildIndex(Me.HelpPanel, 0)
    Me.Controls.SetChildIndex(Me.PanelControl1, 0)
    Me.Controls.SetChildIndex(Me.LabelControl1, 0)
    Me.Controls.SetChildIndex(Me.SaveButton, 0)
    Me.Controls.SetChildIndex(Me.ColumnsGroup, 0)
    Me.Controls.SetChildIndex(Me.EmailConnectionManagerComboBox, 0)
    Me.Controls.SetChildIndex(Me.btnCancelButton, 0)
    Me.Controls.SetChildIndex(Me.SqlLabel, 0)
    Me.Controls.SetChildIndex(Me.LabelControl2, 0)
    Me.Controls.SetChildIndex(Me.DirectoryTextbox, 0)
    Me.Controls.SetChildIndex(Me.LabelControl3, 0)
    Me.Controls.SetChildIndex(Me.MessagesVariableComboBox, 0)
    Me.Controls.SetChildIndex(Me.LabelControl4, 0)
    CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.PanelControl1.ResumeLayout(False)
    Me.PanelControl1.PerformLayout()
    CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.EmailConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.ColumnsGroup, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ColumnsGroup.ResumeLayout(False)
    CType(Me.PopupContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.PopupContainerControl1.ResumeLayout(False)
    CType(Me.FilterEditTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.FilterComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.RepositoryItemPopupContainerEdit2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.RepositoryItemLookUpEdit2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.RepositoryItemPopupContainerEdit1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.RepositoryItemLookUpEdit1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.DirectoryTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.MessagesVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents EmailConnectionManagerComboBox As DevExpress.XtraEditors.ComboBoxEdit
  Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
  Friend WithEvents ColumnsGroup As DevExpress.XtraEditors.GroupControl
  Friend WithEvents btnCancelButton As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
  Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
  Friend WithEvents UseInOutputColumn As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents ColumnNameOutput As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents FilterColumn As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents OnTruncateColumn As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents OnErrorColumn As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents PopupContainerControl1 As DevExpress.XtraEditors.PopupContainerControl
  Friend WithEvents FilterCancelButton As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents ClearFilterButton As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents FilterOK As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents FilterEditTextbox As DevExpress.XtraEditors.TextEdit
  Friend WithEvents FilterComboBox As DevExpress.XtraEditors.ComboBoxEdit
  Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
  Friend WithEvents RepositoryItemPopupContainerEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit
  Friend WithEvents RepositoryItemLookUpEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
  Friend WithEvents RepositoryItemCheckEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
  Friend WithEvents RepositoryItemPopupContainerEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit
  Friend WithEvents RepositoryItemLookUpEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
  Friend WithEvents SqlLabel As DevExpress.XtraEditors.LabelControl
  Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
  Friend WithEvents DirectoryTextbox As DevExpress.XtraEditors.ButtonEdit
  Friend WithEvents MessagesVariableComboBox As DevExpress.XtraEditors.ComboBoxEdit
  Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
  Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl

End Class
End Namespace
