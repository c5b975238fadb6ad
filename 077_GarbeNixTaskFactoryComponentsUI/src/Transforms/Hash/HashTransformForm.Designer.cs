namespace GarbeNix.TaskFactory.Components.UI.Transforms.Hash
{
    partial class HashTransformForm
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
            this.NullValueLabel = new DevExpress.XtraEditors.LabelControl();
            this.NullValueTextEdit = new DevExpress.XtraEditors.TextEdit();
            this.SeparatorLabel = new DevExpress.XtraEditors.LabelControl();
            this.SeparatorTextEdit = new DevExpress.XtraEditors.TextEdit();
            this.EnablePaddingCheckEdit = new DevExpress.XtraEditors.CheckEdit();
            this.OutputColumnsGroupControl = new DevExpress.XtraEditors.GroupControl();
            this.OutputColumnsListBox = new DevExpress.XtraEditors.ListBoxControl();
            this.AddOutputButton = new DevExpress.XtraEditors.SimpleButton();
            this.RemoveOutputButton = new DevExpress.XtraEditors.SimpleButton();
            this.OutputSettingsPanel = new DevExpress.XtraEditors.PanelControl();
            this.OutputNameLabel = new DevExpress.XtraEditors.LabelControl();
            this.OutputNameTextEdit = new DevExpress.XtraEditors.TextEdit();
            this.AlgorithmLabel = new DevExpress.XtraEditors.LabelControl();
            this.AlgorithmComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.AvailableColumnsLabel = new DevExpress.XtraEditors.LabelControl();
            this.AvailableColumnsListBox = new DevExpress.XtraEditors.ListBoxControl();
            this.AddInputButton = new DevExpress.XtraEditors.SimpleButton();
            this.RemoveInputButton = new DevExpress.XtraEditors.SimpleButton();
            this.HashedColumnsLabel = new DevExpress.XtraEditors.LabelControl();
            this.HashedColumnsListBox = new DevExpress.XtraEditors.ListBoxControl();
            this.OKButton = new DevExpress.XtraEditors.SimpleButton();
            this.CancelButton = new DevExpress.XtraEditors.SimpleButton();
            this.OutputColumnsGroupControl.SuspendLayout();
            this.OutputSettingsPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // NullValueLabel
            // 
            this.NullValueLabel.Location = new System.Drawing.Point(12, 72);
            this.NullValueLabel.Name = "NullValueLabel";
            this.NullValueLabel.Text = "Null Value Character:";
            // 
            // NullValueTextEdit
            // 
            this.NullValueTextEdit.Location = new System.Drawing.Point(140, 69);
            this.NullValueTextEdit.Name = "NullValueTextEdit";
            this.NullValueTextEdit.Size = new System.Drawing.Size(120, 20);
            this.NullValueTextEdit.TabIndex = 0;
            this.NullValueTextEdit.Tag = "Replaces null values, so that joining a null with other values does not give null.";
            // 
            // SeparatorLabel
            // 
            this.SeparatorLabel.Location = new System.Drawing.Point(12, 98);
            this.SeparatorLabel.Name = "SeparatorLabel";
            this.SeparatorLabel.Text = "Separator Character:";
            // 
            // SeparatorTextEdit
            // 
            this.SeparatorTextEdit.Location = new System.Drawing.Point(140, 95);
            this.SeparatorTextEdit.Name = "SeparatorTextEdit";
            this.SeparatorTextEdit.Size = new System.Drawing.Size(120, 20);
            this.SeparatorTextEdit.TabIndex = 1;
            this.SeparatorTextEdit.Tag = "The character the values are joined with.";
            // 
            // EnablePaddingCheckEdit
            // 
            this.EnablePaddingCheckEdit.Location = new System.Drawing.Point(290, 69);
            this.EnablePaddingCheckEdit.Name = "EnablePaddingCheckEdit";
            this.EnablePaddingCheckEdit.Properties.Caption = "Enable Padding";
            this.EnablePaddingCheckEdit.Size = new System.Drawing.Size(150, 19);
            this.EnablePaddingCheckEdit.TabIndex = 2;
            this.EnablePaddingCheckEdit.Tag = "Pads DT_STR and DT_WSTR values with spaces to the column length.";
            // 
            // OutputColumnsGroupControl
            // 
            this.OutputColumnsGroupControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.OutputColumnsGroupControl.Controls.Add(this.OutputColumnsListBox);
            this.OutputColumnsGroupControl.Controls.Add(this.AddOutputButton);
            this.OutputColumnsGroupControl.Controls.Add(this.RemoveOutputButton);
            this.OutputColumnsGroupControl.Controls.Add(this.OutputSettingsPanel);
            this.OutputColumnsGroupControl.Location = new System.Drawing.Point(12, 125);
            this.OutputColumnsGroupControl.Name = "OutputColumnsGroupControl";
            this.OutputColumnsGroupControl.Size = new System.Drawing.Size(563, 295);
            this.OutputColumnsGroupControl.TabIndex = 3;
            this.OutputColumnsGroupControl.Text = "Hash Output Columns";
            // 
            // OutputColumnsListBox
            // 
            this.OutputColumnsListBox.Location = new System.Drawing.Point(8, 25);
            this.OutputColumnsListBox.Name = "OutputColumnsListBox";
            this.OutputColumnsListBox.Size = new System.Drawing.Size(170, 230);
            this.OutputColumnsListBox.TabIndex = 0;
            this.OutputColumnsListBox.SelectedIndexChanged += new System.EventHandler(this.OutputColumnsListBox_SelectedIndexChanged);
            // 
            // AddOutputButton
            // 
            this.AddOutputButton.Location = new System.Drawing.Point(8, 262);
            this.AddOutputButton.Name = "AddOutputButton";
            this.AddOutputButton.Size = new System.Drawing.Size(80, 23);
            this.AddOutputButton.TabIndex = 1;
            this.AddOutputButton.Text = "&Add";
            this.AddOutputButton.Click += new System.EventHandler(this.AddOutputButton_Click);
            // 
            // RemoveOutputButton
            // 
            this.RemoveOutputButton.Location = new System.Drawing.Point(98, 262);
            this.RemoveOutputButton.Name = "RemoveOutputButton";
            this.RemoveOutputButton.Size = new System.Drawing.Size(80, 23);
            this.RemoveOutputButton.TabIndex = 2;
            this.RemoveOutputButton.Text = "&Remove";
            this.RemoveOutputButton.Click += new System.EventHandler(this.RemoveOutputButton_Click);
            // 
            // OutputSettingsPanel
            // 
            this.OutputSettingsPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.OutputSettingsPanel.Controls.Add(this.OutputNameLabel);
            this.OutputSettingsPanel.Controls.Add(this.OutputNameTextEdit);
            this.OutputSettingsPanel.Controls.Add(this.AlgorithmLabel);
            this.OutputSettingsPanel.Controls.Add(this.AlgorithmComboBox);
            this.OutputSettingsPanel.Controls.Add(this.AvailableColumnsLabel);
            this.OutputSettingsPanel.Controls.Add(this.AvailableColumnsListBox);
            this.OutputSettingsPanel.Controls.Add(this.AddInputButton);
            this.OutputSettingsPanel.Controls.Add(this.RemoveInputButton);
            this.OutputSettingsPanel.Controls.Add(this.HashedColumnsLabel);
            this.OutputSettingsPanel.Controls.Add(this.HashedColumnsListBox);
            this.OutputSettingsPanel.Location = new System.Drawing.Point(186, 22);
            this.OutputSettingsPanel.Name = "OutputSettingsPanel";
            this.OutputSettingsPanel.Size = new System.Drawing.Size(370, 265);
            this.OutputSettingsPanel.TabIndex = 3;
            // 
            // OutputNameLabel
            // 
            this.OutputNameLabel.Location = new System.Drawing.Point(4, 6);
            this.OutputNameLabel.Name = "OutputNameLabel";
            this.OutputNameLabel.Text = "Output Column Name:";
            // 
            // OutputNameTextEdit
            // 
            this.OutputNameTextEdit.Location = new System.Drawing.Point(130, 3);
            this.OutputNameTextEdit.Name = "OutputNameTextEdit";
            this.OutputNameTextEdit.Size = new System.Drawing.Size(235, 20);
            this.OutputNameTextEdit.TabIndex = 0;
            // 
            // AlgorithmLabel
            // 
            this.AlgorithmLabel.Location = new System.Drawing.Point(4, 32);
            this.AlgorithmLabel.Name = "AlgorithmLabel";
            this.AlgorithmLabel.Text = "Hash Algorithm:";
            // 
            // AlgorithmComboBox
            // 
            this.AlgorithmComboBox.Location = new System.Drawing.Point(130, 29);
            this.AlgorithmComboBox.Name = "AlgorithmComboBox";
            this.AlgorithmComboBox.Size = new System.Drawing.Size(235, 20);
            this.AlgorithmComboBox.TabIndex = 1;
            // 
            // AvailableColumnsLabel
            // 
            this.AvailableColumnsLabel.Location = new System.Drawing.Point(4, 58);
            this.AvailableColumnsLabel.Name = "AvailableColumnsLabel";
            this.AvailableColumnsLabel.Text = "Input columns:";
            // 
            // AvailableColumnsListBox
            // 
            this.AvailableColumnsListBox.Location = new System.Drawing.Point(4, 76);
            this.AvailableColumnsListBox.Name = "AvailableColumnsListBox";
            this.AvailableColumnsListBox.Size = new System.Drawing.Size(150, 185);
            this.AvailableColumnsListBox.TabIndex = 2;
            // 
            // AddInputButton
            // 
            this.AddInputButton.Location = new System.Drawing.Point(160, 120);
            this.AddInputButton.Name = "AddInputButton";
            this.AddInputButton.Size = new System.Drawing.Size(50, 23);
            this.AddInputButton.TabIndex = 3;
            this.AddInputButton.Text = ">";
            this.AddInputButton.Click += new System.EventHandler(this.AddInputButton_Click);
            // 
            // RemoveInputButton
            // 
            this.RemoveInputButton.Location = new System.Drawing.Point(160, 150);
            this.RemoveInputButton.Name = "RemoveInputButton";
            this.RemoveInputButton.Size = new System.Drawing.Size(50, 23);
            this.RemoveInputButton.TabIndex = 4;
            this.RemoveInputButton.Text = "<";
            this.RemoveInputButton.Click += new System.EventHandler(this.RemoveInputButton_Click);
            // 
            // HashedColumnsLabel
            // 
            this.HashedColumnsLabel.Location = new System.Drawing.Point(215, 58);
            this.HashedColumnsLabel.Name = "HashedColumnsLabel";
            this.HashedColumnsLabel.Text = "Hashed, joined in this order:";
            // 
            // HashedColumnsListBox
            // 
            this.HashedColumnsListBox.Location = new System.Drawing.Point(215, 76);
            this.HashedColumnsListBox.Name = "HashedColumnsListBox";
            this.HashedColumnsListBox.Size = new System.Drawing.Size(150, 185);
            this.HashedColumnsListBox.TabIndex = 5;
            // 
            // OKButton
            // 
            this.OKButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.OKButton.Location = new System.Drawing.Point(425, 430);
            this.OKButton.Name = "OKButton";
            this.OKButton.Size = new System.Drawing.Size(72, 23);
            this.OKButton.TabIndex = 5;
            this.OKButton.Text = "&OK";
            this.OKButton.Click += new System.EventHandler(this.OKButton_Click);
            // 
            // CancelButton
            // 
            this.CancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.CancelButton.Location = new System.Drawing.Point(503, 430);
            this.CancelButton.Name = "CancelButton";
            this.CancelButton.Size = new System.Drawing.Size(72, 23);
            this.CancelButton.TabIndex = 4;
            this.CancelButton.Text = "&Cancel";
            // 
            // HashTransformForm
            // 
            this.ClientSize = new System.Drawing.Size(587, 538);
            this.Controls.Add(this.NullValueLabel);
            this.Controls.Add(this.NullValueTextEdit);
            this.Controls.Add(this.SeparatorLabel);
            this.Controls.Add(this.SeparatorTextEdit);
            this.Controls.Add(this.EnablePaddingCheckEdit);
            this.Controls.Add(this.OutputColumnsGroupControl);
            this.Controls.Add(this.OKButton);
            this.Controls.Add(this.CancelButton);
            this.Name = "HashTransformForm";
            this.Text = "Hash Transform";
            this.Load += new System.EventHandler(this.HashTransformForm_Load);
            this.OutputColumnsGroupControl.ResumeLayout(false);
            this.OutputSettingsPanel.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private DevExpress.XtraEditors.LabelControl NullValueLabel;
        private DevExpress.XtraEditors.TextEdit NullValueTextEdit;
        private DevExpress.XtraEditors.LabelControl SeparatorLabel;
        private DevExpress.XtraEditors.TextEdit SeparatorTextEdit;
        private DevExpress.XtraEditors.CheckEdit EnablePaddingCheckEdit;
        private DevExpress.XtraEditors.GroupControl OutputColumnsGroupControl;
        private DevExpress.XtraEditors.ListBoxControl OutputColumnsListBox;
        private DevExpress.XtraEditors.SimpleButton AddOutputButton;
        private DevExpress.XtraEditors.SimpleButton RemoveOutputButton;
        private DevExpress.XtraEditors.PanelControl OutputSettingsPanel;
        private DevExpress.XtraEditors.LabelControl OutputNameLabel;
        private DevExpress.XtraEditors.TextEdit OutputNameTextEdit;
        private DevExpress.XtraEditors.LabelControl AlgorithmLabel;
        private DevExpress.XtraEditors.ComboBoxEdit AlgorithmComboBox;
        private DevExpress.XtraEditors.LabelControl AvailableColumnsLabel;
        private DevExpress.XtraEditors.ListBoxControl AvailableColumnsListBox;
        private DevExpress.XtraEditors.SimpleButton AddInputButton;
        private DevExpress.XtraEditors.SimpleButton RemoveInputButton;
        private DevExpress.XtraEditors.LabelControl HashedColumnsLabel;
        private DevExpress.XtraEditors.ListBoxControl HashedColumnsListBox;
        private DevExpress.XtraEditors.SimpleButton OKButton;
        private DevExpress.XtraEditors.SimpleButton CancelButton;
    }
}
