// Stand-in for DevExpress.Utils appearance types (DevExpress.Utils assembly): colours, font and text
// options that the editors copy onto the stock WinForms controls they are built on.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum VertAlignment { Default, Top, Center, Bottom }
    public enum WordWrap { Default, Wrap, NoWrap }
    public enum Trimming { Default, None, Character, Word, EllipsisCharacter, EllipsisWord, EllipsisPath }
    public enum HKeyPrefix { Default, None, Show, Hide }
    public enum FormatType { None, Numeric, DateTime, Custom }
    public enum ToolTipIconType { None, Application, Asterisk, Error, Exclamation, Hand, Information, Question, Warning, WindLogo }
    public enum ToolTipLocation { Default, BottomLeft, BottomCenter, BottomRight, TopLeft, TopCenter, TopRight, LeftTop, LeftCenter, LeftBottom, RightTop, RightCenter, RightBottom }

    public class AppearanceOptions
    {
        internal event EventHandler Changed;
        private bool _useBackColor, _useForeColor, _useFont, _useTextOptions, _useBorderColor, _useImage;
        private void Set(ref bool field, bool value) { if (field != value) { field = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool UseBackColor { get => _useBackColor; set => Set(ref _useBackColor, value); }
        public bool UseForeColor { get => _useForeColor; set => Set(ref _useForeColor, value); }
        public bool UseFont { get => _useFont; set => Set(ref _useFont, value); }
        public bool UseTextOptions { get => _useTextOptions; set => Set(ref _useTextOptions, value); }
        public bool UseBorderColor { get => _useBorderColor; set => Set(ref _useBorderColor, value); }
        public bool UseImage { get => _useImage; set => Set(ref _useImage, value); }
    }

    public class TextOptions
    {
        internal event EventHandler Changed;
        private HorzAlignment _h; private VertAlignment _v; private WordWrap _w; private Trimming _t; private HKeyPrefix _p;
        private void Fire() => Changed?.Invoke(this, EventArgs.Empty);
        public HorzAlignment HAlignment { get => _h; set { _h = value; Fire(); } }
        public VertAlignment VAlignment { get => _v; set { _v = value; Fire(); } }
        public WordWrap WordWrap { get => _w; set { _w = value; Fire(); } }
        public Trimming Trimming { get => _t; set { _t = value; Fire(); } }
        public HKeyPrefix HotkeyPrefix { get => _p; set { _p = value; Fire(); } }

        /// <summary>The content alignment that HAlignment and VAlignment describe.</summary>
        public ContentAlignment ToContentAlignment(ContentAlignment fallback)
        {
            if (HAlignment == HorzAlignment.Default && VAlignment == VertAlignment.Default) return fallback;
            int col = HAlignment == HorzAlignment.Center ? 1 : HAlignment == HorzAlignment.Far ? 2 : 0;
            int row = VAlignment == VertAlignment.Center ? 1 : VAlignment == VertAlignment.Bottom ? 2 : 0;
            if (HAlignment == HorzAlignment.Default) col = ((int)Math.Log((int)fallback, 2)) % 4;
            return (ContentAlignment)(1 << (row * 4 + col));
        }
    }

    /// <summary>Colours and font of one element; editors apply the values whose Options.UseXxx flag is set.</summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class AppearanceObject : IDisposable
    {
        private Color _backColor = Color.Empty, _backColor2 = Color.Empty, _foreColor = Color.Empty, _borderColor = Color.Empty;
        private Font _font;
        private Image _image;

        public AppearanceObject()
        {
            Options = new AppearanceOptions();
            TextOptions = new TextOptions();
            Options.Changed += (s, e) => OnChanged();
            TextOptions.Changed += (s, e) => OnChanged();
        }

        public event EventHandler Changed;
        protected virtual void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);

        public AppearanceOptions Options { get; }
        public TextOptions TextOptions { get; }
        public Color BackColor { get => _backColor; set { _backColor = value; OnChanged(); } }
        public Color BackColor2 { get => _backColor2; set { _backColor2 = value; OnChanged(); } }
        public Color ForeColor { get => _foreColor; set { _foreColor = value; OnChanged(); } }
        public Color BorderColor { get => _borderColor; set { _borderColor = value; OnChanged(); } }
        public Font Font { get => _font ?? Control.DefaultFont; set { _font = value; OnChanged(); } }
        public Image Image { get => _image; set { _image = value; OnChanged(); } }

        public void Reset()
        {
            _backColor = _backColor2 = _foreColor = _borderColor = Color.Empty;
            _font = null;
            _image = null;
            OnChanged();
        }

        public void Assign(AppearanceObject source)
        {
            if (source == null) return;
            _backColor = source._backColor; _backColor2 = source._backColor2; _foreColor = source._foreColor;
            _borderColor = source._borderColor; _font = source._font; _image = source._image;
            Options.UseBackColor = source.Options.UseBackColor; Options.UseForeColor = source.Options.UseForeColor;
            Options.UseFont = source.Options.UseFont; Options.UseTextOptions = source.Options.UseTextOptions;
            Options.UseBorderColor = source.Options.UseBorderColor;
            TextOptions.HAlignment = source.TextOptions.HAlignment; TextOptions.VAlignment = source.TextOptions.VAlignment;
            TextOptions.WordWrap = source.TextOptions.WordWrap; TextOptions.Trimming = source.TextOptions.Trimming;
            OnChanged();
        }

        /// <summary>Copies the values in use onto a stock control.</summary>
        public void ApplyTo(Control control)
        {
            if (control == null) return;
            if (Options.UseBackColor && !_backColor.IsEmpty) control.BackColor = _backColor;
            if (Options.UseForeColor && !_foreColor.IsEmpty) control.ForeColor = _foreColor;
            if (Options.UseFont && _font != null) control.Font = _font;
        }

        /// <summary>Copies the values in use onto a grid cell style (selection colours too when asked).</summary>
        public void ApplyTo(DataGridViewCellStyle style, bool includeSelection)
        {
            if (style == null) return;
            if (Options.UseBackColor && !_backColor.IsEmpty) { style.BackColor = _backColor; if (includeSelection) style.SelectionBackColor = ControlPaint.Dark(_backColor, 0.1f); }
            if (Options.UseForeColor && !_foreColor.IsEmpty) { style.ForeColor = _foreColor; if (includeSelection) style.SelectionForeColor = _foreColor; }
            if (Options.UseFont && _font != null) style.Font = _font;
            if (Options.UseTextOptions) style.Alignment = (DataGridViewContentAlignment)TextOptions.ToContentAlignment((ContentAlignment)style.Alignment == 0 ? ContentAlignment.MiddleLeft : (ContentAlignment)style.Alignment);
            if (Options.UseTextOptions && TextOptions.WordWrap != WordWrap.Default) style.WrapMode = TextOptions.WordWrap == WordWrap.Wrap ? DataGridViewTriState.True : DataGridViewTriState.False;
        }

        public void ApplyTo(DataGridViewCellStyle style) => ApplyTo(style, false);

        public void Dispose() { }
        public override string ToString() => string.Empty;
    }

    public class SerializableAppearanceObject : AppearanceObject
    {
        public SerializableAppearanceObject() { }
    }

    /// <summary>Appearances of a page header in its states.</summary>
    public class PageAppearance
    {
        public AppearanceObject Header { get; } = new AppearanceObject();
        public AppearanceObject HeaderActive { get; } = new AppearanceObject();
        public AppearanceObject HeaderDisabled { get; } = new AppearanceObject();
        public AppearanceObject HeaderHotTracked { get; } = new AppearanceObject();
        public AppearanceObject PageClient { get; } = new AppearanceObject();
    }

    public class FormatInfo
    {
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; } = string.Empty;
        public IFormatProvider Format { get; set; }

        public string GetDisplayText(object value)
        {
            if (value == null || value is DBNull) return string.Empty;
            if (FormatType != FormatType.None && !string.IsNullOrEmpty(FormatString))
            {
                if (value is IFormattable f)
                {
                    var fs = FormatString.Contains("{") ? null : FormatString;
                    return fs != null ? f.ToString(fs, Format) : string.Format(Format, FormatString, value);
                }
                if (FormatString.Contains("{")) return string.Format(Format, FormatString, value);
            }
            return Convert.ToString(value);
        }
    }
}
