Namespace SharepointDestination.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SharepointDestinationForm
    Inherits ZENMEFEN.TaskFactory.MappedColumnsBaseForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SharepointDestinationForm))
        Me.ObjectComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ConnectionComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.InputColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.InputColumnsLookupEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.DestinationColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DestinationColumnsLookupEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.btnCancelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.BatchSizeTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.ActionLookupEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.cmbErrorHandling = New DevExpress.XtraEditors.ComboBoxEdit()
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
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BatchSizeTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbErrorHandling.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(634, 59)
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        Me.TaskDescriptionLabel.Size = New System.Drawing.Size(0, 13)
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 449)
        Me.HelpPanel.Size = New System.Drawing.Size(634, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(910, 5)
        '
        'ObjectComboBox
        '
        Me.ObjectComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ObjectComboBox.Location = New System.Drawing.Point(109, 91)
        Me.ObjectComboBox.Name = "ObjectComboBox"
        Me.ObjectComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ObjectComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ObjectComboBox.Size = New System.Drawing.Size(518, 20)
        Me.ObjectComboBox.TabIndex = 2
        '
        'ConnectionComboBox
        '
        Me.ConnectionComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConnectionComboBox.Location = New System.Drawing.Point(109, 65)
        Me.ConnectionComboBox.Name = "ConnectionComboBox"
        Me.ConnectionComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ConnectionComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ConnectionComboBox.Size = New System.Drawing.Size(518, 20)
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
        Me.GroupControl1.Location = New System.Drawing.Point(12, 169)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(615, 239)
        Me.GroupControl1.TabIndex = 5
        Me.GroupControl1.Text = "Map Sharepoint Destination Columns"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(2, 22)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.InputColumnsLookupEdit, Me.DestinationColumnsLookupEdit})
        Me.GridControl1.Size = New System.Drawing.Size(611, 215)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1, Me.GridView2})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.InputColumn, Me.DestinationColumn})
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
        'DestinationColumnsLookupEdit
        '
        Me.DestinationColumnsLookupEdit.AutoHeight = False
        Me.DestinationColumnsLookupEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DestinationColumnsLookupEdit.Name = "DestinationColumnsLookupEdit"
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
        Me.LabelControl2.Size = New System.Drawing.Size(77, 13)
        Me.LabelControl2.TabIndex = 4
        Me.LabelControl2.Text = "Destination List:"
        '
        'btnCancelButton
        '
        Me.btnCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelButton.Location = New System.Drawing.Point(552, 414)
        Me.btnCancelButton.Name = "btnCancelButton"
        Me.btnCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelButton.TabIndex = 23
        Me.btnCancelButton.Text = "&Cancel"
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveButton.Location = New System.Drawing.Point(471, 414)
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
        Me.BatchSizeTextbox.Size = New System.Drawing.Size(77, 20)
        Me.BatchSizeTextbox.TabIndex = 25
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(193, 146)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(93, 13)
        Me.LabelControl4.TabIndex = 26
        Me.LabelControl4.Text = "Must be 200 or less"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(12, 120)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(34, 13)
        Me.LabelControl5.TabIndex = 27
        Me.LabelControl5.Text = "Action:"
        '
        'ActionLookupEdit
        '
        Me.ActionLookupEdit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ActionLookupEdit.Location = New System.Drawing.Point(109, 117)
        Me.ActionLookupEdit.Name = "ActionLookupEdit"
        Me.ActionLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ActionLookupEdit.Properties.NullText = ""
        Me.ActionLookupEdit.Size = New System.Drawing.Size(518, 20)
        Me.ActionLookupEdit.TabIndex = 28
        '
        'LabelControl7
        '
        Me.LabelControl7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl7.Location = New System.Drawing.Point(12, 417)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(105, 13)
        Me.LabelControl7.TabIndex = 43
        Me.LabelControl7.Text = "How to handle errors:"
        '
        'cmbErrorHandling
        '
        Me.cmbErrorHandling.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmbErrorHandling.Location = New System.Drawing.Point(123, 414)
        Me.cmbErrorHandling.Name = "cmbErrorHandling"
        Me.cmbErrorHandling.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbErrorHandling.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.cmbErrorHandling.Properties.Items.AddRange(New Object() {"Fail component", "Redirect row to error output", "Ignore failure"})
        Me.cmbErrorHandling.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cmbErrorHandling.Size = New System.Drawing.Size(186, 20)
        Me.cmbErrorHandling.TabIndex = 42
        '
        'SharepointDestinationForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(634, 523)
        Me.Controls.Add(Me.LabelControl7)
        Me.Controls.Add(Me.cmbErrorHandling)
        Me.Controls.Add(Me.ActionLookupEdit)
        Me.Controls.Add(Me.LabelControl5)
        Me.Controls.Add(Me.LabelControl4)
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
        Me.MinimumSize = New System.Drawing.Size(550, 550)
        Me.Name = "SharepointDestinationForm"
        Me.Text = "TF - Sharepoint Destination"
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
        Me.Controls.SetChildIndex(Me.LabelControl4, 0)
        Me.Controls.SetChildIndex(Me.LabelControl5, 0)
        Me.Controls.SetChildIndex(Me.ActionLookupEdit, 0)
        Me.Controls.SetChildIndex(Me.cmbErrorHandling, 0)
        Me.Controls.SetChildIndex(Me.LabelControl7, 0)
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
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BatchSizeTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbErrorHandling.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ActionLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cmbErrorHandling As DevExpress.XtraEditors.ComboBoxEdit

End Class
End Namespace
