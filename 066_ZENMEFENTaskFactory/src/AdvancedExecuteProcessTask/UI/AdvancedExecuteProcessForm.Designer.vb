Namespace AdvancedExecuteProcessTask.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedExecuteProcessForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdvancedExecuteProcessForm))
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.StepNameColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.StepCommandColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemButtonEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.StepOrderColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SuccessExitCodeColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.CommandTimeoutColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.ExpressionsButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.FailTaskCheckbox = New System.Windows.Forms.CheckBox()
        Me.StepDescriptionTextbox = New DevExpress.XtraEditors.MemoEdit()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.CommonToolbar1 = New ZENMEFEN.TaskFactory.CommonToolbar()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        CType(Me.PanelControl1,System.ComponentModel.ISupportInitialize).BeginInit
        Me.PanelControl1.SuspendLayout
        CType(Me.IconPictureBox,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.GridControl1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.GridView1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.RepositoryItemButtonEdit1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.RepositoryItemTextEdit1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.RepositoryItemTextEdit2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.StepDescriptionTextbox.Properties,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.XtraTabControl1,System.ComponentModel.ISupportInitialize).BeginInit
        Me.XtraTabControl1.SuspendLayout
        Me.XtraTabPage1.SuspendLayout
        Me.SuspendLayout
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = true
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = false
        Me.PanelControl1.Size = New System.Drawing.Size(701, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = true
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 454)
        Me.HelpPanel.Size = New System.Drawing.Size(701, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(641, 5)
        '
        'GridControl1
        '
        Me.GridControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.GridControl1.EmbeddedNavigator.Buttons.CancelEdit.Visible = false
        Me.GridControl1.EmbeddedNavigator.Buttons.Edit.Visible = false
        Me.GridControl1.EmbeddedNavigator.Buttons.EndEdit.Visible = false
        Me.GridControl1.EmbeddedNavigator.Buttons.First.Visible = false
        Me.GridControl1.EmbeddedNavigator.Buttons.Last.Visible = false
        Me.GridControl1.EmbeddedNavigator.Buttons.Next.Visible = false
        Me.GridControl1.EmbeddedNavigator.Buttons.NextPage.Visible = false
        Me.GridControl1.EmbeddedNavigator.Buttons.Prev.Visible = false
        Me.GridControl1.EmbeddedNavigator.Buttons.PrevPage.Visible = false
        Me.GridControl1.EmbeddedNavigator.TextLocation = DevExpress.XtraEditors.NavigatorButtonsTextLocation.None
        Me.GridControl1.Location = New System.Drawing.Point(3, 31)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemButtonEdit1, Me.RepositoryItemTextEdit1, Me.RepositoryItemTextEdit2})
        Me.GridControl1.Size = New System.Drawing.Size(667, 210)
        Me.GridControl1.TabIndex = 21
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.StepNameColumn, Me.StepCommandColumn, Me.StepOrderColumn, Me.SuccessExitCodeColumn, Me.CommandTimeoutColumn})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsCustomization.AllowColumnMoving = false
        Me.GridView1.OptionsCustomization.AllowFilter = false
        Me.GridView1.OptionsCustomization.AllowGroup = false
        Me.GridView1.OptionsCustomization.AllowQuickHideColumns = false
        Me.GridView1.OptionsCustomization.AllowSort = false
        Me.GridView1.OptionsView.ShowGroupPanel = false
        Me.GridView1.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.GridView1.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.StepOrderColumn, DevExpress.Data.ColumnSortOrder.Ascending)})
        '
        'StepNameColumn
        '
        Me.StepNameColumn.Caption = "Name"
        Me.StepNameColumn.FieldName = "StepName"
        Me.StepNameColumn.Name = "StepNameColumn"
        Me.StepNameColumn.Visible = true
        Me.StepNameColumn.VisibleIndex = 0
        Me.StepNameColumn.Width = 112
        '
        'StepCommandColumn
        '
        Me.StepCommandColumn.Caption = "Command"
        Me.StepCommandColumn.ColumnEdit = Me.RepositoryItemButtonEdit1
        Me.StepCommandColumn.FieldName = "StepCommand"
        Me.StepCommandColumn.Name = "StepCommandColumn"
        Me.StepCommandColumn.OptionsColumn.ReadOnly = true
        Me.StepCommandColumn.Visible = true
        Me.StepCommandColumn.VisibleIndex = 1
        Me.StepCommandColumn.Width = 464
        '
        'RepositoryItemButtonEdit1
        '
        Me.RepositoryItemButtonEdit1.AutoHeight = false
        Me.RepositoryItemButtonEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.RepositoryItemButtonEdit1.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
        Me.RepositoryItemButtonEdit1.Name = "RepositoryItemButtonEdit1"
        '
        'StepOrderColumn
        '
        Me.StepOrderColumn.Caption = "Order"
        Me.StepOrderColumn.FieldName = "StepOrder"
        Me.StepOrderColumn.Name = "StepOrderColumn"
        Me.StepOrderColumn.SortMode = DevExpress.XtraGrid.ColumnSortMode.Value
        Me.StepOrderColumn.Width = 20
        '
        'SuccessExitCodeColumn
        '
        Me.SuccessExitCodeColumn.Caption = "Success Exit Code"
        Me.SuccessExitCodeColumn.ColumnEdit = Me.RepositoryItemTextEdit1
        Me.SuccessExitCodeColumn.FieldName = "SuccessExitCode"
        Me.SuccessExitCodeColumn.Name = "SuccessExitCodeColumn"
        Me.SuccessExitCodeColumn.Visible = true
        Me.SuccessExitCodeColumn.VisibleIndex = 2
        Me.SuccessExitCodeColumn.Width = 118
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AutoHeight = false
        Me.RepositoryItemTextEdit1.Mask.EditMask = "##"
        Me.RepositoryItemTextEdit1.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'CommandTimeoutColumn
        '
        Me.CommandTimeoutColumn.Caption = "Timeout"
        Me.CommandTimeoutColumn.ColumnEdit = Me.RepositoryItemTextEdit2
        Me.CommandTimeoutColumn.FieldName = "CommandTimeout"
        Me.CommandTimeoutColumn.Name = "CommandTimeoutColumn"
        Me.CommandTimeoutColumn.Visible = true
        Me.CommandTimeoutColumn.VisibleIndex = 3
        '
        'RepositoryItemTextEdit2
        '
        Me.RepositoryItemTextEdit2.AutoHeight = false
        Me.RepositoryItemTextEdit2.Mask.EditMask = "##"
        Me.RepositoryItemTextEdit2.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.RepositoryItemTextEdit2.Name = "RepositoryItemTextEdit2"
        '
        'ExpressionsButton
        '
        Me.ExpressionsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.ExpressionsButton.Location = New System.Drawing.Point(12, 424)
        Me.ExpressionsButton.Name = "ExpressionsButton"
        Me.ExpressionsButton.Size = New System.Drawing.Size(75, 23)
        Me.ExpressionsButton.TabIndex = 22
        Me.ExpressionsButton.Text = "&Expressions"
        '
        'SimpleButton1
        '
        Me.SimpleButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.SimpleButton1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.SimpleButton1.Location = New System.Drawing.Point(612, 425)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(75, 23)
        Me.SimpleButton1.TabIndex = 24
        Me.SimpleButton1.Text = "&Cancel"
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.SaveButton.Location = New System.Drawing.Point(531, 425)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 23
        Me.SaveButton.Text = "&OK"
        '
        'FailTaskCheckbox
        '
        Me.FailTaskCheckbox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.FailTaskCheckbox.AutoSize = true
        Me.FailTaskCheckbox.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.FailTaskCheckbox.Location = New System.Drawing.Point(476, 246)
        Me.FailTaskCheckbox.Name = "FailTaskCheckbox"
        Me.FailTaskCheckbox.Size = New System.Drawing.Size(193, 17)
        Me.FailTaskCheckbox.TabIndex = 27
        Me.FailTaskCheckbox.Text = "Fail task if any step is unsuccessful"
        Me.FailTaskCheckbox.UseVisualStyleBackColor = true
        '
        'StepDescriptionTextbox
        '
        Me.StepDescriptionTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.StepDescriptionTextbox.Location = New System.Drawing.Point(2, 266)
        Me.StepDescriptionTextbox.Name = "StepDescriptionTextbox"
        Me.StepDescriptionTextbox.Properties.ReadOnly = true
        Me.StepDescriptionTextbox.Size = New System.Drawing.Size(667, 57)
        Me.StepDescriptionTextbox.TabIndex = 28
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.XtraTabControl1.Location = New System.Drawing.Point(12, 65)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(680, 354)
        Me.XtraTabControl1.TabIndex = 29
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.LabelControl1)
        Me.XtraTabPage1.Controls.Add(Me.FailTaskCheckbox)
        Me.XtraTabPage1.Controls.Add(Me.CommonToolbar1)
        Me.XtraTabPage1.Controls.Add(Me.GridControl1)
        Me.XtraTabPage1.Controls.Add(Me.StepDescriptionTextbox)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(673, 326)
        Me.XtraTabPage1.Text = "Steps"
        '
        'LabelControl1
        '
        Me.LabelControl1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.LabelControl1.Location = New System.Drawing.Point(3, 247)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(82, 13)
        Me.LabelControl1.TabIndex = 30
        Me.LabelControl1.Text = "Step Description:"
        '
        'CommonToolbar1
        '
        Me.CommonToolbar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.CommonToolbar1.BackColor = System.Drawing.Color.Transparent
        Me.CommonToolbar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.CommonToolbar1.Location = New System.Drawing.Point(3, 3)
        Me.CommonToolbar1.Name = "CommonToolbar1"
        Me.CommonToolbar1.ShowCopy = false
        Me.CommonToolbar1.ShowCut = false
        Me.CommonToolbar1.ShowDelete = true
        Me.CommonToolbar1.ShowEdit = true
        Me.CommonToolbar1.ShowFontMinus = false
        Me.CommonToolbar1.ShowFontPlus = false
        Me.CommonToolbar1.ShowMoveDown = true
        Me.CommonToolbar1.ShowMoveUp = true
        Me.CommonToolbar1.ShowNew = true
        Me.CommonToolbar1.ShowPaste = false
        Me.CommonToolbar1.ShowRedo = false
        Me.CommonToolbar1.ShowUndo = false
        Me.CommonToolbar1.Size = New System.Drawing.Size(667, 23)
        Me.CommonToolbar1.TabIndex = 29
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.PageVisible = false
        Me.XtraTabPage2.Size = New System.Drawing.Size(673, 326)
        Me.XtraTabPage2.Text = "Advanced"
        '
        'AdvancedExecuteProcessForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(701, 528)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.ExpressionsButton)
        Me.Controls.Add(Me.SimpleButton1)
        Me.Controls.Add(Me.SaveButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(590, 520)
        Me.Name = "AdvancedExecuteProcessForm"
        Me.Text = "TF - Advanced Execute Process"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.SaveButton, 0)
        Me.Controls.SetChildIndex(Me.SimpleButton1, 0)
        Me.Controls.SetChildIndex(Me.ExpressionsButton, 0)
        Me.Controls.SetChildIndex(Me.XtraTabControl1, 0)
        CType(Me.PanelControl1,System.ComponentModel.ISupportInitialize).EndInit
        Me.PanelControl1.ResumeLayout(false)
        Me.PanelControl1.PerformLayout
        CType(Me.IconPictureBox,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.GridControl1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.GridView1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.RepositoryItemButtonEdit1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.RepositoryItemTextEdit1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.RepositoryItemTextEdit2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.StepDescriptionTextbox.Properties,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.XtraTabControl1,System.ComponentModel.ISupportInitialize).EndInit
        Me.XtraTabControl1.ResumeLayout(false)
        Me.XtraTabPage1.ResumeLayout(false)
        Me.XtraTabPage1.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ExpressionsButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StepNameColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StepCommandColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StepOrderColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemButtonEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents SuccessExitCodeColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents FailTaskCheckbox As System.Windows.Forms.CheckBox
    Friend WithEvents StepDescriptionTextbox As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents CommandTimeoutColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemTextEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents CommonToolbar1 As ZENMEFEN.TaskFactory.CommonToolbar
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl

End Class
End Namespace
