/*
 * A modal prompt with a wrapping caption, a text box and OK/Cancel command links. Both buttons
 * only hide the form, which ends ShowDialog, and the caller then reads Cancelled and EnteredValue.
 * KeyPreview lets the form see keys first: Escape cancels, and Return confirms on key up after a
 * key down seen here.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GarbeNix.UI.CommandLinks;
using GarbeNix.UI.DisplayElements;
using GarbeNix.UI.Properties;

namespace GarbeNix.UI.Dialog
{
    internal sealed class InputBoxForm : Form
    {
        private readonly bool _numericOnly;
        /// <summary>
        /// Starts true, so closing the window any way other than OK reads as cancelled.
        /// </summary>
        private bool _cancelled = true;
        /// <summary>
        /// Set on key down so KeyUp only confirms when this form also saw the matching Return
        /// press.
        /// </summary>
        private bool _enterPressed;

        private IContainer components;
        private TableLayoutPanel tableLayoutPanel1;
        private VistaLabel captionLabel;
        private TextBox valueBox;
        private CommandLinkControl okButton;
        private CommandLinkControl cancelButtonX;

        public InputBoxForm(string title, string caption, string defaultValue, bool numericOnly)
        {
            InitializeComponent();

            StartPosition = FormStartPosition.CenterParent;

            _numericOnly = numericOnly;

            Text = title;

            captionLabel.Text = caption;
            // The height computation below reads captionLabel.Height, so the label is laid out
            // with the new text first.
            captionLabel.DoLayout();

            using(var graphics = this.CreateGraphics())
            {
                // Height fits the wrapped caption, the taller command link as it measured its text,
                // and 62 pixels of padding, margins and value row scaled for DPI, plus the frame. A row
                // lower than a link makes the table and the link resize each other without end.
                Height = captionLabel.Height + (int)(62 * (graphics.DpiY / 96f)) + Math.Max(okButton.Height, cancelButtonX.Height) + (Height - ClientRectangle.Height);
            }

            valueBox.Text = defaultValue;

            // Selecting the default makes typing replace it.
            valueBox.SelectAll();
        }

        public bool Cancelled
        {
            get { return _cancelled; }
        }

        public string EnteredValue
        {
            get { return valueBox.Text; }
        }

        private void CancelButtonXClick(object sender, EventArgs e)
        {
            // Leaves _cancelled true; hiding a modal form ends its ShowDialog.
            Hide();
        }

        private void GenericKeyDown(object sender, KeyEventArgs e)
        {
            if(e.KeyCode == Keys.Escape)
            {
                // Stops the Escape key press from reaching the focused control.
                e.SuppressKeyPress = true;
                CancelButtonXClick(sender, e);
            }

            if(e.KeyCode == Keys.Return)
                _enterPressed = true;
        }

        private void InputBoxFormKeyUp(object sender, KeyEventArgs e)
        {
            if(e.KeyCode == Keys.Return && _enterPressed)
                OKButtonClick(sender, e);
        }

        private void OKButtonClick(object sender, EventArgs e)
        {
            _cancelled = false;
            Hide();
        }

        private void ValueBoxKeyPress(object sender, KeyPressEventArgs e)
        {
            if(_numericOnly)
            {
                // Only the digits 0 to 9 and backspace pass, so minus signs, decimal points and
                // spaces are rejected.
                if((e.KeyChar < '0' || e.KeyChar > '9') && e.KeyChar != '\b')
                    e.Handled = true;
            }
            else
            {
                // since we don't have access to the ENTER key event here, just look for the newline character
                if(e.KeyChar == '\n')
                    OKButtonClick(sender, e);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if(disposing && components != null)
                components.Dispose();

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            var resources = new ComponentResourceManager(typeof(InputBoxForm));
            tableLayoutPanel1 = new TableLayoutPanel();
            okButton = new CommandLinkControl();
            cancelButtonX = new CommandLinkControl();
            captionLabel = new VistaLabel();
            valueBox = new TextBox();
            tableLayoutPanel1.SuspendLayout();
            ((ISupportInitialize)captionLabel).BeginInit();
            SuspendLayout();

            // tableLayoutPanel1
            tableLayoutPanel1.ColumnCount = 3;
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 115F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 115F));
            tableLayoutPanel1.Controls.Add(okButton, 1, 2);
            tableLayoutPanel1.Controls.Add(cancelButtonX, 2, 2);
            tableLayoutPanel1.Controls.Add(captionLabel, 0, 0);
            tableLayoutPanel1.Controls.Add(valueBox, 0, 1);
            tableLayoutPanel1.Dock = DockStyle.Fill;
            tableLayoutPanel1.Location = new Point(0, 0);
            tableLayoutPanel1.Name = "tableLayoutPanel1";
            tableLayoutPanel1.Padding = new Padding(12);
            tableLayoutPanel1.RowCount = 3;
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 26F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            tableLayoutPanel1.Size = new Size(447, 155);
            tableLayoutPanel1.TabIndex = 0;

            // okButton
            okButton.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            okButton.AutoWidthAdjust = false;
            okButton.BackColor = Color.Transparent;
            okButton.DisabledGlyph = Resources.OK32;
            okButton.Dock = DockStyle.Bottom;
            okButton.FocusRectColor = null;
            okButton.FocusRectForced = false;
            okButton.FocusRectInhibited = false;
            okButton.ForceDesaturatedGlyph = false;
            okButton.Glyph = Resources.OK32;
            okButton.GlyphOffset = new Point(0, 0);
            okButton.HotGlyph = null;
            okButton.Location = new Point(208, 89);
            okButton.Name = "OKButton";
            okButton.Size = new Size(109, 52);
            okButton.SubInstruction = null;
            okButton.TabIndex = 6;
            okButton.Text = Strings.Global_OK;
            okButton.Click += OKButtonClick;

            // cancelButtonX
            cancelButtonX.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            cancelButtonX.AutoWidthAdjust = false;
            cancelButtonX.BackColor = Color.Transparent;
            cancelButtonX.DisabledGlyph = Resources.Cancel32;
            cancelButtonX.Dock = DockStyle.Bottom;
            cancelButtonX.FocusRectColor = null;
            cancelButtonX.FocusRectForced = false;
            cancelButtonX.FocusRectInhibited = false;
            cancelButtonX.ForceDesaturatedGlyph = false;
            cancelButtonX.Glyph = Resources.Cancel32;
            cancelButtonX.GlyphOffset = new Point(0, 0);
            cancelButtonX.HotGlyph = null;
            cancelButtonX.Location = new Point(323, 89);
            cancelButtonX.Name = "CancelButtonX";
            cancelButtonX.Size = new Size(109, 52);
            cancelButtonX.SubInstruction = null;
            cancelButtonX.TabIndex = 5;
            cancelButtonX.Text = Strings.Global_Cancel;
            cancelButtonX.Click += CancelButtonXClick;

            // captionLabel
            captionLabel.AutoSizeHeight = true;
            captionLabel.BackColor = Color.Transparent;
            tableLayoutPanel1.SetColumnSpan(captionLabel, 3);
            captionLabel.FileNameEllipsis = false;
            captionLabel.Font = new Font("Segoe UI", 9F);
            captionLabel.Location = new Point(15, 15);
            captionLabel.Name = "captionLabel";
            captionLabel.Size = new Size(417, 42);
            captionLabel.TabIndex = 0;
            captionLabel.TabStop = false;
            captionLabel.Text = string.Empty;
            captionLabel.UILabelType = UILabelType.Custom;
            captionLabel.Wrap = true;

            // valueBox
            tableLayoutPanel1.SetColumnSpan(valueBox, 3);
            valueBox.Location = new Point(15, 63);
            valueBox.Name = "valueBox";
            valueBox.Size = new Size(416, 20);
            valueBox.TabIndex = 1;
            valueBox.KeyPress += ValueBoxKeyPress;

            // InputBoxForm
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.White;
            ClientSize = new Size(447, 155);
            Controls.Add(tableLayoutPanel1);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Icon = (Icon)resources.GetObject("$this.Icon");
            KeyPreview = true;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "InputBoxForm";
            KeyUp += InputBoxFormKeyUp;
            KeyDown += GenericKeyDown;
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel1.PerformLayout();
            ((ISupportInitialize)captionLabel).EndInit();
            ResumeLayout(false);
        }
    }
}
