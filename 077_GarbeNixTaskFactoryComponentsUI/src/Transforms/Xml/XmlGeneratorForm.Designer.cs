namespace GarbeNix.TaskFactory.Components.UI.Transforms.Xml
{
    partial class XmlGeneratorForm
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
            this.RootElementLabel = new DevExpress.XtraEditors.LabelControl();
            this.RootElementTextEdit = new DevExpress.XtraEditors.TextEdit();
            this.XsdLabel = new DevExpress.XtraEditors.LabelControl();
            this.XsdMemoEdit = new DevExpress.XtraEditors.MemoEdit();
            this.InputColumnsLabel = new DevExpress.XtraEditors.LabelControl();
            this.InputColumnsListBox = new DevExpress.XtraEditors.ListBoxControl();
            this.OutputEncodingLabel = new DevExpress.XtraEditors.LabelControl();
            this.OutputEncodingComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.NewLineHandlingLabel = new DevExpress.XtraEditors.LabelControl();
            this.NewLineHandlingComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.PrettyFormattingCheckEdit = new DevExpress.XtraEditors.CheckEdit();
            this.CheckCharactersCheckEdit = new DevExpress.XtraEditors.CheckEdit();
            this.OmitXmlDeclarationCheckEdit = new DevExpress.XtraEditors.CheckEdit();
            this.NewLineOnAttributesCheckEdit = new DevExpress.XtraEditors.CheckEdit();
            this.UseTemporaryFileCheckEdit = new DevExpress.XtraEditors.CheckEdit();
            this.UseVariableCheckEdit = new DevExpress.XtraEditors.CheckEdit();
            this.TemporaryFileLocationLabel = new DevExpress.XtraEditors.LabelControl();
            this.TemporaryFileLocationTextEdit = new DevExpress.XtraEditors.TextEdit();
            this.OKButton = new DevExpress.XtraEditors.SimpleButton();
            this.CancelButton = new DevExpress.XtraEditors.SimpleButton();
            this.SuspendLayout();
            // 
            // RootElementLabel
            // 
            this.RootElementLabel.Text = "Root Element Name:";
            this.RootElementLabel.Location = new System.Drawing.Point(12, 72);
            this.RootElementLabel.Name = "RootElementLabel";
            // 
            // RootElementTextEdit
            // 
            this.RootElementTextEdit.Tag = "The name for the root element in the XML document.";
            this.RootElementTextEdit.Location = new System.Drawing.Point(150, 69);
            this.RootElementTextEdit.Name = "RootElementTextEdit";
            this.RootElementTextEdit.Size = new System.Drawing.Size(250, 20);
            this.RootElementTextEdit.TabIndex = 1;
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
            this.XsdMemoEdit.Size = new System.Drawing.Size(400, 150);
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
            this.InputColumnsListBox.Size = new System.Drawing.Size(155, 150);
            this.InputColumnsListBox.TabIndex = 4;
            // 
            // OutputEncodingLabel
            // 
            this.OutputEncodingLabel.Text = "Output Encoding:";
            this.OutputEncodingLabel.Location = new System.Drawing.Point(12, 278);
            this.OutputEncodingLabel.Name = "OutputEncodingLabel";
            // 
            // OutputEncodingComboBox
            // 
            this.OutputEncodingComboBox.Location = new System.Drawing.Point(150, 275);
            this.OutputEncodingComboBox.Name = "OutputEncodingComboBox";
            this.OutputEncodingComboBox.Size = new System.Drawing.Size(180, 20);
            this.OutputEncodingComboBox.TabIndex = 5;
            // 
            // NewLineHandlingLabel
            // 
            this.NewLineHandlingLabel.Text = "New Line Handling:";
            this.NewLineHandlingLabel.Location = new System.Drawing.Point(12, 304);
            this.NewLineHandlingLabel.Name = "NewLineHandlingLabel";
            // 
            // NewLineHandlingComboBox
            // 
            this.NewLineHandlingComboBox.Location = new System.Drawing.Point(150, 301);
            this.NewLineHandlingComboBox.Name = "NewLineHandlingComboBox";
            this.NewLineHandlingComboBox.Size = new System.Drawing.Size(180, 20);
            this.NewLineHandlingComboBox.TabIndex = 7;
            // 
            // PrettyFormattingCheckEdit
            // 
            this.PrettyFormattingCheckEdit.Properties.Caption = "Use Pretty Formatting";
            this.PrettyFormattingCheckEdit.Tag = "Writes the XML with line breaks and indentation.";
            this.PrettyFormattingCheckEdit.Location = new System.Drawing.Point(350, 275);
            this.PrettyFormattingCheckEdit.Name = "PrettyFormattingCheckEdit";
            this.PrettyFormattingCheckEdit.Size = new System.Drawing.Size(220, 19);
            this.PrettyFormattingCheckEdit.TabIndex = 8;
            // 
            // CheckCharactersCheckEdit
            // 
            this.CheckCharactersCheckEdit.Properties.Caption = "Check Characters";
            this.CheckCharactersCheckEdit.Location = new System.Drawing.Point(350, 301);
            this.CheckCharactersCheckEdit.Name = "CheckCharactersCheckEdit";
            this.CheckCharactersCheckEdit.Size = new System.Drawing.Size(220, 19);
            this.CheckCharactersCheckEdit.TabIndex = 9;
            // 
            // OmitXmlDeclarationCheckEdit
            // 
            this.OmitXmlDeclarationCheckEdit.Properties.Caption = "Omit Xml Declaration";
            this.OmitXmlDeclarationCheckEdit.Location = new System.Drawing.Point(350, 327);
            this.OmitXmlDeclarationCheckEdit.Name = "OmitXmlDeclarationCheckEdit";
            this.OmitXmlDeclarationCheckEdit.Size = new System.Drawing.Size(220, 19);
            this.OmitXmlDeclarationCheckEdit.TabIndex = 10;
            // 
            // NewLineOnAttributesCheckEdit
            // 
            this.NewLineOnAttributesCheckEdit.Properties.Caption = "New Line On Attributes";
            this.NewLineOnAttributesCheckEdit.Location = new System.Drawing.Point(350, 353);
            this.NewLineOnAttributesCheckEdit.Name = "NewLineOnAttributesCheckEdit";
            this.NewLineOnAttributesCheckEdit.Size = new System.Drawing.Size(220, 19);
            this.NewLineOnAttributesCheckEdit.TabIndex = 11;
            // 
            // UseTemporaryFileCheckEdit
            // 
            this.UseTemporaryFileCheckEdit.Properties.Caption = "Use Temporary File";
            this.UseTemporaryFileCheckEdit.Tag = "Buffers the XML in a file rather than in memory before it is sent to the output.";
            this.UseTemporaryFileCheckEdit.Location = new System.Drawing.Point(12, 330);
            this.UseTemporaryFileCheckEdit.Name = "UseTemporaryFileCheckEdit";
            this.UseTemporaryFileCheckEdit.Size = new System.Drawing.Size(300, 19);
            this.UseTemporaryFileCheckEdit.TabIndex = 12;
            // 
            // UseVariableCheckEdit
            // 
            this.UseVariableCheckEdit.Properties.Caption = "Use Variable For Temporary File Location";
            this.UseVariableCheckEdit.Location = new System.Drawing.Point(12, 356);
            this.UseVariableCheckEdit.Name = "UseVariableCheckEdit";
            this.UseVariableCheckEdit.Size = new System.Drawing.Size(300, 19);
            this.UseVariableCheckEdit.TabIndex = 13;
            // 
            // TemporaryFileLocationLabel
            // 
            this.TemporaryFileLocationLabel.Text = "Temporary File Location:";
            this.TemporaryFileLocationLabel.Location = new System.Drawing.Point(12, 386);
            this.TemporaryFileLocationLabel.Name = "TemporaryFileLocationLabel";
            // 
            // TemporaryFileLocationTextEdit
            // 
            this.TemporaryFileLocationTextEdit.Tag = "The folder (or the variable naming it) of the temporary file; empty uses the temp folder.";
            this.TemporaryFileLocationTextEdit.Location = new System.Drawing.Point(150, 383);
            this.TemporaryFileLocationTextEdit.Name = "TemporaryFileLocationTextEdit";
            this.TemporaryFileLocationTextEdit.Size = new System.Drawing.Size(425, 20);
            this.TemporaryFileLocationTextEdit.TabIndex = 15;
            // 
            // OKButton
            // 
            this.OKButton.Text = "&OK";
            this.OKButton.Click += new System.EventHandler(this.OKButton_Click);
            this.OKButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.OKButton.Location = new System.Drawing.Point(425, 430);
            this.OKButton.Name = "OKButton";
            this.OKButton.Size = new System.Drawing.Size(72, 23);
            this.OKButton.TabIndex = 16;
            // 
            // CancelButton
            // 
            this.CancelButton.Text = "&Cancel";
            this.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.CancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.CancelButton.Location = new System.Drawing.Point(503, 430);
            this.CancelButton.Name = "CancelButton";
            this.CancelButton.Size = new System.Drawing.Size(72, 23);
            this.CancelButton.TabIndex = 17;
            // 
            // XmlGeneratorForm
            // 
            this.ClientSize = new System.Drawing.Size(587, 538);
            this.Controls.Add(this.RootElementLabel);
            this.Controls.Add(this.RootElementTextEdit);
            this.Controls.Add(this.XsdLabel);
            this.Controls.Add(this.XsdMemoEdit);
            this.Controls.Add(this.InputColumnsLabel);
            this.Controls.Add(this.InputColumnsListBox);
            this.Controls.Add(this.OutputEncodingLabel);
            this.Controls.Add(this.OutputEncodingComboBox);
            this.Controls.Add(this.NewLineHandlingLabel);
            this.Controls.Add(this.NewLineHandlingComboBox);
            this.Controls.Add(this.PrettyFormattingCheckEdit);
            this.Controls.Add(this.CheckCharactersCheckEdit);
            this.Controls.Add(this.OmitXmlDeclarationCheckEdit);
            this.Controls.Add(this.NewLineOnAttributesCheckEdit);
            this.Controls.Add(this.UseTemporaryFileCheckEdit);
            this.Controls.Add(this.UseVariableCheckEdit);
            this.Controls.Add(this.TemporaryFileLocationLabel);
            this.Controls.Add(this.TemporaryFileLocationTextEdit);
            this.Controls.Add(this.OKButton);
            this.Controls.Add(this.CancelButton);
            this.Name = "XmlGeneratorForm";
            this.Text = "XML Generator Transform";
            this.Load += new System.EventHandler(this.XmlGeneratorForm_Load);
            this.ResumeLayout(false);
        }

        #endregion

        private DevExpress.XtraEditors.LabelControl RootElementLabel;
        private DevExpress.XtraEditors.TextEdit RootElementTextEdit;
        private DevExpress.XtraEditors.LabelControl XsdLabel;
        private DevExpress.XtraEditors.MemoEdit XsdMemoEdit;
        private DevExpress.XtraEditors.LabelControl InputColumnsLabel;
        private DevExpress.XtraEditors.ListBoxControl InputColumnsListBox;
        private DevExpress.XtraEditors.LabelControl OutputEncodingLabel;
        private DevExpress.XtraEditors.ComboBoxEdit OutputEncodingComboBox;
        private DevExpress.XtraEditors.LabelControl NewLineHandlingLabel;
        private DevExpress.XtraEditors.ComboBoxEdit NewLineHandlingComboBox;
        private DevExpress.XtraEditors.CheckEdit PrettyFormattingCheckEdit;
        private DevExpress.XtraEditors.CheckEdit CheckCharactersCheckEdit;
        private DevExpress.XtraEditors.CheckEdit OmitXmlDeclarationCheckEdit;
        private DevExpress.XtraEditors.CheckEdit NewLineOnAttributesCheckEdit;
        private DevExpress.XtraEditors.CheckEdit UseTemporaryFileCheckEdit;
        private DevExpress.XtraEditors.CheckEdit UseVariableCheckEdit;
        private DevExpress.XtraEditors.LabelControl TemporaryFileLocationLabel;
        private DevExpress.XtraEditors.TextEdit TemporaryFileLocationTextEdit;
        private DevExpress.XtraEditors.SimpleButton OKButton;
        private DevExpress.XtraEditors.SimpleButton CancelButton;
    }
}
