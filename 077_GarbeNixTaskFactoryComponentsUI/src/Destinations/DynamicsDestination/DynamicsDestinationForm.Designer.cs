namespace GarbeNix.TaskFactory.Components.UI.Destinations.DynamicsDestination
{
    public partial class DynamicsDestinationForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DynamicsDestinationForm));
            this.ActionLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
            this.LabelControl5 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl2 = new DevExpress.XtraEditors.LabelControl();
            this.ConnectionComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.ObjectComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.LabelControl1 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl7 = new DevExpress.XtraEditors.LabelControl();
            this.cmbErrorHandling = new DevExpress.XtraEditors.ComboBoxEdit();
            this.btnCancelButton = new DevExpress.XtraEditors.SimpleButton();
            this.SaveButton = new DevExpress.XtraEditors.SimpleButton();
            this.GroupControl1 = new DevExpress.XtraEditors.GroupControl();
            this.GridControl1 = new DevExpress.XtraGrid.GridControl();
            this.GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.InputColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.InputColumnsLookupEdit = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.DestinationColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.GridView2 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.DisableDataDuplicationRulesCheckbox = new DevExpress.XtraEditors.CheckEdit();
            this.DisregardMissingIdentifierFieldsCheckbox = new DevExpress.XtraEditors.CheckEdit();
            this.RefreshMetadataButton = new DevExpress.XtraEditors.SimpleButton();
            this.BatchSizeTextbox = new DevExpress.XtraEditors.TextEdit();
            this.LabelControl3 = new DevExpress.XtraEditors.LabelControl();
            ((System.ComponentModel.ISupportInitialize)this.PanelControl1).BeginInit();
            this.PanelControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.IconPictureBox).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.ActionLookupEdit.Properties).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.ConnectionComboBox.Properties).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.ObjectComboBox.Properties).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.cmbErrorHandling.Properties).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.GroupControl1).BeginInit();
            this.GroupControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.GridControl1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.GridView1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.InputColumnsLookupEdit).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.GridView2).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.DisableDataDuplicationRulesCheckbox.Properties).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.DisregardMissingIdentifierFieldsCheckbox.Properties).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.BatchSizeTextbox.Properties).BeginInit();
            this.SuspendLayout();
            // 
            // PanelControl1
            // 
            this.PanelControl1.Appearance.BackColor = System.Drawing.Color.White;
            this.PanelControl1.Appearance.Options.UseBackColor = true;
            this.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
            this.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = false;
            this.PanelControl1.Size = new System.Drawing.Size(669, 59);
            // 
            // IconPictureBox
            // 
            this.IconPictureBox.Location = new System.Drawing.Point(3143, 5);
            // 
            // TaskNameLabel
            // 
            this.TaskNameLabel.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.TaskNameLabel.Appearance.Options.UseFont = true;
            // 
            // ActionLookupEdit
            // 
            this.ActionLookupEdit.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.ActionLookupEdit.Location = new System.Drawing.Point(108, 91);
            this.ActionLookupEdit.Name = "ActionLookupEdit";
            this.ActionLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo) });
            this.ActionLookupEdit.Properties.NullText = "";
            this.ActionLookupEdit.Size = new System.Drawing.Size(421, 20);
            this.ActionLookupEdit.TabIndex = 36;
            this.ActionLookupEdit.EditValueChanged += new System.EventHandler(this.ActionLookupEdit_EditValueChanged);
            this.ActionLookupEdit.EditValueChanging += new DevExpress.XtraEditors.Controls.ChangingEventHandler(this.ActionLookupEdit_EditValueChanging);
            // 
            // LabelControl5
            // 
            this.LabelControl5.Location = new System.Drawing.Point(11, 94);
            this.LabelControl5.Name = "LabelControl5";
            this.LabelControl5.Size = new System.Drawing.Size(34, 13);
            this.LabelControl5.TabIndex = 35;
            this.LabelControl5.Text = "Action:";
            // 
            // LabelControl2
            // 
            this.LabelControl2.Location = new System.Drawing.Point(11, 120);
            this.LabelControl2.Name = "LabelControl2";
            this.LabelControl2.Size = new System.Drawing.Size(80, 13);
            this.LabelControl2.TabIndex = 34;
            this.LabelControl2.Text = "Dynamics Entity:";
            // 
            // ConnectionComboBox
            // 
            this.ConnectionComboBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.ConnectionComboBox.Location = new System.Drawing.Point(108, 65);
            this.ConnectionComboBox.Name = "ConnectionComboBox";
            this.ConnectionComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo) });
            this.ConnectionComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.ConnectionComboBox.Size = new System.Drawing.Size(553, 20);
            this.ConnectionComboBox.TabIndex = 32;
            this.ConnectionComboBox.SelectedIndexChanged += new System.EventHandler(this.ConnectionComboBox_SelectedIndexChanged);
            // 
            // ObjectComboBox
            // 
            this.ObjectComboBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.ObjectComboBox.Location = new System.Drawing.Point(108, 117);
            this.ObjectComboBox.Name = "ObjectComboBox";
            this.ObjectComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo) });
            this.ObjectComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.ObjectComboBox.Size = new System.Drawing.Size(314, 20);
            this.ObjectComboBox.TabIndex = 31;
            this.ObjectComboBox.EditValueChanged += new System.EventHandler(this.ObjectComboBox_EditValueChanged);
            this.ObjectComboBox.Click += new System.EventHandler(this.ObjectComboBox_Click);
            // 
            // LabelControl1
            // 
            this.LabelControl1.Location = new System.Drawing.Point(11, 68);
            this.LabelControl1.Name = "LabelControl1";
            this.LabelControl1.Size = new System.Drawing.Size(58, 13);
            this.LabelControl1.TabIndex = 33;
            this.LabelControl1.Text = "Connection:";
            // 
            // LabelControl7
            // 
            this.LabelControl7.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.LabelControl7.Location = new System.Drawing.Point(13, 467);
            this.LabelControl7.Name = "LabelControl7";
            this.LabelControl7.Size = new System.Drawing.Size(105, 13);
            this.LabelControl7.TabIndex = 46;
            this.LabelControl7.Text = "How to handle errors:";
            // 
            // cmbErrorHandling
            // 
            this.cmbErrorHandling.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.cmbErrorHandling.Location = new System.Drawing.Point(124, 464);
            this.cmbErrorHandling.Name = "cmbErrorHandling";
            this.cmbErrorHandling.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo) });
            this.cmbErrorHandling.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat;
            this.cmbErrorHandling.Properties.Items.AddRange(new object[] { "Fail component", "Redirect row to error output", "Ignore failure" });
            this.cmbErrorHandling.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.cmbErrorHandling.Size = new System.Drawing.Size(186, 20);
            this.cmbErrorHandling.TabIndex = 45;
            // 
            // btnCancelButton
            // 
            this.btnCancelButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancelButton.Location = new System.Drawing.Point(584, 461);
            this.btnCancelButton.Name = "btnCancelButton";
            this.btnCancelButton.Size = new System.Drawing.Size(75, 23);
            this.btnCancelButton.TabIndex = 44;
            this.btnCancelButton.Text = "&Cancel";
            // 
            // SaveButton
            // 
            this.SaveButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.SaveButton.Location = new System.Drawing.Point(503, 461);
            this.SaveButton.Name = "SaveButton";
            this.SaveButton.Size = new System.Drawing.Size(75, 23);
            this.SaveButton.TabIndex = 43;
            this.SaveButton.Text = "OK";
            this.SaveButton.Click += new System.EventHandler(this.SaveButton_Click);
            // 
            // GroupControl1
            // 
            this.GroupControl1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.GroupControl1.Controls.Add(this.GridControl1);
            this.GroupControl1.Location = new System.Drawing.Point(9, 143);
            this.GroupControl1.Name = "GroupControl1";
            this.GroupControl1.Size = new System.Drawing.Size(650, 312);
            this.GroupControl1.TabIndex = 42;
            this.GroupControl1.Text = "Map Dynamics Destination Columns";
            // 
            // GridControl1
            // 
            this.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GridControl1.Location = new System.Drawing.Point(2, 22);
            this.GridControl1.MainView = this.GridView1;
            this.GridControl1.Name = "GridControl1";
            this.GridControl1.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] { this.InputColumnsLookupEdit });
            this.GridControl1.Size = new System.Drawing.Size(646, 288);
            this.GridControl1.TabIndex = 1;
            this.GridControl1.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] { this.GridView1, this.GridView2 });
            // 
            // GridView1
            // 
            this.GridView1.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] { this.InputColumn, this.DestinationColumn });
            this.GridView1.GridControl = this.GridControl1;
            this.GridView1.Name = "GridView1";
            this.GridView1.OptionsView.ShowGroupPanel = false;
            this.GridView1.OptionsView.ShowIndicator = false;
            this.GridView1.RowStyle += new DevExpress.XtraGrid.Views.Grid.RowStyleEventHandler(this.GridView1_RowStyle);
            // 
            // InputColumn
            // 
            this.InputColumn.Caption = "Input Column";
            this.InputColumn.ColumnEdit = this.InputColumnsLookupEdit;
            this.InputColumn.FieldName = "InputColumnID";
            this.InputColumn.Name = "InputColumn";
            this.InputColumn.Visible = true;
            this.InputColumn.VisibleIndex = 0;
            this.InputColumn.Width = 278;
            // 
            // InputColumnsLookupEdit
            // 
            this.InputColumnsLookupEdit.AutoHeight = false;
            this.InputColumnsLookupEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo) });
            this.InputColumnsLookupEdit.Name = "InputColumnsLookupEdit";
            this.InputColumnsLookupEdit.Enter += new System.EventHandler(this.InputColumnsLookupEdit_Enter);
            // 
            // DestinationColumn
            // 
            this.DestinationColumn.Caption = "Destination Column";
            this.DestinationColumn.FieldName = "ExternalColumnName";
            this.DestinationColumn.Name = "DestinationColumn";
            this.DestinationColumn.OptionsColumn.AllowEdit = false;
            this.DestinationColumn.Visible = true;
            this.DestinationColumn.VisibleIndex = 1;
            this.DestinationColumn.Width = 313;
            // 
            // GridView2
            // 
            this.GridView2.GridControl = this.GridControl1;
            this.GridView2.Name = "GridView2";
            // 
            // DisableDataDuplicationRulesCheckbox
            // 
            this.DisableDataDuplicationRulesCheckbox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.DisableDataDuplicationRulesCheckbox.Location = new System.Drawing.Point(535, 91);
            this.DisableDataDuplicationRulesCheckbox.Name = "DisableDataDuplicationRulesCheckbox";
            this.DisableDataDuplicationRulesCheckbox.Properties.Caption = "Detect Duplicate Data";
            this.DisableDataDuplicationRulesCheckbox.Size = new System.Drawing.Size(126, 18);
            this.DisableDataDuplicationRulesCheckbox.TabIndex = 47;
            this.DisableDataDuplicationRulesCheckbox.Tag = "When this is enabled, the component will detect if a row exists in the destination table using the Data Duplication Rules in your CRM entity.";
            // 
            // DisregardMissingIdentifierFieldsCheckbox
            // 
            this.DisregardMissingIdentifierFieldsCheckbox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.DisregardMissingIdentifierFieldsCheckbox.Location = new System.Drawing.Point(14, 486);
            this.DisregardMissingIdentifierFieldsCheckbox.Name = "DisregardMissingIdentifierFieldsCheckbox";
            this.DisregardMissingIdentifierFieldsCheckbox.Properties.Caption = "Disregard Missing Identifier Fields";
            this.DisregardMissingIdentifierFieldsCheckbox.Size = new System.Drawing.Size(179, 18);
            this.DisregardMissingIdentifierFieldsCheckbox.TabIndex = 48;
            this.DisregardMissingIdentifierFieldsCheckbox.Tag = "This setting will tell the component to not fail the component if an identifier in your data is missing on the CRM server. ";
            this.DisregardMissingIdentifierFieldsCheckbox.Visible = false;
            // 
            // RefreshMetadataButton
            // 
            this.RefreshMetadataButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.RefreshMetadataButton.Location = new System.Drawing.Point(367, 461);
            this.RefreshMetadataButton.Name = "RefreshMetadataButton";
            this.RefreshMetadataButton.Size = new System.Drawing.Size(130, 23);
            this.RefreshMetadataButton.TabIndex = 49;
            this.RefreshMetadataButton.Text = "Refresh Metadata";
            this.RefreshMetadataButton.Click += new System.EventHandler(this.RefreshMetadataButton_Click);
            // 
            // BatchSizeTextbox
            // 
            this.BatchSizeTextbox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.BatchSizeTextbox.Location = new System.Drawing.Point(537, 115);
            this.BatchSizeTextbox.Name = "BatchSizeTextbox";
            this.BatchSizeTextbox.Size = new System.Drawing.Size(124, 20);
            this.BatchSizeTextbox.TabIndex = 51;
            // 
            // LabelControl3
            // 
            this.LabelControl3.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.LabelControl3.Location = new System.Drawing.Point(428, 120);
            this.LabelControl3.Name = "LabelControl3";
            this.LabelControl3.Size = new System.Drawing.Size(109, 13);
            this.LabelControl3.TabIndex = 50;
            this.LabelControl3.Text = "Batch Size ( <= 1000 )";
            // 
            // DynamicsDestinationForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(669, 564);
            this.Controls.Add(this.BatchSizeTextbox);
            this.Controls.Add(this.LabelControl3);
            this.Controls.Add(this.RefreshMetadataButton);
            this.Controls.Add(this.DisregardMissingIdentifierFieldsCheckbox);
            this.Controls.Add(this.DisableDataDuplicationRulesCheckbox);
            this.Controls.Add(this.LabelControl7);
            this.Controls.Add(this.cmbErrorHandling);
            this.Controls.Add(this.btnCancelButton);
            this.Controls.Add(this.SaveButton);
            this.Controls.Add(this.GroupControl1);
            this.Controls.Add(this.ActionLookupEdit);
            this.Controls.Add(this.LabelControl5);
            this.Controls.Add(this.LabelControl2);
            this.Controls.Add(this.ConnectionComboBox);
            this.Controls.Add(this.ObjectComboBox);
            this.Controls.Add(this.LabelControl1);
            this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            this.MinimumSize = new System.Drawing.Size(600, 500);
            this.Name = "DynamicsDestinationForm";
            this.Text = "TF - Dynamics Destination";
            this.Load += new System.EventHandler(this.DynamicsDestinationForm_Load);
            this.Controls.SetChildIndex(this.PanelControl1, 0);
            this.Controls.SetChildIndex(this.LabelControl1, 0);
            this.Controls.SetChildIndex(this.ObjectComboBox, 0);
            this.Controls.SetChildIndex(this.ConnectionComboBox, 0);
            this.Controls.SetChildIndex(this.LabelControl2, 0);
            this.Controls.SetChildIndex(this.LabelControl5, 0);
            this.Controls.SetChildIndex(this.ActionLookupEdit, 0);
            this.Controls.SetChildIndex(this.GroupControl1, 0);
            this.Controls.SetChildIndex(this.SaveButton, 0);
            this.Controls.SetChildIndex(this.btnCancelButton, 0);
            this.Controls.SetChildIndex(this.cmbErrorHandling, 0);
            this.Controls.SetChildIndex(this.LabelControl7, 0);
            this.Controls.SetChildIndex(this.DisableDataDuplicationRulesCheckbox, 0);
            this.Controls.SetChildIndex(this.DisregardMissingIdentifierFieldsCheckbox, 0);
            this.Controls.SetChildIndex(this.RefreshMetadataButton, 0);
            this.Controls.SetChildIndex(this.LabelControl3, 0);
            this.Controls.SetChildIndex(this.BatchSizeTextbox, 0);
            ((System.ComponentModel.ISupportInitialize)this.PanelControl1).EndInit();
            this.PanelControl1.ResumeLayout(false);
            this.PanelControl1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)this.IconPictureBox).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.ActionLookupEdit.Properties).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.ConnectionComboBox.Properties).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.ObjectComboBox.Properties).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.cmbErrorHandling.Properties).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.GroupControl1).EndInit();
            this.GroupControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.GridControl1).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.GridView1).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.InputColumnsLookupEdit).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.GridView2).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.DisableDataDuplicationRulesCheckbox.Properties).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.DisregardMissingIdentifierFieldsCheckbox.Properties).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.BatchSizeTextbox.Properties).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        internal DevExpress.XtraEditors.LookUpEdit ActionLookupEdit;
        internal DevExpress.XtraEditors.LabelControl LabelControl5;
        internal DevExpress.XtraEditors.LabelControl LabelControl2;
        internal DevExpress.XtraEditors.ComboBoxEdit ConnectionComboBox;
        internal DevExpress.XtraEditors.ComboBoxEdit ObjectComboBox;
        internal DevExpress.XtraEditors.LabelControl LabelControl1;
        internal DevExpress.XtraEditors.LabelControl LabelControl7;
        internal DevExpress.XtraEditors.ComboBoxEdit cmbErrorHandling;
        internal DevExpress.XtraEditors.SimpleButton btnCancelButton;
        internal DevExpress.XtraEditors.SimpleButton SaveButton;
        internal DevExpress.XtraEditors.GroupControl GroupControl1;
        internal DevExpress.XtraGrid.GridControl GridControl1;
        internal DevExpress.XtraGrid.Views.Grid.GridView GridView1;
        internal DevExpress.XtraGrid.Columns.GridColumn InputColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit InputColumnsLookupEdit;
        internal DevExpress.XtraGrid.Columns.GridColumn DestinationColumn;
        internal DevExpress.XtraGrid.Views.Grid.GridView GridView2;
        private DevExpress.XtraEditors.CheckEdit DisableDataDuplicationRulesCheckbox;
        private DevExpress.XtraEditors.CheckEdit DisregardMissingIdentifierFieldsCheckbox;
        private DevExpress.XtraEditors.SimpleButton RefreshMetadataButton;
        internal DevExpress.XtraEditors.TextEdit BatchSizeTextbox;
        internal DevExpress.XtraEditors.LabelControl LabelControl3;
    }
}
