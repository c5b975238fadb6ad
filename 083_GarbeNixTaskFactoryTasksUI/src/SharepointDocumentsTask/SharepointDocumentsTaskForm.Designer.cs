namespace GarbeNix.TaskFactory.Tasks.UI.SharepointDocumentsTask
{
    partial class SharepointDocumentsTaskForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SharepointDocumentsTaskForm));
            this.ListsComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.LocalFileLabel = new DevExpress.XtraEditors.LabelControl();
            this.FileToDownloadTextbox = new DevExpress.XtraEditors.ButtonEdit();
            this.TaskModeLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
            this.labelControl3 = new DevExpress.XtraEditors.LabelControl();
            this.labelControl2 = new DevExpress.XtraEditors.LabelControl();
            this.labelControl1 = new DevExpress.XtraEditors.LabelControl();
            this.ConnectionComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.RemoteFileLabel = new DevExpress.XtraEditors.LabelControl();
            this.LocalFileTextbox = new DevExpress.XtraEditors.ButtonEdit();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.ExpressionsButton = new DevExpress.XtraEditors.SimpleButton();
            this.btnCancelButton = new DevExpress.XtraEditors.SimpleButton();
            this.SaveButton = new DevExpress.XtraEditors.SimpleButton();
            this.folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
            this.CheckinCheckbox = new DevExpress.XtraEditors.CheckEdit();
            ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).BeginInit();
            this.PanelControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IconPictureBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ListsComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.FileToDownloadTextbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.TaskModeLookupEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ConnectionComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.LocalFileTextbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.CheckinCheckbox.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // PanelControl1
            // 
            this.PanelControl1.Appearance.BackColor = System.Drawing.Color.White;
            this.PanelControl1.Appearance.Options.UseBackColor = true;
            this.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
            this.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = false;
            this.PanelControl1.Size = new System.Drawing.Size(538, 59);
            // 
            // IconPictureBox
            // 
            this.IconPictureBox.Location = new System.Drawing.Point(-557, 5);
            // 
            // TaskNameLabel
            // 
            this.TaskNameLabel.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.TaskNameLabel.Appearance.Options.UseFont = true;
            // 
            // ListsComboBox
            // 
            this.ListsComboBox.Location = new System.Drawing.Point(117, 117);
            this.ListsComboBox.Name = "ListsComboBox";
            this.ListsComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.ListsComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.ListsComboBox.Size = new System.Drawing.Size(409, 20);
            this.ListsComboBox.TabIndex = 16;
            this.ListsComboBox.Click += new System.EventHandler(this.ListsComboBox_Click);
            // 
            // LocalFileLabel
            // 
            this.LocalFileLabel.Location = new System.Drawing.Point(8, 172);
            this.LocalFileLabel.Name = "LocalFileLabel";
            this.LocalFileLabel.Size = new System.Drawing.Size(47, 13);
            this.LocalFileLabel.TabIndex = 15;
            this.LocalFileLabel.Text = "Local File:";
            // 
            // FileToDownloadTextbox
            // 
            this.FileToDownloadTextbox.Location = new System.Drawing.Point(117, 143);
            this.FileToDownloadTextbox.Name = "FileToDownloadTextbox";
            this.FileToDownloadTextbox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.FileToDownloadTextbox.Size = new System.Drawing.Size(409, 20);
            this.FileToDownloadTextbox.TabIndex = 14;
            this.FileToDownloadTextbox.ButtonPressed += new DevExpress.XtraEditors.Controls.ButtonPressedEventHandler(this.FileToDownloadTextbox_ButtonPressed);
            // 
            // TaskModeLookupEdit
            // 
            this.TaskModeLookupEdit.Location = new System.Drawing.Point(117, 91);
            this.TaskModeLookupEdit.Name = "TaskModeLookupEdit";
            this.TaskModeLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.TaskModeLookupEdit.Properties.NullText = "";
            this.TaskModeLookupEdit.Size = new System.Drawing.Size(301, 20);
            this.TaskModeLookupEdit.TabIndex = 13;
            this.TaskModeLookupEdit.EditValueChanged += new System.EventHandler(this.TaskModeLookupEdit_EditValueChanged);
            // 
            // labelControl3
            // 
            this.labelControl3.Location = new System.Drawing.Point(8, 94);
            this.labelControl3.Name = "labelControl3";
            this.labelControl3.Size = new System.Drawing.Size(55, 13);
            this.labelControl3.TabIndex = 12;
            this.labelControl3.Text = "Task Mode:";
            // 
            // labelControl2
            // 
            this.labelControl2.Location = new System.Drawing.Point(8, 120);
            this.labelControl2.Name = "labelControl2";
            this.labelControl2.Size = new System.Drawing.Size(76, 13);
            this.labelControl2.TabIndex = 11;
            this.labelControl2.Text = "Documents List:";
            // 
            // labelControl1
            // 
            this.labelControl1.Location = new System.Drawing.Point(8, 68);
            this.labelControl1.Name = "labelControl1";
            this.labelControl1.Size = new System.Drawing.Size(58, 13);
            this.labelControl1.TabIndex = 9;
            this.labelControl1.Text = "Connection:";
            // 
            // ConnectionComboBox
            // 
            this.ConnectionComboBox.Location = new System.Drawing.Point(117, 65);
            this.ConnectionComboBox.Name = "ConnectionComboBox";
            this.ConnectionComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.ConnectionComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.ConnectionComboBox.Size = new System.Drawing.Size(409, 20);
            this.ConnectionComboBox.TabIndex = 17;
            this.ConnectionComboBox.SelectedIndexChanged += new System.EventHandler(this.ConnectionComboBox_SelectedIndexChanged);
            // 
            // RemoteFileLabel
            // 
            this.RemoteFileLabel.Location = new System.Drawing.Point(8, 146);
            this.RemoteFileLabel.Name = "RemoteFileLabel";
            this.RemoteFileLabel.Size = new System.Drawing.Size(85, 13);
            this.RemoteFileLabel.TabIndex = 19;
            this.RemoteFileLabel.Text = "File To Download:";
            // 
            // LocalFileTextbox
            // 
            this.LocalFileTextbox.Location = new System.Drawing.Point(117, 169);
            this.LocalFileTextbox.Name = "LocalFileTextbox";
            this.LocalFileTextbox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.LocalFileTextbox.Size = new System.Drawing.Size(409, 20);
            this.LocalFileTextbox.TabIndex = 18;
            this.LocalFileTextbox.ButtonPressed += new DevExpress.XtraEditors.Controls.ButtonPressedEventHandler(this.LocalFileTextbox_ButtonPressed);
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.FileName = "openFileDialog1";
            // 
            // ExpressionsButton
            // 
            this.ExpressionsButton.Location = new System.Drawing.Point(8, 195);
            this.ExpressionsButton.Name = "ExpressionsButton";
            this.ExpressionsButton.Size = new System.Drawing.Size(75, 23);
            this.ExpressionsButton.TabIndex = 20;
            this.ExpressionsButton.Text = "&Expressions";
            this.ExpressionsButton.Click += new System.EventHandler(this.ExpressionsButton_Click);
            // 
            // btnCancelButton
            // 
            this.btnCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancelButton.Location = new System.Drawing.Point(451, 195);
            this.btnCancelButton.Name = "btnCancelButton";
            this.btnCancelButton.Size = new System.Drawing.Size(75, 23);
            this.btnCancelButton.TabIndex = 22;
            this.btnCancelButton.Text = "&Cancel";
            // 
            // SaveButton
            // 
            this.SaveButton.Location = new System.Drawing.Point(370, 195);
            this.SaveButton.Name = "SaveButton";
            this.SaveButton.Size = new System.Drawing.Size(75, 23);
            this.SaveButton.TabIndex = 21;
            this.SaveButton.Text = "&OK";
            this.SaveButton.Click += new System.EventHandler(this.SaveButton_Click);
            // 
            // CheckinCheckbox
            // 
            this.CheckinCheckbox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.CheckinCheckbox.Location = new System.Drawing.Point(424, 92);
            this.CheckinCheckbox.Name = "CheckinCheckbox";
            this.CheckinCheckbox.Properties.Caption = "Check in file";
            this.CheckinCheckbox.Size = new System.Drawing.Size(102, 18);
            this.CheckinCheckbox.TabIndex = 23;
            // 
            // SharepointDocumentsTaskForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(538, 298);
            this.Controls.Add(this.CheckinCheckbox);
            this.Controls.Add(this.ExpressionsButton);
            this.Controls.Add(this.btnCancelButton);
            this.Controls.Add(this.SaveButton);
            this.Controls.Add(this.RemoteFileLabel);
            this.Controls.Add(this.LocalFileTextbox);
            this.Controls.Add(this.ConnectionComboBox);
            this.Controls.Add(this.ListsComboBox);
            this.Controls.Add(this.LocalFileLabel);
            this.Controls.Add(this.FileToDownloadTextbox);
            this.Controls.Add(this.TaskModeLookupEdit);
            this.Controls.Add(this.labelControl3);
            this.Controls.Add(this.labelControl2);
            this.Controls.Add(this.labelControl1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimumSize = new System.Drawing.Size(410, 307);
            this.Name = "SharepointDocumentsTaskForm";
            this.Text = "TF Sharepoint Documents Task";
            this.Load += new System.EventHandler(this.SharepointDocumentsTaskForm_Load);
            this.Controls.SetChildIndex(this.PanelControl1, 0);
            this.Controls.SetChildIndex(this.labelControl1, 0);
            this.Controls.SetChildIndex(this.labelControl2, 0);
            this.Controls.SetChildIndex(this.labelControl3, 0);
            this.Controls.SetChildIndex(this.TaskModeLookupEdit, 0);
            this.Controls.SetChildIndex(this.FileToDownloadTextbox, 0);
            this.Controls.SetChildIndex(this.LocalFileLabel, 0);
            this.Controls.SetChildIndex(this.ListsComboBox, 0);
            this.Controls.SetChildIndex(this.ConnectionComboBox, 0);
            this.Controls.SetChildIndex(this.LocalFileTextbox, 0);
            this.Controls.SetChildIndex(this.RemoteFileLabel, 0);
            this.Controls.SetChildIndex(this.SaveButton, 0);
            this.Controls.SetChildIndex(this.btnCancelButton, 0);
            this.Controls.SetChildIndex(this.ExpressionsButton, 0);
            this.Controls.SetChildIndex(this.CheckinCheckbox, 0);
            ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).EndInit();
            this.PanelControl1.ResumeLayout(false);
            this.PanelControl1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IconPictureBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ListsComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.FileToDownloadTextbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.TaskModeLookupEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ConnectionComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.LocalFileTextbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.CheckinCheckbox.Properties)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private DevExpress.XtraEditors.ComboBoxEdit ListsComboBox;
        private DevExpress.XtraEditors.LabelControl LocalFileLabel;
        private DevExpress.XtraEditors.ButtonEdit FileToDownloadTextbox;
        private DevExpress.XtraEditors.LookUpEdit TaskModeLookupEdit;
        private DevExpress.XtraEditors.LabelControl labelControl3;
        private DevExpress.XtraEditors.LabelControl labelControl2;
        private DevExpress.XtraEditors.LabelControl labelControl1;
        private DevExpress.XtraEditors.ComboBoxEdit ConnectionComboBox;
        private DevExpress.XtraEditors.LabelControl RemoteFileLabel;
        private DevExpress.XtraEditors.ButtonEdit LocalFileTextbox;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        internal DevExpress.XtraEditors.SimpleButton ExpressionsButton;
        internal DevExpress.XtraEditors.SimpleButton btnCancelButton;
        internal DevExpress.XtraEditors.SimpleButton SaveButton;
        private System.Windows.Forms.FolderBrowserDialog folderBrowserDialog1;
        internal DevExpress.XtraEditors.CheckEdit CheckinCheckbox;
    }
}
