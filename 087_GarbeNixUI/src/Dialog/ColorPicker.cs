/*
 * Shows a colour-choosing dialog made of a 240×200 hue/saturation picture and a 200-pixel
 * brightness strip. Mouse moves only record clamped "temp" positions, and a click, mouse-down or
 * drag commits them to the real positions. UpdateRgbTextFromPos then turns those positions into a
 * colour, shows it in the sample box and RGB labels, and repaints both markers. OK, or Enter
 * pressed and released inside the form, marks the dialog completed. Cancel, Escape or closing any
 * other way leaves SelectedColor returning the colour passed in.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using GarbeNix.UI.CommandLinks;
using GarbeNix.UI.DisplayElements;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Properties;

namespace GarbeNix.UI.Dialog
{
    public class ColorPicker : Form
    {
        /// <summary>
        /// Last colour built from the committed positions; SelectedColor exposes it only once the
        /// dialog has completed.
        /// </summary>
        private Color _colourSelected;
        private bool _completed;
        /// <summary>
        /// Set by KeyDown so that KeyUp completes the dialog only when the Enter press was also
        /// seen by this form; an Enter release without a matching press here is ignored.
        /// </summary>
        private bool _enterPressed;
        private Color _initialColour;
        /// <summary>
        /// Committed positions (_xPos, _yPos, _vPos) drive the colour and markers, while the *Temp
        /// fields follow the mouse. Kept in 1..240 for x and 1..200 for y and v.
        /// </summary>
        private int _vPos = 200;
        private int _vPosTemp = 200;
        private int _xPos;
        private int _xPosTemp;
        private int _yPos;
        private int _yPosTemp;

        public ColorPicker()
        {
            InitializeComponent();
            UpdatePosFromColour(Color.White);

            UpdateRgbTextFromPos();
        }

        public ColorPicker(Color initialColor)
        {
            InitializeComponent();
            UpdatePosFromColour(initialColor);

            UpdateRgbTextFromPos();
        }

        public bool Canceled
        {
            get { return !_completed; }
        }

        public Color SelectedColor
        {
            get
            {
                // Canceled or never-finished dialogs hand back the initial colour, not the last
                // one previewed.
                if (_completed == false)
                    return _initialColour;
                return _colourSelected;
            }
        }

        private void CancelBtnClick(object sender, EventArgs e)
        {
            _completed = false;
            Close();
        }

        private void ColourPickerKeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter && _enterPressed)
            {
                _completed = true;
                Close();
            }
        }

        private void ColoursPictureClick(object sender, EventArgs e)
        {
            _xPos = _xPosTemp;
            _yPos = _yPosTemp;

            UpdateRgbTextFromPos();
        }

        private void ColoursPictureMouseMove(object sender, MouseEventArgs e)
        {
            // The +1 shifts pixels 0..239 to 1..240, and the clamps catch drags outside the
            // picture, e.g. e.X = 300 gives 240 and e.X = -5 gives 1.
            _xPosTemp = e.X + 1;
            if (_xPosTemp > 240)
                _xPosTemp = 240;
            if (_xPosTemp < 1)
                _xPosTemp = 1;

            _yPosTemp = e.Y + 1;
            if (_yPosTemp > 200)
                _yPosTemp = 200;
            if (_yPosTemp < 1)
                _yPosTemp = 1;

            // With a button held, each move commits at once, so dragging updates the colour
            // continuously.
            if (e.Button != MouseButtons.None)
                ColoursPictureClick(this, new EventArgs());
        }

        private void ColoursPicturePaint(object sender, PaintEventArgs e)
        {
            using (var Pen = new Pen(Color.Black))
            {
                // Draws a crosshair as four 5-pixel arms, leaving a 10-pixel gap so the colour
                // under the point stays visible.
                e.Graphics.DrawLine(Pen, _xPos, _yPos - 10, _xPos, _yPos - 5);
                e.Graphics.DrawLine(Pen, _xPos, _yPos + 5, _xPos, _yPos + 10);
                e.Graphics.DrawLine(Pen, _xPos - 10, _yPos, _xPos - 5, _yPos);
                e.Graphics.DrawLine(Pen, _xPos + 5, _yPos, _xPos + 10, _yPos);
            }
        }

        private void GenericKeyDown(object sender, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Enter:
                    _enterPressed = true;
                    break;
                case Keys.Escape:
                    e.SuppressKeyPress = true;
                    _completed = false;
                    Close();
                    break;
            }
        }

        private void OKBtnClick(object sender, EventArgs e)
        {
            _completed = true;
            // Only this path sets DialogResult; Canceled and SelectedColor read _completed
            // instead.
            DialogResult = DialogResult.OK;
            Close();
        }

        private void ShadesPictureMouseDown(object sender, MouseEventArgs e)
        {
            _vPos = _vPosTemp;

            UpdateRgbTextFromPos();
        }

        private void ShadesPictureMouseMove(object sender, MouseEventArgs e)
        {
            // Inverts Y so the top of the strip is brightest, e.g. e.Y = 0 gives 200 and e.Y = 150
            // gives 50.
            _vPosTemp = 200 - e.Y;
            if (_vPosTemp > 200)
                _vPosTemp = 200;
            if (_vPosTemp < 1)
                _vPosTemp = 1;

            if (e.Button != MouseButtons.None)
                ShadesPictureMouseDown(this, e);
        }

        private void ShadesPicturePaint(object sender, PaintEventArgs e)
        {
            using (var Pen = new Pen(Color.Black))
                e.Graphics.DrawLine(Pen, 16, 200 - _vPos, 21, 200 - _vPos);
        }

        // Set the position of the sliders based on the colour
        private void UpdatePosFromColour(Color theColour)
        {
            _initialColour = theColour;
            float Hue, Sat, Bri;
            // Maps hue to 1..240 and saturation and brightness to 1..200, assuming 0..1 fractions.
            // Hue 0.5 gives 120.5, which Convert.ToInt32 rounds to even as 120.
            ColorHelper.RgbToHsb(theColour.R, theColour.G, theColour.B, out Hue, out Sat, out Bri);

            _xPos = Convert.ToInt32(Hue * 239d + 1d);
            _yPos = Convert.ToInt32(Sat * 199d + 1d);
            _vPos = Convert.ToInt32(Bri * 199d + 1d);
        }

        // Update the labels based on the position of the sliders
        private void UpdateRgbTextFromPos()
        {
            // Divides back to fractions, e.g. _xPos 240 gives hue 1.0. The lowest position, 1,
            // gives 1/200 = 0.005, so no component reaches exactly 0.
            _colourSelected = ColorHelper.FromHsb(_xPos/240f, _yPos/200f, _vPos/200f);

            pictureBox1.BackColor = _colourSelected;
            lblRed.Text = _colourSelected.R.ToString(CultureInfo.InvariantCulture);
            // Refresh repaints now rather than waiting for the message loop, so labels keep up
            // during a drag.
            lblRed.Refresh();
            lblGreen.Text = _colourSelected.G.ToString(CultureInfo.InvariantCulture);
            lblGreen.Refresh();
            lblBlue.Text = _colourSelected.B.ToString(CultureInfo.InvariantCulture);
            lblBlue.Refresh();

            shadesPicture.Invalidate();
            shadesPicture.Refresh();
            coloursPicture.Invalidate();
            coloursPicture.Refresh();
            pictureBox1.Refresh();
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(ColorPicker));
            shadesPicture = new PictureBox();
            coloursPicture = new PictureBox();
            pictureBox1 = new PictureBox();
            cancelBtn = new CommandLinkControl();
            okBtn = new CommandLinkControl();
            vistaLabel4 = new VistaLabel();
            vistaLabel3 = new VistaLabel();
            vistaLabel2 = new VistaLabel();
            vistaLabel1 = new VistaLabel();
            lblBlue = new VistaLabel();
            lblGreen = new VistaLabel();
            lblRed = new VistaLabel();
            ((System.ComponentModel.ISupportInitialize)(shadesPicture)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(coloursPicture)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(pictureBox1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(vistaLabel4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(vistaLabel3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(vistaLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(vistaLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(lblBlue)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(lblGreen)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(lblRed)).BeginInit();
            SuspendLayout();
            // 
            // ShadesPicture
            // 
            shadesPicture.Image = (Image)resources.GetObject("ShadesPicture.Image");
            shadesPicture.Location = new Point(258, 12);
            shadesPicture.Name = "ShadesPicture";
            shadesPicture.Size = new Size(25, 200);
            shadesPicture.TabIndex = 1;
            shadesPicture.TabStop = false;
            shadesPicture.MouseMove += ShadesPictureMouseMove;
            shadesPicture.MouseDown += ShadesPictureMouseDown;
            shadesPicture.Paint += ShadesPicturePaint;
            // 
            // ColoursPicture
            // 
            coloursPicture.Image = (Image)resources.GetObject("ColoursPicture.Image");
            coloursPicture.Location = new Point(12, 12);
            coloursPicture.Name = "ColoursPicture";
            coloursPicture.Size = new Size(240, 200);
            coloursPicture.TabIndex = 0;
            coloursPicture.TabStop = false;
            coloursPicture.MouseMove += ColoursPictureMouseMove;
            coloursPicture.Click += ColoursPictureClick;
            coloursPicture.Paint += ColoursPicturePaint;
            // 
            // pictureBox1
            // 
            pictureBox1.Location = new Point(210, 218);
            pictureBox1.Name = "pictureBox1";
            pictureBox1.Size = new Size(73, 58);
            pictureBox1.TabIndex = 6;
            pictureBox1.TabStop = false;
            // 
            // cancelBtn
            // 
            cancelBtn.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            cancelBtn.AutoWidthAdjust = false;
            cancelBtn.BackColor = Color.Transparent;
            cancelBtn.DisabledGlyph = null;
            cancelBtn.FocusRectColor = null;
            cancelBtn.FocusRectForced = false;
            cancelBtn.FocusRectInhibited = false;
            cancelBtn.ForceDesaturatedGlyph = false;
            cancelBtn.Glyph = Resources.Cancel32;
            cancelBtn.GlyphOffset = new Point(0, 0);
            cancelBtn.HotGlyph = null;
            cancelBtn.Location = new Point(176, 282);
            cancelBtn.Name = "CancelBtn";
            cancelBtn.Size = new Size(107, 52);
            cancelBtn.SubInstruction = null;
            cancelBtn.TabIndex = 24;
            cancelBtn.Text = Strings.Global_Cancel;
            cancelBtn.Click += CancelBtnClick;
            // 
            // okBtn
            // 
            okBtn.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            okBtn.AutoWidthAdjust = false;
            okBtn.BackColor = Color.Transparent;
            okBtn.DisabledGlyph = null;
            okBtn.FocusRectColor = null;
            okBtn.FocusRectForced = false;
            okBtn.FocusRectInhibited = false;
            okBtn.ForceDesaturatedGlyph = false;
            okBtn.Glyph = Resources.OK32;
            okBtn.GlyphOffset = new Point(0, 0);
            okBtn.HotGlyph = null;
            okBtn.Location = new Point(63, 282);
            okBtn.Name = "OKBtn";
            okBtn.Size = new Size(107, 52);
            okBtn.SubInstruction = null;
            okBtn.TabIndex = 23;
            okBtn.Text = Strings.Global_OK;
            okBtn.Click += OKBtnClick;
            // 
            // vistaLabel4
            // 
            vistaLabel4.AutoSizeHeight = true;
            vistaLabel4.BackColor = Color.Transparent;
            vistaLabel4.FileNameEllipsis = false;
            vistaLabel4.Font = new Font("Segoe UI", 9F);
            vistaLabel4.Location = new Point(158, 238);
            vistaLabel4.Name = "vistaLabel4";
            vistaLabel4.Size = new Size(46, 14);
            vistaLabel4.TabIndex = 10;
            vistaLabel4.TabStop = false;
            vistaLabel4.Text = Strings.ColorPicker_Sample;
            vistaLabel4.UILabelType = UILabelType.Custom;
            // 
            // vistaLabel3
            // 
            vistaLabel3.AutoSizeHeight = true;
            vistaLabel3.BackColor = Color.Transparent;
            vistaLabel3.FileNameEllipsis = false;
            vistaLabel3.Font = new Font("Segoe UI", 9F);
            vistaLabel3.Location = new Point(34, 258);
            vistaLabel3.Name = "vistaLabel3";
            vistaLabel3.Size = new Size(28, 14);
            vistaLabel3.TabIndex = 9;
            vistaLabel3.TabStop = false;
            vistaLabel3.Text = Strings.ColorPicker_Blue;
            vistaLabel3.UILabelType = UILabelType.Custom;
            // 
            // vistaLabel2
            // 
            vistaLabel2.AutoSizeHeight = true;
            vistaLabel2.BackColor = Color.Transparent;
            vistaLabel2.FileNameEllipsis = false;
            vistaLabel2.Font = new Font("Segoe UI", 9F);
            vistaLabel2.Location = new Point(25, 238);
            vistaLabel2.Name = "vistaLabel2";
            vistaLabel2.Size = new Size(37, 14);
            vistaLabel2.TabIndex = 8;
            vistaLabel2.TabStop = false;
            vistaLabel2.Text = Strings.ColorPicker_Green;
            vistaLabel2.UILabelType = UILabelType.Custom;
            // 
            // vistaLabel1
            // 
            vistaLabel1.AutoSizeHeight = true;
            vistaLabel1.BackColor = Color.Transparent;
            vistaLabel1.FileNameEllipsis = false;
            vistaLabel1.Font = new Font("Segoe UI", 9F);
            vistaLabel1.Location = new Point(37, 218);
            vistaLabel1.Name = "vistaLabel1";
            vistaLabel1.Size = new Size(25, 14);
            vistaLabel1.TabIndex = 7;
            vistaLabel1.TabStop = false;
            vistaLabel1.Text = Strings.ColorPicker_Red;
            vistaLabel1.UILabelType = UILabelType.Custom;
            // 
            // lblBlue
            // 
            lblBlue.AutoSizeHeight = true;
            lblBlue.BackColor = Color.Transparent;
            lblBlue.FileNameEllipsis = false;
            lblBlue.Font = new Font("Segoe UI", 9F);
            lblBlue.Location = new Point(68, 258);
            lblBlue.Name = "lblBlue";
            lblBlue.Size = new Size(54, 14);
            lblBlue.TabIndex = 5;
            lblBlue.TabStop = false;
            lblBlue.Text = string.Empty;
            lblBlue.UILabelType = UILabelType.Custom;
            // 
            // lblGreen
            // 
            lblGreen.AutoSizeHeight = true;
            lblGreen.BackColor = Color.Transparent;
            lblGreen.FileNameEllipsis = false;
            lblGreen.Font = new Font("Segoe UI", 9F);
            lblGreen.Location = new Point(68, 238);
            lblGreen.Name = "lblGreen";
            lblGreen.Size = new Size(54, 14);
            lblGreen.TabIndex = 4;
            lblGreen.TabStop = false;
            lblGreen.Text = string.Empty;
            lblGreen.UILabelType = UILabelType.Custom;
            // 
            // lblRed
            // 
            lblRed.AutoSizeHeight = true;
            lblRed.BackColor = Color.Transparent;
            lblRed.FileNameEllipsis = false;
            lblRed.Font = new Font("Segoe UI", 9F);
            lblRed.Location = new Point(68, 218);
            lblRed.Name = "lblRed";
            lblRed.Size = new Size(54, 14);
            lblRed.TabIndex = 3;
            lblRed.TabStop = false;
            lblRed.Text = string.Empty;
            lblRed.UILabelType = UILabelType.Custom;
            // 
            // ColourPicker
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.White;
            ClientSize = new Size(296, 348);
            Controls.Add(cancelBtn);
            Controls.Add(okBtn);
            Controls.Add(vistaLabel4);
            Controls.Add(vistaLabel3);
            Controls.Add(vistaLabel2);
            Controls.Add(vistaLabel1);
            Controls.Add(pictureBox1);
            Controls.Add(lblBlue);
            Controls.Add(lblGreen);
            Controls.Add(lblRed);
            Controls.Add(shadesPicture);
            Controls.Add(coloursPicture);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            KeyPreview = true;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "ColourPicker";
            Text = Strings.ColorPicker_ChooseColor;
            KeyUp += ColourPickerKeyUp;
            KeyDown += GenericKeyDown;
            ((System.ComponentModel.ISupportInitialize)(shadesPicture)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(coloursPicture)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(pictureBox1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(vistaLabel4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(vistaLabel3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(vistaLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(vistaLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(lblBlue)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(lblGreen)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(lblRed)).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        private PictureBox coloursPicture;
        private PictureBox shadesPicture;
        private VistaLabel lblRed;
        private VistaLabel lblGreen;
        private VistaLabel lblBlue;
        private PictureBox pictureBox1;
        private VistaLabel vistaLabel1;
        private VistaLabel vistaLabel2;
        private VistaLabel vistaLabel3;
        private VistaLabel vistaLabel4;
        private CommandLinkControl cancelBtn;
        private CommandLinkControl okBtn;
    }
}
