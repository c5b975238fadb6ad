namespace GarbeNix.TaskFactory.Components.UI.Destinations.Xml
{
    partial class XmlDestination2Form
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
            this.ConnectionLabel = new DevExpress.XtraEditors.LabelControl();
            this.ConnectionComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.XsdLabel = new DevExpress.XtraEditors.LabelControl();
            this.XsdMemoEdit = new DevExpress.XtraEditors.MemoEdit();
            this.InputColumnsLabel = new DevExpress.XtraEditors.LabelControl();
            this.InputColumnsListBox = new DevExpress.XtraEditors.ListBoxControl();
            this.OutputEncodingLabel = new DevExpress.XtraEditors.LabelControl();
            this.OutputEncodingComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.GuidSortAlgorithmLabel = new DevExpress.XtraEditors.LabelControl();
            this.GuidSortAlgorithmComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.NewLineHandlingLabel = new DevExpress.XtraEditors.LabelControl();
            this.NewLineHandlingComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.PrettyFormattingCheckEdit = new DevExpress.XtraEditors.CheckEdit();
            this.CheckCharactersCheckEdit = new DevExpress.XtraEditors.CheckEdit();
            this.OmitXmlDeclarationCheckEdit = new DevExpress.XtraEditors.CheckEdit();
            this.NewLineOnAttributesCheckEdit = new DevExpress.XtraEditors.CheckEdit();
            this.OKButton = new DevExpress.XtraEditors.SimpleButton();
            this.CancelButton = new DevExpress.XtraEditors.SimpleButton();
            this.SuspendLayout();
            // 
            // ConnectionLabel
            // 
            this.ConnectionLabel.Text = "File Connection:";
            this.ConnectionLabel.Location = new System.Drawing.Point(12, 72);
            this.ConnectionLabel.Name = "ConnectionLabel";
            // 
            // ConnectionComboBox
            // 
            this.ConnectionComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.ConnectionComboBox.Tag = "The file the XML document is written to.";
            this.ConnectionComboBox.Location = new System.Drawing.Point(150, 69);
            this.ConnectionComboBox.Name = "ConnectionComboBox";
            this.ConnectionComboBox.Size = new System.Drawing.Size(250, 20);
            this.ConnectionComboBox.TabIndex = 1;
            // 
            // XsdLabel
            // 
            this.XsdLabel.Text = "XSD template (an input column is mapped as # and its lineage ID):";
            this.XsdLabel.Location = new System.Drawing.Point(12, 98);
            this.XsdLabel.Name = "XsdLabel";
            // 
            // XsdMemoEdit
            // 
            this.XsdMemoEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.XsdMemoEdit.Tag = "The XSD to use as a template for the XML document.";
            this.XsdMemoEdit.Location = new System.Drawing.Point(12, 116);
            this.XsdMemoEdit.Name = "XsdMemoEdit";
            this.XsdMemoEdit.Size = new System.Drawing.Size(400, 170);
            this.XsdMemoEdit.TabIndex = 3;
            // 
            // InputColumnsLabel
            // 
            this.InputColumnsLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.InputColumnsLabel.Text = "Input columns:";
            this.InputColumnsLabel.Location = new System.Drawing.Point(420, 98);
            this.InputColumnsLabel.Name = "InputColumnsLabel";
            // 
            // InputColumnsListBox
            // 
            this.InputColumnsListBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.InputColumnsListBox.Tag = "The input columns with the lineage IDs the XSD maps them by.";
            this.InputColumnsListBox.Location = new System.Drawing.Point(420, 116);
            this.InputColumnsListBox.Name = "InputColumnsListBox";
            this.InputColumnsListBox.Size = new System.Drawing.Size(155, 170);
            this.InputColumnsListBox.TabIndex = 4;
            // 
            // OutputEncodingLabel
            // 
            this.OutputEncodingLabel.Text = "Output Encoding:";
            this.OutputEncodingLabel.Location = new System.Drawing.Point(12, 298);
            this.OutputEncodingLabel.Name = "OutputEncodingLabel";
            // 
            // OutputEncodingComboBox
            // 
            this.OutputEncodingComboBox.Location = new System.Drawing.Point(150, 295);
            this.OutputEncodingComboBox.Name = "OutputEncodingComboBox";
            this.OutputEncodingComboBox.Size = new System.Drawing.Size(180, 20);
            this.OutputEncodingComboBox.TabIndex = 5;
            // 
            // GuidSortAlgorithmLabel
            // 
            this.GuidSortAlgorithmLabel.Text = "Guid Sort Algorithm:";
            this.GuidSortAlgorithmLabel.Location = new System.Drawing.Point(12, 324);
            this.GuidSortAlgorithmLabel.Name = "GuidSortAlgorithmLabel";
            // 
            // GuidSortAlgorithmComboBox
            // 
            this.GuidSortAlgorithmComboBox.Tag = "The sort algorithm used to sort guid keys.";
            this.GuidSortAlgorithmComboBox.Location = new System.Drawing.Point(150, 321);
            this.GuidSortAlgorithmComboBox.Name = "GuidSortAlgorithmComboBox";
            this.GuidSortAlgorithmComboBox.Size = new System.Drawing.Size(180, 20);
            this.GuidSortAlgorithmComboBox.TabIndex = 7;
            // 
            // NewLineHandlingLabel
            // 
            this.NewLineHandlingLabel.Text = "New Line Handling:";
            this.NewLineHandlingLabel.Location = new System.Drawing.Point(12, 350);
            this.NewLineHandlingLabel.Name = "NewLineHandlingLabel";
            // 
            // NewLineHandlingComboBox
            // 
            this.NewLineHandlingComboBox.Location = new System.Drawing.Point(150, 347);
            this.NewLineHandlingComboBox.Name = "NewLineHandlingComboBox";
            this.NewLineHandlingComboBox.Size = new System.Drawing.Size(180, 20);
            this.NewLineHandlingComboBox.TabIndex = 9;
            // 
            // PrettyFormattingCheckEdit
            // 
            this.PrettyFormattingCheckEdit.Properties.Caption = "Use Pretty Formatting";
            this.PrettyFormattingCheckEdit.Tag = "Writes the XML with line breaks and indentation.";
            this.PrettyFormattingCheckEdit.Location = new System.Drawing.Point(350, 295);
            this.PrettyFormattingCheckEdit.Name = "PrettyFormattingCheckEdit";
            this.PrettyFormattingCheckEdit.Size = new System.Drawing.Size(220, 19);
            this.PrettyFormattingCheckEdit.TabIndex = 10;
            // 
            // CheckCharactersCheckEdit
            // 
            this.CheckCharactersCheckEdit.Properties.Caption = "Check Characters";
            this.CheckCharactersCheckEdit.Location = new System.Drawing.Point(350, 321);
            this.CheckCharactersCheckEdit.Name = "CheckCharactersCheckEdit";
            this.CheckCharactersCheckEdit.Size = new System.Drawing.Size(220, 19);
            this.CheckCharactersCheckEdit.TabIndex = 11;
            // 
            // OmitXmlDeclarationCheckEdit
            // 
            this.OmitXmlDeclarationCheckEdit.Properties.Caption = "Omit Xml Declaration";
            this.OmitXmlDeclarationCheckEdit.Location = new System.Drawing.Point(350, 347);
            this.OmitXmlDeclarationCheckEdit.Name = "OmitXmlDeclarationCheckEdit";
            this.OmitXmlDeclarationCheckEdit.Size = new System.Drawing.Size(220, 19);
            this.OmitXmlDeclarationCheckEdit.TabIndex = 12;
            // 
            // NewLineOnAttributesCheckEdit
            // 
            this.NewLineOnAttributesCheckEdit.Properties.Caption = "New Line On Attributes";
            this.NewLineOnAttributesCheckEdit.Location = new System.Drawing.Point(350, 373);
            this.NewLineOnAttributesCheckEdit.Name = "NewLineOnAttributesCheckEdit";
            this.NewLineOnAttributesCheckEdit.Size = new System.Drawing.Size(220, 19);
            this.NewLineOnAttributesCheckEdit.TabIndex = 13;
            // 
            // OKButton
            // 
            this.OKButton.Text = "&OK";
            this.OKButton.Click += new System.EventHandler(this.OKButton_Click);
            this.OKButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.OKButton.Location = new System.Drawing.Point(425, 430);
            this.OKButton.Name = "OKButton";
            this.OKButton.Size = new System.Drawing.Size(72, 23);
            this.OKButton.TabIndex = 14;
            // 
            // CancelButton
            // 
            this.CancelButton.Text = "&Cancel";
            this.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.CancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.CancelButton.Location = new System.Drawing.Point(503, 430);
            this.CancelButton.Name = "CancelButton";
            this.CancelButton.Size = new System.Drawing.Size(72, 23);
            this.CancelButton.TabIndex = 15;
            // 
            // XmlDestination2Form
            // 
            this.ClientSize = new System.Drawing.Size(587, 538);
            this.Controls.Add(this.ConnectionLabel);
            this.Controls.Add(this.ConnectionComboBox);
            this.Controls.Add(this.XsdLabel);
            this.Controls.Add(this.XsdMemoEdit);
            this.Controls.Add(this.InputColumnsLabel);
            this.Controls.Add(this.InputColumnsListBox);
            this.Controls.Add(this.OutputEncodingLabel);
            this.Controls.Add(this.OutputEncodingComboBox);
            this.Controls.Add(this.GuidSortAlgorithmLabel);
            this.Controls.Add(this.GuidSortAlgorithmComboBox);
            this.Controls.Add(this.NewLineHandlingLabel);
            this.Controls.Add(this.NewLineHandlingComboBox);
            this.Controls.Add(this.PrettyFormattingCheckEdit);
            this.Controls.Add(this.CheckCharactersCheckEdit);
            this.Controls.Add(this.OmitXmlDeclarationCheckEdit);
            this.Controls.Add(this.NewLineOnAttributesCheckEdit);
            this.Controls.Add(this.OKButton);
            this.Controls.Add(this.CancelButton);
            this.Name = "XmlDestination2Form";
            this.Text = "XML Output Destination";
            this.Load += new System.EventHandler(this.XmlDestination2Form_Load);
            this.ResumeLayout(false);
        }

        #endregion

        private DevExpress.XtraEditors.LabelControl ConnectionLabel;
        private DevExpress.XtraEditors.ComboBoxEdit ConnectionComboBox;
        private DevExpress.XtraEditors.LabelControl XsdLabel;
        private DevExpress.XtraEditors.MemoEdit XsdMemoEdit;
        private DevExpress.XtraEditors.LabelControl InputColumnsLabel;
        private DevExpress.XtraEditors.ListBoxControl InputColumnsListBox;
        private DevExpress.XtraEditors.LabelControl OutputEncodingLabel;
        private DevExpress.XtraEditors.ComboBoxEdit OutputEncodingComboBox;
        private DevExpress.XtraEditors.LabelControl GuidSortAlgorithmLabel;
        private DevExpress.XtraEditors.ComboBoxEdit GuidSortAlgorithmComboBox;
        private DevExpress.XtraEditors.LabelControl NewLineHandlingLabel;
        private DevExpress.XtraEditors.ComboBoxEdit NewLineHandlingComboBox;
        private DevExpress.XtraEditors.CheckEdit PrettyFormattingCheckEdit;
        private DevExpress.XtraEditors.CheckEdit CheckCharactersCheckEdit;
        private DevExpress.XtraEditors.CheckEdit OmitXmlDeclarationCheckEdit;
        private DevExpress.XtraEditors.CheckEdit NewLineOnAttributesCheckEdit;
        private DevExpress.XtraEditors.SimpleButton OKButton;
        private DevExpress.XtraEditors.SimpleButton CancelButton;
    }
}
