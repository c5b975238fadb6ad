Namespace UpdateBatchTransform.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpdateBatchForm
    Inherits MappedColumnsBaseForm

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

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UpdateBatchForm))
        Me.btnSave = New DevExpress.XtraEditors.SimpleButton
        Me.btnCancelNew = New DevExpress.XtraEditors.SimpleButton
        Me.RefreshMetadataButton = New DevExpress.XtraEditors.SimpleButton
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl
        Me.Label6 = New System.Windows.Forms.Label
        Me.CommitTransactionCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.CommandTimeoutTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.cboDestinationConnectionManager = New System.Windows.Forms.ComboBox
        Me.label1 = New System.Windows.Forms.Label
        Me.cboDestinationTableName = New System.Windows.Forms.ComboBox
        Me.lblDestinationTableName = New System.Windows.Forms.Label
        Me.MappingsGroup = New DevExpress.XtraEditors.GroupControl
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.KeyColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.RepositoryItemCheckEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
        Me.InputColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.InputColumnsLookupEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.DestinationColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.RepositoryItemComboBox1 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.CommitTransactionCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CommandTimeoutTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MappingsGroup.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InputColumnsLookupEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(607, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'TaskDescriptionLabel
        '
        Me.TaskDescriptionLabel.Size = New System.Drawing.Size(0, 13)
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 512)
        Me.HelpPanel.Size = New System.Drawing.Size(607, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(553, 5)
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(437, 479)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 2
        Me.btnSave.Text = "&OK"
        '
        'btnCancelNew
        '
        Me.btnCancelNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelNew.Location = New System.Drawing.Point(518, 479)
        Me.btnCancelNew.Name = "btnCancelNew"
        Me.btnCancelNew.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelNew.TabIndex = 3
        Me.btnCancelNew.Text = "&Cancel"
        '
        'RefreshMetadataButton
        '
        Me.RefreshMetadataButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RefreshMetadataButton.Enabled = False
        Me.RefreshMetadataButton.Location = New System.Drawing.Point(12, 479)
        Me.RefreshMetadataButton.Name = "RefreshMetadataButton"
        Me.RefreshMetadataButton.Size = New System.Drawing.Size(151, 23)
        Me.RefreshMetadataButton.TabIndex = 23
        Me.RefreshMetadataButton.Text = "&Refresh Metadata"
        '
        'GroupControl1
        '
        Me.GroupControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.Label6)
        Me.GroupControl1.Controls.Add(Me.CommitTransactionCheckbox)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.CommandTimeoutTextbox)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.cboDestinationConnectionManager)
        Me.GroupControl1.Controls.Add(Me.label1)
        Me.GroupControl1.Controls.Add(Me.cboDestinationTableName)
        Me.GroupControl1.Controls.Add(Me.lblDestinationTableName)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 65)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(583, 131)
        Me.GroupControl1.TabIndex = 24
        Me.GroupControl1.Text = "Update Settings"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 107)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(146, 13)
        Me.Label6.TabIndex = 20
        Me.Label6.Tag = ""
        Me.Label6.Text = "Turn off internal transaction:"
        '
        'CommitTransactionCheckbox
        '
        Me.CommitTransactionCheckbox.Location = New System.Drawing.Point(181, 104)
        Me.CommitTransactionCheckbox.Name = "CommitTransactionCheckbox"
        Me.CommitTransactionCheckbox.Properties.Caption = ""
        Me.CommitTransactionCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.CommitTransactionCheckbox.TabIndex = 21
        Me.CommitTransactionCheckbox.ToolTip = resources.GetString("CommitTransactionCheckbox.ToolTip")
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(226, 82)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(105, 13)
        Me.LabelControl2.TabIndex = 12
        Me.LabelControl2.Text = "Seconds (0 = Infinite)"
        '
        'CommandTimeoutTextbox
        '
        Me.CommandTimeoutTextbox.Location = New System.Drawing.Point(183, 79)
        Me.CommandTimeoutTextbox.Name = "CommandTimeoutTextbox"
        Me.CommandTimeoutTextbox.Properties.Mask.EditMask = "\d+"
        Me.CommandTimeoutTextbox.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.CommandTimeoutTextbox.Size = New System.Drawing.Size(37, 20)
        Me.CommandTimeoutTextbox.TabIndex = 11
        Me.CommandTimeoutTextbox.Tag = "The number of seconds before the process times out."
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(15, 82)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(92, 13)
        Me.LabelControl1.TabIndex = 10
        Me.LabelControl1.Text = "Command Timeout:"
        Me.LabelControl1.ToolTip = "The number of seconds before the process times out."
        '
        'cboDestinationConnectionManager
        '
        Me.cboDestinationConnectionManager.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDestinationConnectionManager.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDestinationConnectionManager.FormattingEnabled = True
        Me.cboDestinationConnectionManager.Location = New System.Drawing.Point(183, 25)
        Me.cboDestinationConnectionManager.Name = "cboDestinationConnectionManager"
        Me.cboDestinationConnectionManager.Size = New System.Drawing.Size(395, 21)
        Me.cboDestinationConnectionManager.TabIndex = 2
        Me.cboDestinationConnectionManager.Tag = "Select the connection manager for the destination server. The connection manager m" & _
            "ust be pointing to a SQL Server 2005 or above server."
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(12, 28)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(110, 13)
        Me.label1.TabIndex = 0
        Me.label1.Tag = "Select the connection manager for the destination server. The connection manager m" & _
            "ust be pointing to a SQL Server 2005 or above server."
        Me.label1.Text = "Connection Manager:"
        '
        'cboDestinationTableName
        '
        Me.cboDestinationTableName.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDestinationTableName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDestinationTableName.FormattingEnabled = True
        Me.cboDestinationTableName.Location = New System.Drawing.Point(183, 52)
        Me.cboDestinationTableName.Name = "cboDestinationTableName"
        Me.cboDestinationTableName.Size = New System.Drawing.Size(395, 21)
        Me.cboDestinationTableName.TabIndex = 3
        Me.cboDestinationTableName.Tag = "Select the name of the table that the transform will upsert data into."
        '
        'lblDestinationTableName
        '
        Me.lblDestinationTableName.AutoSize = True
        Me.lblDestinationTableName.Location = New System.Drawing.Point(12, 55)
        Me.lblDestinationTableName.Name = "lblDestinationTableName"
        Me.lblDestinationTableName.Size = New System.Drawing.Size(87, 13)
        Me.lblDestinationTableName.TabIndex = 1
        Me.lblDestinationTableName.Tag = "Select the name of the table that the transform will update."
        Me.lblDestinationTableName.Text = "Table to update:"
        '
        'MappingsGroup
        '
        Me.MappingsGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MappingsGroup.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.MappingsGroup.AppearanceCaption.Options.UseFont = True
        Me.MappingsGroup.Controls.Add(Me.GridControl1)
        Me.MappingsGroup.Location = New System.Drawing.Point(12, 202)
        Me.MappingsGroup.Name = "MappingsGroup"
        Me.MappingsGroup.Size = New System.Drawing.Size(583, 271)
        Me.MappingsGroup.TabIndex = 25
        Me.MappingsGroup.Tag = "Map the columns from the source to the columns in the destination."
        Me.MappingsGroup.Text = "Column Mappings"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(2, 22)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemCheckEdit2, Me.RepositoryItemComboBox1, Me.InputColumnsLookupEdit})
        Me.GridControl1.Size = New System.Drawing.Size(579, 247)
        Me.GridControl1.TabIndex = 23
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.KeyColumn, Me.InputColumn, Me.DestinationColumn})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridView1.OptionsCustomization.AllowColumnMoving = False
        Me.GridView1.OptionsCustomization.AllowFilter = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsCustomization.AllowQuickHideColumns = False
        Me.GridView1.OptionsFilter.AllowFilterEditor = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'KeyColumn
        '
        Me.KeyColumn.Caption = "Key"
        Me.KeyColumn.ColumnEdit = Me.RepositoryItemCheckEdit2
        Me.KeyColumn.FieldName = "IsKey"
        Me.KeyColumn.Name = "KeyColumn"
        Me.KeyColumn.Visible = True
        Me.KeyColumn.VisibleIndex = 0
        Me.KeyColumn.Width = 25
        '
        'RepositoryItemCheckEdit2
        '
        Me.RepositoryItemCheckEdit2.AutoHeight = False
        Me.RepositoryItemCheckEdit2.Name = "RepositoryItemCheckEdit2"
        '
        'InputColumn
        '
        Me.InputColumn.Caption = "Input Column"
        Me.InputColumn.ColumnEdit = Me.InputColumnsLookupEdit
        Me.InputColumn.FieldName = "InputColumnID"
        Me.InputColumn.Name = "InputColumn"
        Me.InputColumn.Visible = True
        Me.InputColumn.VisibleIndex = 1
        '
        'InputColumnsLookupEdit
        '
        Me.InputColumnsLookupEdit.AutoHeight = False
        Me.InputColumnsLookupEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.InputColumnsLookupEdit.Name = "InputColumnsLookupEdit"
        Me.InputColumnsLookupEdit.NullText = ""
        '
        'DestinationColumn
        '
        Me.DestinationColumn.Caption = "Destination Column"
        Me.DestinationColumn.FieldName = "DestinationColumn"
        Me.DestinationColumn.Name = "DestinationColumn"
        Me.DestinationColumn.OptionsColumn.AllowEdit = False
        Me.DestinationColumn.OptionsColumn.ReadOnly = True
        Me.DestinationColumn.Visible = True
        Me.DestinationColumn.VisibleIndex = 2
        '
        'RepositoryItemComboBox1
        '
        Me.RepositoryItemComboBox1.AutoHeight = False
        Me.RepositoryItemComboBox1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemComboBox1.Name = "RepositoryItemComboBox1"
        Me.RepositoryItemComboBox1.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'UpdateBatchForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(607, 586)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.MappingsGroup)
        Me.Controls.Add(Me.RefreshMetadataButton)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnCancelNew)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.LookAndFeel.SkinName = "Black"
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.MinimumSize = New System.Drawing.Size(398, 298)
        Me.Name = "UpdateBatchForm"
        Me.Text = "TF - Update Batch Transform"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.btnCancelNew, 0)
        Me.Controls.SetChildIndex(Me.btnSave, 0)
        Me.Controls.SetChildIndex(Me.RefreshMetadataButton, 0)
        Me.Controls.SetChildIndex(Me.MappingsGroup, 0)
        Me.Controls.SetChildIndex(Me.GroupControl1, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.CommitTransactionCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CommandTimeoutTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MappingsGroup.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InputColumnsLookupEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancelNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RefreshMetadataButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CommitTransactionCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CommandTimeoutTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cboDestinationConnectionManager As System.Windows.Forms.ComboBox
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents cboDestinationTableName As System.Windows.Forms.ComboBox
    Friend WithEvents lblDestinationTableName As System.Windows.Forms.Label
    Friend WithEvents MappingsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents KeyColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemCheckEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents InputColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents InputColumnsLookupEdit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents DestinationColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemComboBox1 As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
End Class
End Namespace
