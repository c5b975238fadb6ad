using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.UI.DisplayElements
{
    /// <summary>
    /// A label that draws its text in one of the <see cref="UILabelType"/> styles, optionally
    /// wrapping, shortening long file paths with an ellipsis, and sizing itself to its text.
    /// </summary>
    public class VistaLabel : Control, ISupportInitialize
    {
        private static readonly Color InstructionColor = Color.FromArgb(0, 51, 153);
        private bool _autoSizeHeight;
        private bool _autoSizeWidth;
        private bool _fileNameEllipsis;
        private bool _initializing;
        private UILabelType _labelType = UILabelType.Normal;
        private bool _wrap = true;

        public VistaLabel()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.SupportsTransparentBackColor, true);
            SetStyle(ControlStyles.Selectable, false);
            TabStop = false;
        }

        [DefaultValue(false)]
        public bool AutoSizeHeight
        {
            get { return _autoSizeHeight; }
            set
            {
                _autoSizeHeight = value;
                DoLayout();
            }
        }

        [DefaultValue(false)]
        public bool AutoSizeWidth
        {
            get { return _autoSizeWidth; }
            set
            {
                _autoSizeWidth = value;
                DoLayout();
            }
        }

        /// <summary>
        /// Shortens text that does not fit in the middle of the path rather than at its end.
        /// </summary>
        [DefaultValue(false)]
        public bool FileNameEllipsis
        {
            get { return _fileNameEllipsis; }
            set
            {
                _fileNameEllipsis = value;
                Invalidate();
            }
        }

        [DefaultValue(UILabelType.Normal)]
        public UILabelType UILabelType
        {
            get { return _labelType; }
            set
            {
                _labelType = value;
                DoLayout();
                Invalidate();
            }
        }

        [DefaultValue(true)]
        public bool Wrap
        {
            get { return _wrap; }
            set
            {
                _wrap = value;
                DoLayout();
                Invalidate();
            }
        }

        private Font EffectiveFont
        {
            get
            {
                switch (_labelType)
                {
                    case UILabelType.MainInstruction:
                        return new Font(Font.FontFamily, Font.Size * 4 / 3, FontStyle.Regular);
                    case UILabelType.Instruction:
                        return new Font(Font.FontFamily, Font.Size * 10 / 9, FontStyle.Regular);
                    case UILabelType.Emphasized:
                        return new Font(Font, FontStyle.Bold);
                    default:
                        return new Font(Font, Font.Style);
                }
            }
        }

        private Color EffectiveColor
        {
            get
            {
                return (_labelType == UILabelType.MainInstruction || _labelType == UILabelType.Instruction) ? InstructionColor : ForeColor;
            }
        }

        private TextFormatFlags Flags
        {
            get
            {
                TextFormatFlags flags = TextFormatFlags.NoPrefix | TextFormatFlags.NoPadding;
                if (_fileNameEllipsis)
                {
                    flags |= TextFormatFlags.PathEllipsis | TextFormatFlags.SingleLine;
                }
                else if (_wrap)
                {
                    flags |= TextFormatFlags.WordBreak;
                }
                else
                {
                    flags |= TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis;
                }

                return flags;
            }
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            DoLayout();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            using (Font font = EffectiveFont)
            {
                TextRenderer.DrawText(e.Graphics, Text, font, ClientRectangle, Enabled ? EffectiveColor : SystemColors.GrayText, Flags);
            }
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            if (_autoSizeHeight && !_autoSizeWidth)
            {
                DoLayout();
            }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            DoLayout();
            Invalidate();
        }

        /// <summary>
        /// Holds back sizing while the designer code sets the properties.
        /// </summary>
        public void BeginInit()
        {
            _initializing = true;
        }

        public void EndInit()
        {
            _initializing = false;
            DoLayout();
        }

        /// <summary>
        /// Sizes the label to its text as AutoSizeWidth and AutoSizeHeight ask.
        /// </summary>
        public void DoLayout()
        {
            if (_initializing || (!_autoSizeHeight && !_autoSizeWidth))
            {
                return;
            }

            using (Font font = EffectiveFont)
            {
                Size proposed = _autoSizeWidth ? new Size(int.MaxValue, int.MaxValue) : new Size(Math.Max(1, Width), int.MaxValue);
                Size size = TextRenderer.MeasureText(string.IsNullOrEmpty(Text) ? " " : Text, font, proposed, Flags);
                int width = _autoSizeWidth ? size.Width : Width;
                int height = _autoSizeHeight ? size.Height : Height;
                if (width != Width || height != Height)
                {
                    Size = new Size(width, height);
                }
            }
        }
    }
}
