Namespace SalesForceDestination.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SalesForceDestinationForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SalesForceDestinationForm))
        Me.ObjectComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ConnectionComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.InputColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.InputColumnsLookupEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.DestinationColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RelationshipNameColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ReferenceObjectColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ExternalIDColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DestinationColumnsLookupEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.ColumnExternalIDComboBox = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.btnCancelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.BatchSizeTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.BatchSizeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ActionLookupEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.UpsertExternalIDCombobox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cmbErrorHandling = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.RefreshMetadataButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.ProcessModeLookupEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.DeleteWarningLabel = New System.Windows.Forms.Label()
        Me.AssignmentRulesComboBoxEdit = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.UseLegacyOutputModeCheckBox = New System.Windows.Forms.CheckBox()
        Me.BulkConcurrencyModeLookupEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.MonitorBulkResultsCheckbox = New System.Windows.Forms.CheckBox()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ObjectComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConnectionComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InputColumnsLookupEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DestinationColumnsLookupEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnExternalIDComboBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BatchSizeTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UpsertExternalIDCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbErrorHandling.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProcessModeLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssignmentRulesComboBoxEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BulkConcurrencyModeLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(707, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 490)
        Me.HelpPanel.Size = New System.Drawing.Size(707, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(3874, 5)
        '
        'ObjectComboBox
        '
        Me.ObjectComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ObjectComboBox.Location = New System.Drawing.Point(109, 91)
        Me.ObjectComboBox.Name = "ObjectComboBox"
        Me.ObjectComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ObjectComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ObjectComboBox.Size = New System.Drawing.Size(591, 20)
        Me.ObjectComboBox.TabIndex = 2
        '
        'ConnectionComboBox
        '
        Me.ConnectionComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConnectionComboBox.Location = New System.Drawing.Point(109, 65)
        Me.ConnectionComboBox.Name = "ConnectionComboBox"
        Me.ConnectionComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ConnectionComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ConnectionComboBox.Size = New System.Drawing.Size(591, 20)
        Me.ConnectionComboBox.TabIndex = 3
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(12, 68)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(58, 13)
        Me.LabelControl1.TabIndex = 4
        Me.LabelControl1.Text = "Connection:"
        '
        'GroupControl1
        '
        Me.GroupControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl1.Controls.Add(Me.GridControl1)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 195)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(688, 254)
        Me.GroupControl1.TabIndex = 5
        Me.GroupControl1.Text = "Map SalesForce Destination Columns"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(2, 22)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.InputColumnsLookupEdit, Me.DestinationColumnsLookupEdit, Me.ColumnExternalIDComboBox})
        Me.GridControl1.Size = New System.Drawing.Size(684, 230)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1, Me.GridView2})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.InputColumn, Me.DestinationColumn, Me.RelationshipNameColumn, Me.ReferenceObjectColumn, Me.ExternalIDColumn})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.OptionsView.ShowIndicator = False
        '
        'InputColumn
        '
        Me.InputColumn.Caption = "Input Column"
        Me.InputColumn.ColumnEdit = Me.InputColumnsLookupEdit
        Me.InputColumn.FieldName = "InputColumnID"
        Me.InputColumn.Name = "InputColumn"
        Me.InputColumn.Visible = True
        Me.InputColumn.VisibleIndex = 0
        Me.InputColumn.Width = 278
        '
        'InputColumnsLookupEdit
        '
        Me.InputColumnsLookupEdit.AutoHeight = False
        Me.InputColumnsLookupEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.InputColumnsLookupEdit.Name = "InputColumnsLookupEdit"
        '
        'DestinationColumn
        '
        Me.DestinationColumn.Caption = "Destination Column"
        Me.DestinationColumn.FieldName = "ExternalColumnName"
        Me.DestinationColumn.Name = "DestinationColumn"
        Me.DestinationColumn.Visible = True
        Me.DestinationColumn.VisibleIndex = 1
        Me.DestinationColumn.Width = 313
        '
        'RelationshipNameColumn
        '
        Me.RelationshipNameColumn.Caption = "Relationship Name"
        Me.RelationshipNameColumn.FieldName = "RelationshipName"
        Me.RelationshipNameColumn.Name = "RelationshipNameColumn"
        Me.RelationshipNameColumn.OptionsColumn.ReadOnly = True
        '
        'ReferenceObjectColumn
        '
        Me.ReferenceObjectColumn.Caption = "Reference Object"
        Me.ReferenceObjectColumn.FieldName = "ReferenceObject"
        Me.ReferenceObjectColumn.Name = "ReferenceObjectColumn"
        Me.ReferenceObjectColumn.OptionsColumn.ReadOnly = True
        '
        'ExternalIDColumn
        '
        Me.ExternalIDColumn.Caption = "External ID"
        Me.ExternalIDColumn.FieldName = "RelationshipExternalID"
        Me.ExternalIDColumn.Name = "ExternalIDColumn"
        '
        'DestinationColumnsLookupEdit
        '
        Me.DestinationColumnsLookupEdit.AutoHeight = False
        Me.DestinationColumnsLookupEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DestinationColumnsLookupEdit.Name = "DestinationColumnsLookupEdit"
        '
        'ColumnExternalIDComboBox
        '
        Me.ColumnExternalIDComboBox.AutoHeight = False
        Me.ColumnExternalIDComboBox.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColumnExternalIDComboBox.Name = "ColumnExternalIDComboBox"
        '
        'GridView2
        '
        Me.GridView2.GridControl = Me.GridControl1
        Me.GridView2.Name = "GridView2"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(12, 94)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(91, 13)
        Me.LabelControl2.TabIndex = 4
        Me.LabelControl2.Text = "SalesForce Object:"
        '
        'btnCancelButton
        '
        Me.btnCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelButton.Location = New System.Drawing.Point(625, 455)
        Me.btnCancelButton.Name = "btnCancelButton"
        Me.btnCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelButton.TabIndex = 23
        Me.btnCancelButton.Text = "&Cancel"
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveButton.Location = New System.Drawing.Point(544, 455)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 22
        Me.SaveButton.Text = "OK"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(12, 146)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl3.TabIndex = 24
        Me.LabelControl3.Text = "Batch Size:"
        '
        'BatchSizeTextbox
        '
        Me.BatchSizeTextbox.Location = New System.Drawing.Point(109, 143)
        Me.BatchSizeTextbox.Name = "BatchSizeTextbox"
        Me.BatchSizeTextbox.Size = New System.Drawing.Size(126, 20)
        Me.BatchSizeTextbox.TabIndex = 25
        '
        'BatchSizeLabel
        '
        Me.BatchSizeLabel.Location = New System.Drawing.Point(241, 146)
        Me.BatchSizeLabel.Name = "BatchSizeLabel"
        Me.BatchSizeLabel.Size = New System.Drawing.Size(60, 13)
        Me.BatchSizeLabel.TabIndex = 26
        Me.BatchSizeLabel.Text = "(200 or less)"
        '
        'ActionLookupEdit
        '
        Me.ActionLookupEdit.Location = New System.Drawing.Point(109, 117)
        Me.ActionLookupEdit.Name = "ActionLookupEdit"
        Me.ActionLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ActionLookupEdit.Properties.NullText = ""
        Me.ActionLookupEdit.Size = New System.Drawing.Size(225, 20)
        Me.ActionLookupEdit.TabIndex = 30
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(12, 120)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(34, 13)
        Me.LabelControl5.TabIndex = 29
        Me.LabelControl5.Text = "Action:"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(342, 120)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(93, 13)
        Me.LabelControl6.TabIndex = 31
        Me.LabelControl6.Text = "Upsert External ID:"
        '
        'UpsertExternalIDCombobox
        '
        Me.UpsertExternalIDCombobox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UpsertExternalIDCombobox.Enabled = False
        Me.UpsertExternalIDCombobox.Location = New System.Drawing.Point(441, 117)
        Me.UpsertExternalIDCombobox.Name = "UpsertExternalIDCombobox"
        Me.UpsertExternalIDCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.UpsertExternalIDCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.UpsertExternalIDCombobox.Size = New System.Drawing.Size(259, 20)
        Me.UpsertExternalIDCombobox.TabIndex = 32
        '
        'cmbErrorHandling
        '
        Me.cmbErrorHandling.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmbErrorHandling.Location = New System.Drawing.Point(127, 458)
        Me.cmbErrorHandling.Name = "cmbErrorHandling"
        Me.cmbErrorHandling.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbErrorHandling.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.cmbErrorHandling.Properties.Items.AddRange(New Object() {"Fail component", "Redirect row to error output", "Ignore failure"})
        Me.cmbErrorHandling.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.cmbErrorHandling.Size = New System.Drawing.Size(186, 20)
        Me.cmbErrorHandling.TabIndex = 40
        '
        'LabelControl7
        '
        Me.LabelControl7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl7.Location = New System.Drawing.Point(16, 461)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(105, 13)
        Me.LabelControl7.TabIndex = 41
        Me.LabelControl7.Text = "How to handle errors:"
        '
        'RefreshMetadataButton
        '
        Me.RefreshMetadataButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RefreshMetadataButton.Enabled = False
        Me.RefreshMetadataButton.Location = New System.Drawing.Point(369, 455)
        Me.RefreshMetadataButton.Name = "RefreshMetadataButton"
        Me.RefreshMetadataButton.Size = New System.Drawing.Size(157, 23)
        Me.RefreshMetadataButton.TabIndex = 42
        Me.RefreshMetadataButton.Text = "Refresh SalesForce Columns"
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(345, 146)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(83, 13)
        Me.LabelControl8.TabIndex = 43
        Me.LabelControl8.Text = "Assignment Rule:"
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(12, 172)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl9.TabIndex = 45
        Me.LabelControl9.Text = "Process Mode:"
        '
        'ProcessModeLookupEdit
        '
        Me.ProcessModeLookupEdit.Location = New System.Drawing.Point(109, 169)
        Me.ProcessModeLookupEdit.Name = "ProcessModeLookupEdit"
        Me.ProcessModeLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ProcessModeLookupEdit.Properties.NullText = ""
        Me.ProcessModeLookupEdit.Size = New System.Drawing.Size(62, 20)
        Me.ProcessModeLookupEdit.TabIndex = 46
        '
        'DeleteWarningLabel
        '
        Me.DeleteWarningLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.DeleteWarningLabel.ForeColor = System.Drawing.Color.DarkRed
        Me.DeleteWarningLabel.Location = New System.Drawing.Point(137, 495)
        Me.DeleteWarningLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.DeleteWarningLabel.Name = "DeleteWarningLabel"
        Me.DeleteWarningLabel.Size = New System.Drawing.Size(432, 50)
        Me.DeleteWarningLabel.TabIndex = 47
        Me.DeleteWarningLabel.Text = "Warning: " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Delete action will remove " & _
    "any SalesForce objects with matching identifiers." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Proceed with caution."
        Me.DeleteWarningLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.DeleteWarningLabel.Visible = False
        '
        'AssignmentRulesComboBoxEdit
        '
        Me.AssignmentRulesComboBoxEdit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AssignmentRulesComboBoxEdit.Enabled = False
        Me.AssignmentRulesComboBoxEdit.Location = New System.Drawing.Point(441, 143)
        Me.AssignmentRulesComboBoxEdit.Name = "AssignmentRulesComboBoxEdit"
        Me.AssignmentRulesComboBoxEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AssignmentRulesComboBoxEdit.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.AssignmentRulesComboBoxEdit.Size = New System.Drawing.Size(259, 20)
        Me.AssignmentRulesComboBoxEdit.TabIndex = 48
        '
        'UseLegacyOutputModeCheckBox
        '
        Me.UseLegacyOutputModeCheckBox.AutoSize = True
        Me.UseLegacyOutputModeCheckBox.Location = New System.Drawing.Point(478, 171)
        Me.UseLegacyOutputModeCheckBox.Name = "UseLegacyOutputModeCheckBox"
        Me.UseLegacyOutputModeCheckBox.Size = New System.Drawing.Size(147, 17)
        Me.UseLegacyOutputModeCheckBox.TabIndex = 49
        Me.UseLegacyOutputModeCheckBox.Text = "Use Legacy Output Mode"
        Me.UseLegacyOutputModeCheckBox.UseVisualStyleBackColor = True
        '
        'BulkConcurrencyModeLookupEdit
        '
        Me.BulkConcurrencyModeLookupEdit.Enabled = False
        Me.BulkConcurrencyModeLookupEdit.Location = New System.Drawing.Point(270, 170)
        Me.BulkConcurrencyModeLookupEdit.Name = "BulkConcurrencyModeLookupEdit"
        Me.BulkConcurrencyModeLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BulkConcurrencyModeLookupEdit.Properties.NullText = ""
        Me.BulkConcurrencyModeLookupEdit.Size = New System.Drawing.Size(64, 20)
        Me.BulkConcurrencyModeLookupEdit.TabIndex = 51
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(177, 173)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(87, 13)
        Me.LabelControl4.TabIndex = 50
        Me.LabelControl4.Text = "Bulk Concurrency:"
        '
        'MonitorBulkResultsCheckbox
        '
        Me.MonitorBulkResultsCheckbox.AutoSize = True
        Me.MonitorBulkResultsCheckbox.Location = New System.Drawing.Point(345, 171)
        Me.MonitorBulkResultsCheckbox.Name = "MonitorBulkResultsCheckbox"
        Me.MonitorBulkResultsCheckbox.Size = New System.Drawing.Size(127, 17)
        Me.MonitorBulkResultsCheckbox.TabIndex = 52
        Me.MonitorBulkResultsCheckbox.Tag = "Use this option if you want the component to send a bulk job batch and watch for " & _
    "the results to output the correct salesforce generated id's to the success output" & _
    "."
        Me.MonitorBulkResultsCheckbox.Text = "Wait For Bulk Results"
        Me.MonitorBulkResultsCheckbox.UseVisualStyleBackColor = True
        '
        'SalesForceDestinationForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(707, 564)
        Me.Controls.Add(Me.MonitorBulkResultsCheckbox)
        Me.Controls.Add(Me.BulkConcurrencyModeLookupEdit)
        Me.Controls.Add(Me.LabelControl4)
        Me.Controls.Add(Me.UseLegacyOutputModeCheckBox)
        Me.Controls.Add(Me.AssignmentRulesComboBoxEdit)
        Me.Controls.Add(Me.DeleteWarningLabel)
        Me.Controls.Add(Me.ProcessModeLookupEdit)
        Me.Controls.Add(Me.LabelControl9)
        Me.Controls.Add(Me.LabelControl8)
        Me.Controls.Add(Me.RefreshMetadataButton)
        Me.Controls.Add(Me.LabelControl7)
        Me.Controls.Add(Me.cmbErrorHandling)
        Me.Controls.Add(Me.UpsertExternalIDCombobox)
        Me.Controls.Add(Me.LabelControl6)
        Me.Controls.Add(Me.ActionLookupEdit)
        Me.Controls.Add(Me.LabelControl5)
        Me.Controls.Add(Me.BatchSizeLabel)
        Me.Controls.Add(Me.BatchSizeTextbox)
        Me.Controls.Add(Me.LabelControl3)
        Me.Controls.Add(Me.btnCancelButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.ConnectionComboBox)
        Me.Controls.Add(Me.ObjectComboBox)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.LabelControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(675, 520)
        Me.Name = "SalesForceDestinationForm"
        Me.Text = "TF - SalesForce.com Destination"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.LabelControl1, 0)
        Me.Controls.SetChildIndex(Me.GroupControl1, 0)
        Me.Controls.SetChildIndex(Me.ObjectComboBox, 0)
        Me.Controls.SetChildIndex(Me.ConnectionComboBox, 0)
        Me.Controls.SetChildIndex(Me.LabelControl2, 0)
        Me.Controls.SetChildIndex(Me.SaveButton, 0)
        Me.Controls.SetChildIndex(Me.btnCancelButton, 0)
        Me.Controls.SetChildIndex(Me.LabelControl3, 0)
        Me.Controls.SetChildIndex(Me.BatchSizeTextbox, 0)
        Me.Controls.SetChildIndex(Me.BatchSizeLabel, 0)
        Me.Controls.SetChildIndex(Me.LabelControl5, 0)
        Me.Controls.SetChildIndex(Me.ActionLookupEdit, 0)
        Me.Controls.SetChildIndex(Me.LabelControl6, 0)
        Me.Controls.SetChildIndex(Me.UpsertExternalIDCombobox, 0)
        Me.Controls.SetChildIndex(Me.cmbErrorHandling, 0)
        Me.Controls.SetChildIndex(Me.LabelControl7, 0)
        Me.Controls.SetChildIndex(Me.RefreshMetadataButton, 0)
        Me.Controls.SetChildIndex(Me.LabelControl8, 0)
        Me.Controls.SetChildIndex(Me.LabelControl9, 0)
        Me.Controls.SetChildIndex(Me.ProcessModeLookupEdit, 0)
        Me.Controls.SetChildIndex(Me.DeleteWarningLabel, 0)
        Me.Controls.SetChildIndex(Me.AssignmentRulesComboBoxEdit, 0)
        Me.Controls.SetChildIndex(Me.UseLegacyOutputModeCheckBox, 0)
        Me.Controls.SetChildIndex(Me.LabelControl4, 0)
        Me.Controls.SetChildIndex(Me.BulkConcurrencyModeLookupEdit, 0)
        Me.Controls.SetChildIndex(Me.MonitorBulkResultsCheckbox, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ObjectComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConnectionComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InputColumnsLookupEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DestinationColumnsLookupEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnExternalIDComboBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BatchSizeTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UpsertExternalIDCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbErrorHandling.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProcessModeLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssignmentRulesComboBoxEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BulkConcurrencyModeLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ObjectComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ConnectionComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnCancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents InputColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DestinationColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents InputColumnsLookupEdit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents DestinationColumnsLookupEdit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BatchSizeTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BatchSizeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ActionLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UpsertExternalIDCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cmbErrorHandling As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RefreshMetadataButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProcessModeLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents RelationshipNameColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ReferenceObjectColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ExternalIDColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColumnExternalIDComboBox As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents DeleteWarningLabel As Windows.Forms.Label
    Friend WithEvents AssignmentRulesComboBoxEdit As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents UseLegacyOutputModeCheckBox As Windows.Forms.CheckBox
    Friend WithEvents BulkConcurrencyModeLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MonitorBulkResultsCheckbox As Windows.Forms.CheckBox
End Class
End Namespace
