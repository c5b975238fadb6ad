Namespace AdvancedLookupTransform.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedLookupForm
    Inherits ZENMEFEN.TaskFactory.UI.BaseForm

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdvancedLookupForm))
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColumnActionColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColumnActionLookUpEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.ColumnAliasColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NameColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DataTypeGridLookupEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.ColumnActionCombobox = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.DtsMappingSurfaceControl1 = New Microsoft.DataTransformationServices.Design.DtsMappingSurfaceControl()
        Me.ConnectionManagerCombobox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.SyntaxDocument1 = New Alsing.SourceCode.SyntaxDocument(Me.components)
        Me.CancelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.OKButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.RefreshCacheButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.NonMatchedRowsComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnActionLookUpEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataTypeGridLookupEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnActionCombobox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.ConnectionManagerCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NonMatchedRowsComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(749, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 557)
        Me.HelpPanel.Size = New System.Drawing.Size(749, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(3189, 4)
        '
        'GroupControl2
        '
        Me.GroupControl2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl2.Controls.Add(Me.GridControl1)
        Me.GroupControl2.Enabled = False
        Me.GroupControl2.Location = New System.Drawing.Point(13, 350)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(726, 170)
        Me.GroupControl2.TabIndex = 5
        Me.GroupControl2.Text = "Output Columns (Defined in Cache Connection Manager)"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(2, 22)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.DataTypeGridLookupEdit, Me.ColumnActionCombobox, Me.ColumnActionLookUpEdit})
        Me.GridControl1.Size = New System.Drawing.Size(722, 146)
        Me.GridControl1.TabIndex = 1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColumnActionColumn, Me.ColumnAliasColumn, Me.NameColumn})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsCustomization.AllowColumnMoving = False
        Me.GridView1.OptionsCustomization.AllowFilter = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsCustomization.AllowQuickHideColumns = False
        Me.GridView1.OptionsCustomization.AllowSort = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'ColumnActionColumn
        '
        Me.ColumnActionColumn.Caption = "Column Action"
        Me.ColumnActionColumn.ColumnEdit = Me.ColumnActionLookUpEdit
        Me.ColumnActionColumn.FieldName = "ColumnAction"
        Me.ColumnActionColumn.Name = "ColumnActionColumn"
        Me.ColumnActionColumn.Visible = True
        Me.ColumnActionColumn.VisibleIndex = 0
        Me.ColumnActionColumn.Width = 200
        '
        'ColumnActionLookUpEdit
        '
        Me.ColumnActionLookUpEdit.AutoHeight = False
        Me.ColumnActionLookUpEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColumnActionLookUpEdit.Name = "ColumnActionLookUpEdit"
        Me.ColumnActionLookUpEdit.NullText = "Add New Output"
        '
        'ColumnAliasColumn
        '
        Me.ColumnAliasColumn.Caption = "Column Alias"
        Me.ColumnAliasColumn.FieldName = "ColumnAlias"
        Me.ColumnAliasColumn.Name = "ColumnAliasColumn"
        Me.ColumnAliasColumn.Visible = True
        Me.ColumnAliasColumn.VisibleIndex = 1
        Me.ColumnAliasColumn.Width = 200
        '
        'NameColumn
        '
        Me.NameColumn.Caption = "Column Name"
        Me.NameColumn.FieldName = "ColumnName"
        Me.NameColumn.Name = "NameColumn"
        Me.NameColumn.OptionsColumn.ReadOnly = True
        Me.NameColumn.Visible = True
        Me.NameColumn.VisibleIndex = 2
        Me.NameColumn.Width = 175
        '
        'DataTypeGridLookupEdit
        '
        Me.DataTypeGridLookupEdit.AutoHeight = False
        Me.DataTypeGridLookupEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DataTypeGridLookupEdit.Name = "DataTypeGridLookupEdit"
        Me.DataTypeGridLookupEdit.NullText = "[Select DataType]"
        '
        'ColumnActionCombobox
        '
        Me.ColumnActionCombobox.AutoHeight = False
        Me.ColumnActionCombobox.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColumnActionCombobox.Name = "ColumnActionCombobox"
        '
        'GroupControl1
        '
        Me.GroupControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl1.Controls.Add(Me.DtsMappingSurfaceControl1)
        Me.GroupControl1.Enabled = False
        Me.GroupControl1.Location = New System.Drawing.Point(12, 91)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(727, 227)
        Me.GroupControl1.TabIndex = 4
        Me.GroupControl1.Text = "Map Input Columns To Cache Input Parameters"
        '
        'DtsMappingSurfaceControl1
        '
        Me.DtsMappingSurfaceControl1.ConnectorStyle = Microsoft.DataWarehouse.Controls.MappingSurfaceControl.MappingConnectorStyle.Bezier
        Me.DtsMappingSurfaceControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DtsMappingSurfaceControl1.EdgeDirectednessStyle = Microsoft.DataWarehouse.Controls.MappingSurfaceControl.EdgeDirectedness.Undirected
        Me.DtsMappingSurfaceControl1.IsConnectionSelectable = True
        Me.DtsMappingSurfaceControl1.Location = New System.Drawing.Point(2, 22)
        Me.DtsMappingSurfaceControl1.Name = "DtsMappingSurfaceControl1"
        Me.DtsMappingSurfaceControl1.Size = New System.Drawing.Size(723, 203)
        Me.DtsMappingSurfaceControl1.TabIndex = 0
        Me.DtsMappingSurfaceControl1.TwoTables = False
        '
        'ConnectionManagerCombobox
        '
        Me.ConnectionManagerCombobox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConnectionManagerCombobox.Location = New System.Drawing.Point(187, 65)
        Me.ConnectionManagerCombobox.Name = "ConnectionManagerCombobox"
        Me.ConnectionManagerCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ConnectionManagerCombobox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.ConnectionManagerCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ConnectionManagerCombobox.Size = New System.Drawing.Size(550, 20)
        Me.ConnectionManagerCombobox.TabIndex = 2
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(13, 68)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(168, 13)
        Me.LabelControl2.TabIndex = 1
        Me.LabelControl2.Text = "Select Cache Connection Manager:"
        '
        'SyntaxDocument1
        '
        Me.SyntaxDocument1.Lines = New String() {""}
        Me.SyntaxDocument1.MaxUndoBufferSize = 1000
        Me.SyntaxDocument1.Modified = False
        Me.SyntaxDocument1.UndoStep = 0
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(662, 526)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 22
        Me.CancelButton.Text = "&Cancel"
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.Location = New System.Drawing.Point(581, 526)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 23
        Me.OKButton.Text = "&OK"
        '
        'RefreshCacheButton
        '
        Me.RefreshCacheButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RefreshCacheButton.Location = New System.Drawing.Point(16, 526)
        Me.RefreshCacheButton.Name = "RefreshCacheButton"
        Me.RefreshCacheButton.Size = New System.Drawing.Size(167, 23)
        Me.RefreshCacheButton.TabIndex = 24
        Me.RefreshCacheButton.Text = "Refresh Columns From Cache"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(12, 327)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(216, 13)
        Me.LabelControl1.TabIndex = 25
        Me.LabelControl1.Text = "What Should Happen To Non-Matched Rows:"
        '
        'NonMatchedRowsComboBox
        '
        Me.NonMatchedRowsComboBox.Location = New System.Drawing.Point(234, 324)
        Me.NonMatchedRowsComboBox.Name = "NonMatchedRowsComboBox"
        Me.NonMatchedRowsComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.NonMatchedRowsComboBox.Properties.Items.AddRange(New Object() {"Fail Component", "Redirect Row To Non-Matched Output", "Output Null Values To Matched Output"})
        Me.NonMatchedRowsComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.NonMatchedRowsComboBox.Size = New System.Drawing.Size(503, 20)
        Me.NonMatchedRowsComboBox.TabIndex = 26
        '
        'AdvancedLookupForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(749, 631)
        Me.Controls.Add(Me.NonMatchedRowsComboBox)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.GroupControl2)
        Me.Controls.Add(Me.RefreshCacheButton)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.ConnectionManagerCombobox)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.CancelButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(750, 650)
        Me.Name = "AdvancedLookupForm"
        Me.Text = "Advanced Lookup Form"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.CancelButton, 0)
        Me.Controls.SetChildIndex(Me.LabelControl2, 0)
        Me.Controls.SetChildIndex(Me.ConnectionManagerCombobox, 0)
        Me.Controls.SetChildIndex(Me.OKButton, 0)
        Me.Controls.SetChildIndex(Me.GroupControl1, 0)
        Me.Controls.SetChildIndex(Me.RefreshCacheButton, 0)
        Me.Controls.SetChildIndex(Me.GroupControl2, 0)
        Me.Controls.SetChildIndex(Me.LabelControl1, 0)
        Me.Controls.SetChildIndex(Me.NonMatchedRowsComboBox, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnActionLookUpEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataTypeGridLookupEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnActionCombobox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.ConnectionManagerCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NonMatchedRowsComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OKButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ConnectionManagerCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SyntaxDocument1 As Alsing.SourceCode.SyntaxDocument
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColumnActionColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColumnActionLookUpEdit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents ColumnAliasColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents NameColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DataTypeGridLookupEdit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents ColumnActionCombobox As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DtsMappingSurfaceControl1 As Microsoft.DataTransformationServices.Design.DtsMappingSurfaceControl
    Friend WithEvents RefreshCacheButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NonMatchedRowsComboBox As DevExpress.XtraEditors.ComboBoxEdit
End Class
End Namespace
