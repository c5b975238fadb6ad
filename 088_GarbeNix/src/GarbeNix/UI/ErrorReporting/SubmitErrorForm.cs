using System;
using System.Drawing;
using System.Windows.Forms;
using ActivityLogs;
using GarbeNix.UI.Branding;

namespace GarbeNix.UI.ErrorReporting
{
    /// <summary>
    /// Asks for a description of what the user was doing and an email address before an error
    /// report is sent, and shows the report that would be sent.
    /// </summary>
    internal class SubmitErrorForm : Form
    {
        private readonly Func<string, string, string> getXml;
        private readonly TextBox descriptionTextBox;
        private readonly TextBox emailTextBox;

        /// <param name="emailAddress">The address entered last time, or null.</param>
        /// <param name="text">The description entered last time, or null.</param>
        /// <param name="getXml">Builds the report XML from (email address, description).</param>
        public SubmitErrorForm(string emailAddress, string text, Func<string, string, string> getXml)
        {
            if (getXml == null)
            {
                throw new ArgumentNullException("getXml");
            }

            this.getXml = getXml;

            var header = new MirrorHeader { Dock = DockStyle.Top, Height = 63, BackColor = Color.White, Text = ActivityMessages.SubmitErrorForm_Prompt, Image = ImageResources.SubmitError48 };
            var layout = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 1, RowCount = 4, Padding = new Padding(8) };
            layout.RowStyles.Add(new RowStyle());
            layout.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            layout.RowStyles.Add(new RowStyle());
            layout.RowStyles.Add(new RowStyle());
            this.descriptionTextBox = new TextBox { Multiline = true, ScrollBars = ScrollBars.Vertical, Dock = DockStyle.Fill, Text = text ?? string.Empty };
            this.emailTextBox = new TextBox { Dock = DockStyle.Fill, Text = emailAddress ?? string.Empty };
            layout.Controls.Add(new Label { AutoSize = true, Text = ActivityMessages.SubmitErrorForm_ProblemDescription }, 0, 0);
            layout.Controls.Add(this.descriptionTextBox, 0, 1);
            layout.Controls.Add(new Label { AutoSize = true, Text = ActivityMessages.SubmitErrorForm_EmailAddress }, 0, 2);
            layout.Controls.Add(this.emailTextBox, 0, 3);

            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true, Padding = new Padding(8) };
            var cancelButton = new Button { Text = ActivityMessages.Global_Cancel, DialogResult = DialogResult.Cancel };
            var okButton = new Button { Text = ActivityMessages.Global_OK, DialogResult = DialogResult.OK };
            var previewButton = new Button { Text = ActivityMessages.SubmitErrorForm_Preview, AutoSize = true };
            previewButton.Click += (s, e) => this.ShowPreview();
            buttons.Controls.Add(cancelButton);
            buttons.Controls.Add(okButton);
            buttons.Controls.Add(previewButton);

            this.Controls.Add(layout);
            this.Controls.Add(header);
            this.Controls.Add(buttons);
            this.AcceptButton = okButton;
            this.CancelButton = cancelButton;
            this.ClientSize = new Size(456, 362);
            this.FormBorderStyle = FormBorderStyle.SizableToolWindow;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = ActivityMessages.SubmitErrorForm_Title;
        }

        /// <summary>The description the user entered.</summary>
        public string EnteredText
        {
            get { return this.descriptionTextBox.Text; }
        }

        /// <summary>The email address the user entered.</summary>
        public string EnteredEmailAddress
        {
            get { return this.emailTextBox.Text; }
        }

        private void ShowPreview()
        {
            using (var preview = new Form())
            {
                preview.Text = ActivityMessages.PreviewErrorSubmissionForm_Title;
                preview.ClientSize = new Size(600, 400);
                preview.StartPosition = FormStartPosition.CenterParent;
                preview.ShowInTaskbar = false;
                preview.Controls.Add(new TextBox
                {
                    Multiline = true,
                    ReadOnly = true,
                    ScrollBars = ScrollBars.Both,
                    WordWrap = false,
                    Dock = DockStyle.Fill,
                    Text = this.getXml(this.EnteredEmailAddress, this.EnteredText)
                });
                preview.ShowDialog(this);
            }
        }
    }
}
