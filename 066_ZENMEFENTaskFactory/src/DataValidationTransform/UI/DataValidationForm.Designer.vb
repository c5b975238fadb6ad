Namespace DataValidationTransform.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataValidationForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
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
        Dim SerializableAppearanceObject1 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject2 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject3 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataValidationForm))
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColumnNameColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Expression = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.AddRemoveColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemGridLookUpEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemGridLookUpEdit()
        Me.RepositoryItemGridLookUpEdit1View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.RepositoryItemAddButton = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.RepositoryItemEditButton = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.CultureInvariantCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.SingleLineCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.MultilineCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.IgnoreWhiteSpaceCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.IgnoreCaseCheckbox = New DevExpress.XtraEditors.CheckEdit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemGridLookUpEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemGridLookUpEdit1View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemAddButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemEditButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        Me.XtraTabPage2.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.CultureInvariantCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SingleLineCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MultilineCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IgnoreWhiteSpaceCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IgnoreCaseCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(656, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 421)
        Me.HelpPanel.Size = New System.Drawing.Size(656, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(806, 5)
        '
        'GridControl1
        '
        Me.GridControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl1.Location = New System.Drawing.Point(3, 1)
        Me.GridControl1.LookAndFeel.SkinName = "Black"
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemGridLookUpEdit1, Me.RepositoryItemCheckEdit1, Me.RepositoryItemAddButton, Me.RepositoryItemEditButton})
        Me.GridControl1.Size = New System.Drawing.Size(617, 285)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.Tag = "Click the + button to add validation to a column"
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColumnNameColumn, Me.Expression, Me.AddRemoveColumn})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsCustomization.AllowColumnMoving = False
        Me.GridView1.OptionsCustomization.AllowFilter = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'ColumnNameColumn
        '
        Me.ColumnNameColumn.Caption = "Column"
        Me.ColumnNameColumn.FieldName = "ColumnName"
        Me.ColumnNameColumn.Name = "ColumnNameColumn"
        Me.ColumnNameColumn.OptionsColumn.AllowEdit = False
        Me.ColumnNameColumn.OptionsColumn.ReadOnly = True
        Me.ColumnNameColumn.Visible = True
        Me.ColumnNameColumn.VisibleIndex = 0
        Me.ColumnNameColumn.Width = 166
        '
        'Expression
        '
        Me.Expression.Caption = "Expression"
        Me.Expression.FieldName = "ExpressionName"
        Me.Expression.Name = "Expression"
        Me.Expression.OptionsColumn.AllowEdit = False
        Me.Expression.Visible = True
        Me.Expression.VisibleIndex = 1
        Me.Expression.Width = 166
        '
        'AddRemoveColumn
        '
        Me.AddRemoveColumn.Name = "AddRemoveColumn"
        Me.AddRemoveColumn.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.AddRemoveColumn.Visible = True
        Me.AddRemoveColumn.VisibleIndex = 2
        Me.AddRemoveColumn.Width = 50
        '
        'RepositoryItemGridLookUpEdit1
        '
        Me.RepositoryItemGridLookUpEdit1.AutoHeight = False
        Me.RepositoryItemGridLookUpEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemGridLookUpEdit1.DisplayMember = "ColumnName"
        Me.RepositoryItemGridLookUpEdit1.Name = "RepositoryItemGridLookUpEdit1"
        Me.RepositoryItemGridLookUpEdit1.View = Me.RepositoryItemGridLookUpEdit1View
        '
        'RepositoryItemGridLookUpEdit1View
        '
        Me.RepositoryItemGridLookUpEdit1View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.RepositoryItemGridLookUpEdit1View.Name = "RepositoryItemGridLookUpEdit1View"
        Me.RepositoryItemGridLookUpEdit1View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.RepositoryItemGridLookUpEdit1View.OptionsView.ShowGroupPanel = False
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        '
        'RepositoryItemAddButton
        '
        Me.RepositoryItemAddButton.AutoHeight = False
        Me.RepositoryItemAddButton.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus, "", -1, True, True, True, DevExpress.XtraEditors.ImageLocation.MiddleCenter, Nothing, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject1, "Add New Expression For This Column", Nothing, Nothing, False)})
        Me.RepositoryItemAddButton.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.RepositoryItemAddButton.Name = "RepositoryItemAddButton"
        Me.RepositoryItemAddButton.Tag = "Click the + button to add validation to a column"
        Me.RepositoryItemAddButton.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'RepositoryItemEditButton
        '
        Me.RepositoryItemEditButton.AutoHeight = False
        Me.RepositoryItemEditButton.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete, "", -1, True, True, True, DevExpress.XtraEditors.ImageLocation.MiddleCenter, Nothing, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject2, "Remove Expression For This Column", Nothing, Nothing, False), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis, "", -1, True, True, True, DevExpress.XtraEditors.ImageLocation.MiddleCenter, Nothing, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject3, "Edit Expression For This Column", Nothing, Nothing, False)})
        Me.RepositoryItemEditButton.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.RepositoryItemEditButton.Name = "RepositoryItemEditButton"
        Me.RepositoryItemEditButton.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveButton.Location = New System.Drawing.Point(485, 390)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 1
        Me.SaveButton.Text = "&OK"
        '
        'btnCancelButton
        '
        Me.btnCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelButton.Location = New System.Drawing.Point(566, 390)
        Me.btnCancelButton.Name = "btnCancelButton"
        Me.btnCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelButton.TabIndex = 2
        Me.btnCancelButton.Text = "&Cancel"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XtraTabControl1.Location = New System.Drawing.Point(12, 65)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(632, 319)
        Me.XtraTabControl1.TabIndex = 0
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2})
        Me.XtraTabControl1.Tag = "Click the + button to add validation to a column"
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.GridControl1)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(625, 291)
        Me.XtraTabPage1.Text = "Input Columns / Expressions"
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.GroupControl1)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(625, 291)
        Me.XtraTabPage2.Text = "Options"
        '
        'GroupControl1
        '
        Me.GroupControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.CultureInvariantCheckbox)
        Me.GroupControl1.Controls.Add(Me.SingleLineCheckbox)
        Me.GroupControl1.Controls.Add(Me.MultilineCheckbox)
        Me.GroupControl1.Controls.Add(Me.IgnoreWhiteSpaceCheckbox)
        Me.GroupControl1.Controls.Add(Me.IgnoreCaseCheckbox)
        Me.GroupControl1.Location = New System.Drawing.Point(4, 4)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(701, 268)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "Regular Expression Options"
        '
        'CultureInvariantCheckbox
        '
        Me.CultureInvariantCheckbox.EditValue = True
        Me.CultureInvariantCheckbox.Location = New System.Drawing.Point(5, 71)
        Me.CultureInvariantCheckbox.Name = "CultureInvariantCheckbox"
        Me.CultureInvariantCheckbox.Properties.Caption = "Culture Invariant. Specifies that cultural differences in language are ignored. "
        Me.CultureInvariantCheckbox.Size = New System.Drawing.Size(509, 18)
        Me.CultureInvariantCheckbox.TabIndex = 4
        '
        'SingleLineCheckbox
        '
        Me.SingleLineCheckbox.Location = New System.Drawing.Point(5, 132)
        Me.SingleLineCheckbox.Name = "SingleLineCheckbox"
        Me.SingleLineCheckbox.Properties.Appearance.Options.UseTextOptions = True
        Me.SingleLineCheckbox.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.SingleLineCheckbox.Properties.Caption = "Singleline. Changes the meaning of the dot (.) so it matches every character (inst" &
            "ead of every character except \n). "
        Me.SingleLineCheckbox.Size = New System.Drawing.Size(509, 31)
        Me.SingleLineCheckbox.TabIndex = 3
        '
        'MultilineCheckbox
        '
        Me.MultilineCheckbox.Location = New System.Drawing.Point(5, 95)
        Me.MultilineCheckbox.Name = "MultilineCheckbox"
        Me.MultilineCheckbox.Properties.Appearance.Options.UseTextOptions = True
        Me.MultilineCheckbox.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.MultilineCheckbox.Properties.Caption = "Multiline. Changes the meaning of ^ and $ so they match at the beginning and end," &
            " respectively, of any line, and not just the beginning and end of the entire stri" &
            "ng. "
        Me.MultilineCheckbox.Size = New System.Drawing.Size(509, 31)
        Me.MultilineCheckbox.TabIndex = 2
        '
        'IgnoreWhiteSpaceCheckbox
        '
        Me.IgnoreWhiteSpaceCheckbox.EditValue = True
        Me.IgnoreWhiteSpaceCheckbox.Location = New System.Drawing.Point(5, 47)
        Me.IgnoreWhiteSpaceCheckbox.Name = "IgnoreWhiteSpaceCheckbox"
        Me.IgnoreWhiteSpaceCheckbox.Properties.Caption = "Ignore Whitespace. Will ignore unescaped whitespace."
        Me.IgnoreWhiteSpaceCheckbox.Size = New System.Drawing.Size(509, 18)
        Me.IgnoreWhiteSpaceCheckbox.TabIndex = 1
        '
        'IgnoreCaseCheckbox
        '
        Me.IgnoreCaseCheckbox.EditValue = True
        Me.IgnoreCaseCheckbox.Location = New System.Drawing.Point(5, 23)
        Me.IgnoreCaseCheckbox.Name = "IgnoreCaseCheckbox"
        Me.IgnoreCaseCheckbox.Properties.Caption = "Ignore Case. Will not distinguish between upper and lowercase string values."
        Me.IgnoreCaseCheckbox.Size = New System.Drawing.Size(509, 18)
        Me.IgnoreCaseCheckbox.TabIndex = 0
        '
        'DataValidationForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(656, 495)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.btnCancelButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.LookAndFeel.SkinName = "Black"
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.MinimumSize = New System.Drawing.Size(592, 522)
        Me.Name = "DataValidationForm"
        Me.Text = "TF - Data Validation Transform"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.SaveButton, 0)
        Me.Controls.SetChildIndex(Me.btnCancelButton, 0)
        Me.Controls.SetChildIndex(Me.XtraTabControl1, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemGridLookUpEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemGridLookUpEdit1View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemAddButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemEditButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.XtraTabPage2.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.CultureInvariantCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SingleLineCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MultilineCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IgnoreWhiteSpaceCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IgnoreCaseCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents RepositoryItemGridLookUpEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemGridLookUpEdit
    Friend WithEvents RepositoryItemGridLookUpEdit1View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColumnNameColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents Expression As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemAddButton As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents IgnoreCaseCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents IgnoreWhiteSpaceCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents MultilineCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SingleLineCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents CultureInvariantCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents AddRemoveColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemEditButton As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
End Class
End Namespace
