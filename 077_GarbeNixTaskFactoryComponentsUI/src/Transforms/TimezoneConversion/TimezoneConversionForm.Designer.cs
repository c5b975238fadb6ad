namespace GarbeNix.TaskFactory.Components.UI.Transforms.TimezoneConversion
{
    partial class TimezoneConversionForm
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
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TimezoneConversionForm));
            this.labelControl1 = new DevExpress.XtraEditors.LabelControl();
            this.OriginalTimezoneColumnLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
            this.OriginalValueLabel = new DevExpress.XtraEditors.LabelControl();
            this.ConvertedTimezoneColumnLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
            this.ConvertedValueLabel = new DevExpress.XtraEditors.LabelControl();
            this.labelControl4 = new DevExpress.XtraEditors.LabelControl();
            this.DataSourceColumnLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
            this.labelControl5 = new DevExpress.XtraEditors.LabelControl();
            this.OriginalTimezoneSourceRadioGroup = new DevExpress.XtraEditors.RadioGroup();
            this.ConvertedTimezoneSourceRadioGroup = new DevExpress.XtraEditors.RadioGroup();
            this.OKButton = new DevExpress.XtraEditors.SimpleButton();
            this.CancelButton = new DevExpress.XtraEditors.SimpleButton();
            this.groupControl1 = new DevExpress.XtraEditors.GroupControl();
            this.OriginalTimezoneStaticValueTextEdit = new DevExpress.XtraEditors.TextEdit();
            this.OriginalTimezoneVariableCombobox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.groupControl2 = new DevExpress.XtraEditors.GroupControl();
            this.ConvertedTimezoneVariableCombobox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.ConvertedTimezoneStaticValueTextbox = new DevExpress.XtraEditors.TextEdit();
            this.groupControl3 = new DevExpress.XtraEditors.GroupControl();
            this.OutputColumnNameTextbox = new DevExpress.XtraEditors.TextEdit();
            this.OutputColumnTypeLabel = new DevExpress.XtraEditors.LabelControl();
            this.OutputColumnDataTypeLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
            this.labelControl7 = new DevExpress.XtraEditors.LabelControl();
            this.ReplaceColumnLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
            this.OutputActionRadioGroup = new DevExpress.XtraEditors.RadioGroup();
            this.labelControl6 = new DevExpress.XtraEditors.LabelControl();
            ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).BeginInit();
            this.PanelControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IconPictureBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.OriginalTimezoneColumnLookupEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ConvertedTimezoneColumnLookupEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DataSourceColumnLookupEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.OriginalTimezoneSourceRadioGroup.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ConvertedTimezoneSourceRadioGroup.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl1)).BeginInit();
            this.groupControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.OriginalTimezoneStaticValueTextEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.OriginalTimezoneVariableCombobox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl2)).BeginInit();
            this.groupControl2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ConvertedTimezoneVariableCombobox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ConvertedTimezoneStaticValueTextbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl3)).BeginInit();
            this.groupControl3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.OutputColumnNameTextbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.OutputColumnDataTypeLookupEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ReplaceColumnLookupEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.OutputActionRadioGroup.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // PanelControl1
            // 
            this.PanelControl1.Appearance.BackColor = System.Drawing.Color.White;
            this.PanelControl1.Appearance.Options.UseBackColor = true;
            this.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
            this.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = false;
            // 
            // IconPictureBox
            // 
            this.IconPictureBox.Location = new System.Drawing.Point(527, 5);
            // 
            // TaskNameLabel
            // 
            this.TaskNameLabel.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.TaskNameLabel.Appearance.Options.UseFont = true;
            // 
            // labelControl1
            // 
            this.labelControl1.Location = new System.Drawing.Point(8, 28);
            this.labelControl1.Name = "labelControl1";
            this.labelControl1.Size = new System.Drawing.Size(37, 13);
            this.labelControl1.TabIndex = 3;
            this.labelControl1.Text = "Source:";
            // 
            // OriginalTimezoneColumnLookupEdit
            // 
            this.OriginalTimezoneColumnLookupEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.OriginalTimezoneColumnLookupEdit.Location = new System.Drawing.Point(112, 51);
            this.OriginalTimezoneColumnLookupEdit.Name = "OriginalTimezoneColumnLookupEdit";
            this.OriginalTimezoneColumnLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.OriginalTimezoneColumnLookupEdit.Properties.NullText = "";
            this.OriginalTimezoneColumnLookupEdit.Size = new System.Drawing.Size(450, 20);
            this.OriginalTimezoneColumnLookupEdit.TabIndex = 6;
            // 
            // OriginalValueLabel
            // 
            this.OriginalValueLabel.Location = new System.Drawing.Point(8, 54);
            this.OriginalValueLabel.Name = "OriginalValueLabel";
            this.OriginalValueLabel.Size = new System.Drawing.Size(30, 13);
            this.OriginalValueLabel.TabIndex = 5;
            this.OriginalValueLabel.Text = "Value:";
            // 
            // ConvertedTimezoneColumnLookupEdit
            // 
            this.ConvertedTimezoneColumnLookupEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ConvertedTimezoneColumnLookupEdit.Location = new System.Drawing.Point(112, 51);
            this.ConvertedTimezoneColumnLookupEdit.Name = "ConvertedTimezoneColumnLookupEdit";
            this.ConvertedTimezoneColumnLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.ConvertedTimezoneColumnLookupEdit.Properties.NullText = "";
            this.ConvertedTimezoneColumnLookupEdit.Size = new System.Drawing.Size(450, 20);
            this.ConvertedTimezoneColumnLookupEdit.TabIndex = 10;
            // 
            // ConvertedValueLabel
            // 
            this.ConvertedValueLabel.Location = new System.Drawing.Point(8, 54);
            this.ConvertedValueLabel.Name = "ConvertedValueLabel";
            this.ConvertedValueLabel.Size = new System.Drawing.Size(30, 13);
            this.ConvertedValueLabel.TabIndex = 9;
            this.ConvertedValueLabel.Text = "Value:";
            // 
            // labelControl4
            // 
            this.labelControl4.Location = new System.Drawing.Point(8, 25);
            this.labelControl4.Name = "labelControl4";
            this.labelControl4.Size = new System.Drawing.Size(37, 13);
            this.labelControl4.TabIndex = 7;
            this.labelControl4.Text = "Source:";
            // 
            // DataSourceColumnLookupEdit
            // 
            this.DataSourceColumnLookupEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.DataSourceColumnLookupEdit.Location = new System.Drawing.Point(112, 25);
            this.DataSourceColumnLookupEdit.Name = "DataSourceColumnLookupEdit";
            this.DataSourceColumnLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.DataSourceColumnLookupEdit.Properties.NullText = "";
            this.DataSourceColumnLookupEdit.Size = new System.Drawing.Size(452, 20);
            this.DataSourceColumnLookupEdit.TabIndex = 12;
            // 
            // labelControl5
            // 
            this.labelControl5.Location = new System.Drawing.Point(8, 28);
            this.labelControl5.Name = "labelControl5";
            this.labelControl5.Size = new System.Drawing.Size(101, 13);
            this.labelControl5.TabIndex = 11;
            this.labelControl5.Text = "Date Source Column:";
            // 
            // OriginalTimezoneSourceRadioGroup
            // 
            this.OriginalTimezoneSourceRadioGroup.Location = new System.Drawing.Point(112, 25);
            this.OriginalTimezoneSourceRadioGroup.Name = "OriginalTimezoneSourceRadioGroup";
            this.OriginalTimezoneSourceRadioGroup.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.OriginalTimezoneSourceRadioGroup.Properties.Appearance.Options.UseBackColor = true;
            this.OriginalTimezoneSourceRadioGroup.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.OriginalTimezoneSourceRadioGroup.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
            new DevExpress.XtraEditors.Controls.RadioGroupItem(0D, "Static Value"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(1D, "Variable"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(2D, "Column")});
            this.OriginalTimezoneSourceRadioGroup.Size = new System.Drawing.Size(292, 20);
            this.OriginalTimezoneSourceRadioGroup.TabIndex = 13;
            this.OriginalTimezoneSourceRadioGroup.SelectedIndexChanged += new System.EventHandler(this.OriginalTimezoneSourceRadioGroup_SelectedIndexChanged);
            this.OriginalTimezoneSourceRadioGroup.EditValueChanged += new System.EventHandler(this.OriginalTimezoneSourceRadioGroup_EditValueChanged);
            // 
            // ConvertedTimezoneSourceRadioGroup
            // 
            this.ConvertedTimezoneSourceRadioGroup.Location = new System.Drawing.Point(112, 25);
            this.ConvertedTimezoneSourceRadioGroup.Name = "ConvertedTimezoneSourceRadioGroup";
            this.ConvertedTimezoneSourceRadioGroup.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.ConvertedTimezoneSourceRadioGroup.Properties.Appearance.Options.UseBackColor = true;
            this.ConvertedTimezoneSourceRadioGroup.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.ConvertedTimezoneSourceRadioGroup.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
            new DevExpress.XtraEditors.Controls.RadioGroupItem(0D, "Static Value"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(1D, "Variable"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(2D, "Column")});
            this.ConvertedTimezoneSourceRadioGroup.Size = new System.Drawing.Size(292, 20);
            this.ConvertedTimezoneSourceRadioGroup.TabIndex = 14;
            this.ConvertedTimezoneSourceRadioGroup.SelectedIndexChanged += new System.EventHandler(this.ConvertedTimezoneSourceRadioGroup_SelectedIndexChanged);
            this.ConvertedTimezoneSourceRadioGroup.EditValueChanged += new System.EventHandler(this.ConvertedTimezoneSourceRadioGroup_EditValueChanged);
            // 
            // OKButton
            // 
            this.OKButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.OKButton.Location = new System.Drawing.Point(425, 351);
            this.OKButton.Name = "OKButton";
            this.OKButton.Size = new System.Drawing.Size(72, 23);
            this.OKButton.TabIndex = 21;
            this.OKButton.Text = "&OK";
            this.OKButton.Click += new System.EventHandler(this.OKButton_Click);
            // 
            // CancelButton
            // 
            this.CancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.CancelButton.Location = new System.Drawing.Point(503, 351);
            this.CancelButton.Name = "CancelButton";
            this.CancelButton.Size = new System.Drawing.Size(72, 23);
            this.CancelButton.TabIndex = 20;
            this.CancelButton.Text = "&Cancel";
            // 
            // groupControl1
            // 
            this.groupControl1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupControl1.Controls.Add(this.OriginalTimezoneStaticValueTextEdit);
            this.groupControl1.Controls.Add(this.OriginalTimezoneVariableCombobox);
            this.groupControl1.Controls.Add(this.labelControl1);
            this.groupControl1.Controls.Add(this.OriginalValueLabel);
            this.groupControl1.Controls.Add(this.OriginalTimezoneColumnLookupEdit);
            this.groupControl1.Controls.Add(this.OriginalTimezoneSourceRadioGroup);
            this.groupControl1.Location = new System.Drawing.Point(8, 65);
            this.groupControl1.Name = "groupControl1";
            this.groupControl1.Size = new System.Drawing.Size(567, 77);
            this.groupControl1.TabIndex = 22;
            this.groupControl1.Text = "Original Timezone";
            // 
            // OriginalTimezoneStaticValueTextEdit
            // 
            this.OriginalTimezoneStaticValueTextEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.OriginalTimezoneStaticValueTextEdit.Location = new System.Drawing.Point(112, 51);
            this.OriginalTimezoneStaticValueTextEdit.Name = "OriginalTimezoneStaticValueTextEdit";
            this.OriginalTimezoneStaticValueTextEdit.Size = new System.Drawing.Size(450, 20);
            this.OriginalTimezoneStaticValueTextEdit.TabIndex = 15;
            // 
            // OriginalTimezoneVariableCombobox
            // 
            this.OriginalTimezoneVariableCombobox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.OriginalTimezoneVariableCombobox.Location = new System.Drawing.Point(112, 51);
            this.OriginalTimezoneVariableCombobox.Name = "OriginalTimezoneVariableCombobox";
            this.OriginalTimezoneVariableCombobox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.OriginalTimezoneVariableCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.OriginalTimezoneVariableCombobox.Size = new System.Drawing.Size(450, 20);
            this.OriginalTimezoneVariableCombobox.TabIndex = 14;
            this.OriginalTimezoneVariableCombobox.SelectedIndexChanged += new System.EventHandler(this.OriginalTimezoneVariableCombobox_SelectedIndexChanged);
            // 
            // groupControl2
            // 
            this.groupControl2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupControl2.Controls.Add(this.ConvertedTimezoneVariableCombobox);
            this.groupControl2.Controls.Add(this.ConvertedTimezoneStaticValueTextbox);
            this.groupControl2.Controls.Add(this.ConvertedTimezoneSourceRadioGroup);
            this.groupControl2.Controls.Add(this.labelControl4);
            this.groupControl2.Controls.Add(this.ConvertedValueLabel);
            this.groupControl2.Controls.Add(this.ConvertedTimezoneColumnLookupEdit);
            this.groupControl2.Location = new System.Drawing.Point(8, 148);
            this.groupControl2.Name = "groupControl2";
            this.groupControl2.Size = new System.Drawing.Size(569, 77);
            this.groupControl2.TabIndex = 23;
            this.groupControl2.Text = "Converted Timezone";
            // 
            // ConvertedTimezoneVariableCombobox
            // 
            this.ConvertedTimezoneVariableCombobox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ConvertedTimezoneVariableCombobox.Location = new System.Drawing.Point(112, 51);
            this.ConvertedTimezoneVariableCombobox.Name = "ConvertedTimezoneVariableCombobox";
            this.ConvertedTimezoneVariableCombobox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.ConvertedTimezoneVariableCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.ConvertedTimezoneVariableCombobox.Size = new System.Drawing.Size(450, 20);
            this.ConvertedTimezoneVariableCombobox.TabIndex = 15;
            this.ConvertedTimezoneVariableCombobox.SelectedIndexChanged += new System.EventHandler(this.ConvertedTimezoneVariableCombobox_SelectedIndexChanged);
            // 
            // ConvertedTimezoneStaticValueTextbox
            // 
            this.ConvertedTimezoneStaticValueTextbox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ConvertedTimezoneStaticValueTextbox.Location = new System.Drawing.Point(112, 51);
            this.ConvertedTimezoneStaticValueTextbox.Name = "ConvertedTimezoneStaticValueTextbox";
            this.ConvertedTimezoneStaticValueTextbox.Size = new System.Drawing.Size(450, 20);
            this.ConvertedTimezoneStaticValueTextbox.TabIndex = 16;
            // 
            // groupControl3
            // 
            this.groupControl3.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupControl3.Controls.Add(this.OutputColumnNameTextbox);
            this.groupControl3.Controls.Add(this.OutputColumnTypeLabel);
            this.groupControl3.Controls.Add(this.OutputColumnDataTypeLookupEdit);
            this.groupControl3.Controls.Add(this.labelControl7);
            this.groupControl3.Controls.Add(this.ReplaceColumnLookupEdit);
            this.groupControl3.Controls.Add(this.OutputActionRadioGroup);
            this.groupControl3.Controls.Add(this.labelControl6);
            this.groupControl3.Controls.Add(this.labelControl5);
            this.groupControl3.Controls.Add(this.DataSourceColumnLookupEdit);
            this.groupControl3.Location = new System.Drawing.Point(8, 231);
            this.groupControl3.Name = "groupControl3";
            this.groupControl3.Size = new System.Drawing.Size(569, 107);
            this.groupControl3.TabIndex = 24;
            this.groupControl3.Text = "Source and Output";
            // 
            // OutputColumnNameTextbox
            // 
            this.OutputColumnNameTextbox.Location = new System.Drawing.Point(112, 75);
            this.OutputColumnNameTextbox.Name = "OutputColumnNameTextbox";
            this.OutputColumnNameTextbox.Size = new System.Drawing.Size(169, 20);
            this.OutputColumnNameTextbox.TabIndex = 16;
            // 
            // OutputColumnTypeLabel
            // 
            this.OutputColumnTypeLabel.Location = new System.Drawing.Point(287, 78);
            this.OutputColumnTypeLabel.Name = "OutputColumnTypeLabel";
            this.OutputColumnTypeLabel.Size = new System.Drawing.Size(66, 13);
            this.OutputColumnTypeLabel.TabIndex = 19;
            this.OutputColumnTypeLabel.Text = "Column Type:";
            this.OutputColumnTypeLabel.Visible = false;
            // 
            // OutputColumnDataTypeLookupEdit
            // 
            this.OutputColumnDataTypeLookupEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.OutputColumnDataTypeLookupEdit.Location = new System.Drawing.Point(369, 75);
            this.OutputColumnDataTypeLookupEdit.Name = "OutputColumnDataTypeLookupEdit";
            this.OutputColumnDataTypeLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.OutputColumnDataTypeLookupEdit.Properties.NullText = "";
            this.OutputColumnDataTypeLookupEdit.Size = new System.Drawing.Size(193, 20);
            this.OutputColumnDataTypeLookupEdit.TabIndex = 18;
            this.OutputColumnDataTypeLookupEdit.Visible = false;
            // 
            // labelControl7
            // 
            this.labelControl7.Location = new System.Drawing.Point(8, 78);
            this.labelControl7.Name = "labelControl7";
            this.labelControl7.Size = new System.Drawing.Size(76, 13);
            this.labelControl7.TabIndex = 16;
            this.labelControl7.Text = "Output Column:";
            // 
            // ReplaceColumnLookupEdit
            // 
            this.ReplaceColumnLookupEdit.Location = new System.Drawing.Point(112, 75);
            this.ReplaceColumnLookupEdit.Name = "ReplaceColumnLookupEdit";
            this.ReplaceColumnLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.ReplaceColumnLookupEdit.Properties.NullText = "";
            this.ReplaceColumnLookupEdit.Size = new System.Drawing.Size(169, 20);
            this.ReplaceColumnLookupEdit.TabIndex = 17;
            // 
            // OutputActionRadioGroup
            // 
            this.OutputActionRadioGroup.Location = new System.Drawing.Point(112, 49);
            this.OutputActionRadioGroup.Name = "OutputActionRadioGroup";
            this.OutputActionRadioGroup.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.OutputActionRadioGroup.Properties.Appearance.Options.UseBackColor = true;
            this.OutputActionRadioGroup.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.OutputActionRadioGroup.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
            new DevExpress.XtraEditors.Controls.RadioGroupItem(0D, "Output To New Column"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(1D, "Replace Source Column")});
            this.OutputActionRadioGroup.Size = new System.Drawing.Size(292, 20);
            this.OutputActionRadioGroup.TabIndex = 15;
            this.OutputActionRadioGroup.SelectedIndexChanged += new System.EventHandler(this.OutputActionRadioGroup_SelectedIndexChanged);
            this.OutputActionRadioGroup.EditValueChanged += new System.EventHandler(this.OutputActionRadioGroup_EditValueChanged);
            // 
            // labelControl6
            // 
            this.labelControl6.Location = new System.Drawing.Point(8, 53);
            this.labelControl6.Name = "labelControl6";
            this.labelControl6.Size = new System.Drawing.Size(71, 13);
            this.labelControl6.TabIndex = 13;
            this.labelControl6.Text = "Output Action:";
            // 
            // TimezoneConversionForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(587, 454);
            this.Controls.Add(this.groupControl3);
            this.Controls.Add(this.groupControl2);
            this.Controls.Add(this.groupControl1);
            this.Controls.Add(this.OKButton);
            this.Controls.Add(this.CancelButton);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(603, 493);
            this.Name = "TimezoneConversionForm";
            this.Text = "Timezone Conversion Transform";
            this.Load += new System.EventHandler(this.TimezoneConversionForm_Load);
            this.Controls.SetChildIndex(this.PanelControl1, 0);
            this.Controls.SetChildIndex(this.CancelButton, 0);
            this.Controls.SetChildIndex(this.OKButton, 0);
            this.Controls.SetChildIndex(this.groupControl1, 0);
            this.Controls.SetChildIndex(this.groupControl2, 0);
            this.Controls.SetChildIndex(this.groupControl3, 0);
            ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).EndInit();
            this.PanelControl1.ResumeLayout(false);
            this.PanelControl1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IconPictureBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.OriginalTimezoneColumnLookupEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ConvertedTimezoneColumnLookupEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DataSourceColumnLookupEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.OriginalTimezoneSourceRadioGroup.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ConvertedTimezoneSourceRadioGroup.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl1)).EndInit();
            this.groupControl1.ResumeLayout(false);
            this.groupControl1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.OriginalTimezoneStaticValueTextEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.OriginalTimezoneVariableCombobox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl2)).EndInit();
            this.groupControl2.ResumeLayout(false);
            this.groupControl2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ConvertedTimezoneVariableCombobox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ConvertedTimezoneStaticValueTextbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl3)).EndInit();
            this.groupControl3.ResumeLayout(false);
            this.groupControl3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.OutputColumnNameTextbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.OutputColumnDataTypeLookupEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ReplaceColumnLookupEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.OutputActionRadioGroup.Properties)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private DevExpress.XtraEditors.LabelControl labelControl1;
        private DevExpress.XtraEditors.LookUpEdit OriginalTimezoneColumnLookupEdit;
        private DevExpress.XtraEditors.LabelControl OriginalValueLabel;
        private DevExpress.XtraEditors.LookUpEdit ConvertedTimezoneColumnLookupEdit;
        private DevExpress.XtraEditors.LabelControl ConvertedValueLabel;
        private DevExpress.XtraEditors.LabelControl labelControl4;
        private DevExpress.XtraEditors.LookUpEdit DataSourceColumnLookupEdit;
        private DevExpress.XtraEditors.LabelControl labelControl5;
        private DevExpress.XtraEditors.RadioGroup OriginalTimezoneSourceRadioGroup;
        private DevExpress.XtraEditors.RadioGroup ConvertedTimezoneSourceRadioGroup;
        private DevExpress.XtraEditors.SimpleButton OKButton;
        private DevExpress.XtraEditors.SimpleButton CancelButton;
        private DevExpress.XtraEditors.GroupControl groupControl1;
        private DevExpress.XtraEditors.GroupControl groupControl2;
        private DevExpress.XtraEditors.GroupControl groupControl3;
        private DevExpress.XtraEditors.LabelControl OutputColumnTypeLabel;
        private DevExpress.XtraEditors.LookUpEdit OutputColumnDataTypeLookupEdit;
        private DevExpress.XtraEditors.LabelControl labelControl7;
        private DevExpress.XtraEditors.LookUpEdit ReplaceColumnLookupEdit;
        private DevExpress.XtraEditors.RadioGroup OutputActionRadioGroup;
        private DevExpress.XtraEditors.LabelControl labelControl6;
        private DevExpress.XtraEditors.TextEdit OriginalTimezoneStaticValueTextEdit;
        private DevExpress.XtraEditors.TextEdit ConvertedTimezoneStaticValueTextbox;
        private DevExpress.XtraEditors.ComboBoxEdit OriginalTimezoneVariableCombobox;
        private DevExpress.XtraEditors.ComboBoxEdit ConvertedTimezoneVariableCombobox;
        private DevExpress.XtraEditors.TextEdit OutputColumnNameTextbox;
    }
}
