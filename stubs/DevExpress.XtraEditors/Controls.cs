// Stand-in for the DevExpress.XtraEditors container and plain controls (DevExpress.XtraEditors assembly),
// each derived from the nearest stock control: XtraForm (Form), XtraUserControl (UserControl), SimpleButton
// (Button), GroupControl (GroupBox), PanelControl (Panel), SplitContainerControl (SplitContainer),
// ListBoxControl/ImageListBoxControl (ListBox), CheckedListBoxControl (CheckedListBox); LabelControl is a
// BaseControl that paints its own text.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors
{
    public class XtraForm : Form
    {
        public XtraForm() { }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public bool AllowFormSkin { get; set; } = true;
    }

    public class XtraUserControl : UserControl
    {
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    public class XtraScrollableControl : Panel
    {
        public XtraScrollableControl() { AutoScroll = true; }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    public static class XtraMessageBox
    {
        public static DialogResult Show(string text) => MessageBox.Show(text);
        public static DialogResult Show(string text, string caption) => MessageBox.Show(text, caption);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons) => MessageBox.Show(text, caption, buttons);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => MessageBox.Show(text, caption, buttons, icon);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton) => MessageBox.Show(text, caption, buttons, icon, defaultButton);
        public static DialogResult Show(IWin32Window owner, string text) => MessageBox.Show(owner, text);
        public static DialogResult Show(IWin32Window owner, string text, string caption) => MessageBox.Show(owner, text, caption);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons) => MessageBox.Show(owner, text, caption, buttons);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => MessageBox.Show(owner, text, caption, buttons, icon);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton) => MessageBox.Show(owner, text, caption, buttons, icon, defaultButton);
    }

    /// <summary>A text label painted by itself (a BaseControl, as the DevExpress label is), in the Appearance font and colours.</summary>
    public class LabelControl : BaseControl
    {
        private LabelAutoSizeMode _autoSizeMode = LabelAutoSizeMode.Default;
        private BorderStyles _borderStyle = BorderStyles.Default;
        private ContentAlignment _textAlign = ContentAlignment.TopLeft;
        private bool _autoEllipsis;

        public LabelControl()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor, true);
            SetStyle(ControlStyles.Selectable, false);
            TabStop = false;
            AutoSize = true;
            Appearance.Changed += (s, e) => ApplyAppearance();
        }

        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public bool AllowHtmlString { get; set; }
        public bool LineVisible { get; set; }

        /// <summary>None: fixed size; Horizontal/Default: grows with the text; Vertical: fixed width, wraps.</summary>
        public LabelAutoSizeMode AutoSizeMode
        {
            get => _autoSizeMode;
            set
            {
                _autoSizeMode = value;
                AutoSize = value == LabelAutoSizeMode.Default || value == LabelAutoSizeMode.Horizontal;
            }
        }

        public BorderStyles BorderStyle
        {
            get => _borderStyle;
            set { _borderStyle = value; AdjustSize(); Invalidate(); }
        }

        private int BorderWidth => _borderStyle == BorderStyles.NoBorder || _borderStyle == BorderStyles.Default ? 0 : _borderStyle == BorderStyles.Style3D ? 2 : 1;

        private TextFormatFlags TextFlags
        {
            get
            {
                int col = ((int)Math.Log((int)_textAlign, 2)) % 4, row = ((int)Math.Log((int)_textAlign, 2)) / 4;
                var flags = TextFormatFlags.NoPadding
                    | (col == 1 ? TextFormatFlags.HorizontalCenter : col == 2 ? TextFormatFlags.Right : TextFormatFlags.Left)
                    | (row == 1 ? TextFormatFlags.VerticalCenter : row == 2 ? TextFormatFlags.Bottom : TextFormatFlags.Top);
                if (!AutoSize) flags |= TextFormatFlags.WordBreak;
                if (_autoEllipsis) flags |= TextFormatFlags.EndEllipsis;
                return flags;
            }
        }

        public override Size GetPreferredSize(Size proposedSize)
        {
            // A label of a disposed form, or one that finalizers lay out at shutdown, may have lost its font: it keeps its size.
            var form = FindForm();
            if (IsDisposed || Disposing || Environment.HasShutdownStarted || (form != null && (form.IsDisposed || form.Disposing))) return Size;
            var text = TextRenderer.MeasureText(string.IsNullOrEmpty(Text) ? " " : Text, Font, new Size(int.MaxValue, int.MaxValue), TextFlags);
            if (string.IsNullOrEmpty(Text)) text.Width = 0;
            int border = 2 * BorderWidth;
            return new Size(text.Width + Padding.Horizontal + border, text.Height + Padding.Vertical + border);
        }

        /// <summary>While it grows with the text the label keeps its preferred size (along the sides its dock leaves free).</summary>
        protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
        {
            if (AutoSize)
            {
                var size = GetPreferredSize(Size.Empty);
                if (Dock == DockStyle.None || Dock == DockStyle.Left || Dock == DockStyle.Right) width = size.Width;
                if (Dock == DockStyle.None || Dock == DockStyle.Top || Dock == DockStyle.Bottom) height = size.Height;
            }
            base.SetBoundsCore(x, y, width, height, specified);
        }

        private void AdjustSize()
        {
            if (AutoSize) SetBoundsCore(Left, Top, Width, Height, BoundsSpecified.Size);
        }

        protected override void OnAutoSizeChanged(EventArgs e) { base.OnAutoSizeChanged(e); AdjustSize(); Invalidate(); }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); AdjustSize(); Invalidate(); }
        protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); AdjustSize(); Invalidate(); }
        protected override void OnPaddingChanged(EventArgs e) { base.OnPaddingChanged(e); AdjustSize(); Invalidate(); }
        protected override void OnDockChanged(EventArgs e) { base.OnDockChanged(e); AdjustSize(); }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var bounds = ClientRectangle;
            if (BorderWidth == 2) ControlPaint.DrawBorder3D(e.Graphics, bounds, Border3DStyle.Sunken);
            else if (BorderWidth == 1) ControlPaint.DrawBorder(e.Graphics, bounds, Appearance.Options.UseBorderColor && !Appearance.BorderColor.IsEmpty ? Appearance.BorderColor : SystemColors.ControlDark, ButtonBorderStyle.Solid);
            bounds.Inflate(-BorderWidth, -BorderWidth);
            bounds = new Rectangle(bounds.X + Padding.Left, bounds.Y + Padding.Top, bounds.Width - Padding.Horizontal, bounds.Height - Padding.Vertical);
            TextRenderer.DrawText(e.Graphics, Text, Font, bounds, Enabled ? ForeColor : SystemColors.GrayText, TextFlags);
        }

        private void ApplyAppearance()
        {
            Appearance.ApplyTo(this);
            if (Appearance.Options.UseTextOptions) _textAlign = Appearance.TextOptions.ToContentAlignment(_textAlign);
            _autoEllipsis = Appearance.TextOptions.Trimming == Trimming.EllipsisCharacter || Appearance.TextOptions.Trimming == Trimming.EllipsisWord;
            AdjustSize();
            Invalidate();
        }
    }

    public class SimpleButton : Button
    {
        private readonly ToolTipState _tips;
        public SimpleButton()
        {
            _tips = new ToolTipState(this);
            UseVisualStyleBackColor = true;
            Appearance.Changed += (s, e) => Appearance.ApplyTo(this);
        }
        public new AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public BorderStyles ButtonStyle { get; set; }
        public ImageLocation ImageLocation { get; set; }
        public bool AllowFocus { get => GetStyle(ControlStyles.Selectable); set => SetStyle(ControlStyles.Selectable, value); }
        public DefaultBoolean AllowHtmlTextInToolTip { get; set; }
        public string ToolTip { get => _tips.ToolTip; set => _tips.ToolTip = value; }
        public SuperToolTip SuperTip { get => _tips.SuperTip; set => _tips.SuperTip = value; }
        public ToolTipController ToolTipController { get => _tips.Controller; set => _tips.Controller = value; }
        public string ToolTipTitle { get => _tips.Title; set => _tips.Title = value; }
        public ToolTipIconType ToolTipIconType { get => _tips.IconType; set => _tips.IconType = value; }
    }

    public class GroupControl : GroupBox, ISupportInitialize
    {
        public GroupControl()
        {
            Appearance.Changed += (s, e) => Appearance.ApplyTo(this);
            AppearanceCaption.Changed += (s, e) => { if (AppearanceCaption.Options.UseFont) Font = AppearanceCaption.Font; };
        }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public BorderStyles BorderStyle { get; set; }
        public bool ShowCaption { get; set; } = true;
        public string ToolTip { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class PanelControl : Panel, ISupportInitialize
    {
        public PanelControl() { Appearance.Changed += (s, e) => Appearance.ApplyTo(this); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();

        public new BorderStyles BorderStyle
        {
            get => base.BorderStyle == System.Windows.Forms.BorderStyle.None ? BorderStyles.NoBorder : BorderStyles.Default;
            set => base.BorderStyle = value == BorderStyles.NoBorder ? System.Windows.Forms.BorderStyle.None : value == BorderStyles.Style3D ? System.Windows.Forms.BorderStyle.Fixed3D : System.Windows.Forms.BorderStyle.FixedSingle;
        }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>One side of a SplitContainerControl (a panel filling the stock splitter panel).</summary>
    public class SplitGroupPanel : PanelControl
    {
        public SplitGroupPanel() { Dock = DockStyle.Fill; base.BorderStyle = BorderStyles.NoBorder; }
        public bool ShowCaption { get; set; }
    }

    public class SplitContainerControl : SplitContainer
    {
        private int _splitterPosition = -1;
        private SplitFixedPanel _fixedPanel = SplitFixedPanel.Panel1;
        private SplitPanelVisibility _visibility;

        public SplitContainerControl()
        {
            Panel1 = new SplitGroupPanel();
            Panel2 = new SplitGroupPanel();
            base.Panel1.Controls.Add(Panel1);
            base.Panel2.Controls.Add(Panel2);
            Orientation = Orientation.Vertical;
            base.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            SplitterMoved += KeepSplitterPosition;
        }

        public new SplitGroupPanel Panel1 { get; }
        public new SplitGroupPanel Panel2 { get; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public bool IsSplitterFixed2 { get => IsSplitterFixed; set => IsSplitterFixed = value; }

        /// <summary>True: panels side by side; false: one above the other.</summary>
        public bool Horizontal
        {
            get => Orientation == Orientation.Vertical;
            set { Orientation = value ? Orientation.Vertical : Orientation.Horizontal; ApplySplitterPosition(); }
        }

        public new SplitFixedPanel FixedPanel
        {
            get => _fixedPanel;
            set
            {
                _fixedPanel = value;
                base.FixedPanel = value == SplitFixedPanel.Panel2 ? System.Windows.Forms.FixedPanel.Panel2 : value == SplitFixedPanel.Panel1 ? System.Windows.Forms.FixedPanel.Panel1 : System.Windows.Forms.FixedPanel.None;
                ApplySplitterPosition();
            }
        }

        /// <summary>The size of the fixed panel (Panel2 when FixedPanel is Panel2, else Panel1).</summary>
        public int SplitterPosition
        {
            get => _splitterPosition >= 0 ? _splitterPosition : SplitterDistance;
            set { _splitterPosition = value; ApplySplitterPosition(); }
        }

        public SplitPanelVisibility PanelVisibility
        {
            get => _visibility;
            set { _visibility = value; Panel1Collapsed = value == SplitPanelVisibility.Panel2; Panel2Collapsed = value == SplitPanelVisibility.Panel1; }
        }

        private void ApplySplitterPosition()
        {
            if (_splitterPosition < 0) return;
            int total = Orientation == Orientation.Vertical ? Width : Height;
            int distance = _fixedPanel == SplitFixedPanel.Panel2 ? total - _splitterPosition - SplitterWidth : _splitterPosition;
            int max = total - Panel2MinSize - SplitterWidth;
            if (max < Panel1MinSize) return;
            distance = Math.Max(Panel1MinSize, Math.Min(max, distance));
            if (distance != SplitterDistance) SplitterDistance = distance;
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            if (_fixedPanel != SplitFixedPanel.None) ApplySplitterPosition();
        }

        private void KeepSplitterPosition(object sender, SplitterEventArgs e)
        {
            if (_splitterPosition >= 0)
            {
                int total = Orientation == Orientation.Vertical ? Width : Height;
                _splitterPosition = _fixedPanel == SplitFixedPanel.Panel2 ? total - SplitterDistance - SplitterWidth : SplitterDistance;
            }
        }
    }

    public class BaseListBoxControl : ListBox, ISupportInitialize
    {
        private readonly ToolTipState _tips;
        public BaseListBoxControl() { _tips = new ToolTipState(this); }
        public string ToolTip { get => _tips.ToolTip; set => _tips.ToolTip = value; }
        public SuperToolTip SuperTip { get => _tips.SuperTip; set => _tips.SuperTip = value; }
        public ToolTipController ToolTipController { get => _tips.Controller; set => _tips.Controller = value; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public BorderStyles BorderStyle2 { get; set; }
        public bool HotTrackItems { get; set; }
        public int ItemCount => DataSource != null && DataManager != null ? DataManager.Count : Items.Count;
        public object GetItem(int index) => Items[index];
        public string GetItemText(int index) => GetItemText(Items[index]);
        public object GetItemValue(int index) => Items[index] is ListBoxItem li ? li.Value : FilterItemOnProperty(Items[index], ValueMember);
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class ListBoxControl : BaseListBoxControl
    {
        public ListBoxControl() { IntegralHeight = false; }
    }

    /// <summary>A list box drawing each ImageListBoxItem with its image from ImageList.</summary>
    public class ImageListBoxControl : BaseListBoxControl
    {
        public ImageListBoxControl()
        {
            IntegralHeight = false;
            DrawMode = DrawMode.OwnerDrawFixed;
            ItemHeight = 18;
            Items.CollectionChanged += (s, e) =>
            {
                BeginUpdate();
                base.Items.Clear();
                base.Items.AddRange(Items.ToArray());
                EndUpdate();
            };
        }

        public ImageList ImageList { get; set; }
        public new ImageListBoxItemCollection Items { get; } = new ImageListBoxItemCollection();

        public new object SelectedValue
        {
            get => SelectedItem is ImageListBoxItem i ? i.Value : null;
            set
            {
                for (int n = 0; n < Items.Count; n++) if (Equals(Items[n].Value, value)) { SelectedIndex = n; return; }
                SelectedIndex = -1;
            }
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            if (e.Index < 0 || e.Index >= base.Items.Count) return;
            var item = base.Items[e.Index];
            int x = e.Bounds.Left + 2;
            if (item is ImageListBoxItem ii && ImageList != null && ii.ImageIndex >= 0 && ii.ImageIndex < ImageList.Images.Count)
            {
                e.Graphics.DrawImage(ImageList.Images[ii.ImageIndex], x, e.Bounds.Top + (e.Bounds.Height - ImageList.ImageSize.Height) / 2);
                x += ImageList.ImageSize.Width + 2;
            }
            TextRenderer.DrawText(e.Graphics, GetItemText(item), e.Font, new Rectangle(x, e.Bounds.Top, e.Bounds.Right - x, e.Bounds.Height), e.ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
            e.DrawFocusRectangle();
        }
    }

    /// <summary>A checked list box whose items are CheckedListBoxItems; an item's CheckState and its check box follow each other.</summary>
    public class CheckedListBoxControl : CheckedListBox, ISupportInitialize
    {
        private readonly ToolTipState _tips;
        private bool _syncing;

        public CheckedListBoxControl()
        {
            CheckOnClick = true;
            IntegralHeight = false;
            _tips = new ToolTipState(this);
            Items.CollectionChanged += (s, e) => Refill();
        }

        public new CheckedListBoxItemCollection Items { get; } = new CheckedListBoxItemCollection();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public string ToolTip { get => _tips.ToolTip; set => _tips.ToolTip = value; }
        public SuperToolTip SuperTip { get => _tips.SuperTip; set => _tips.SuperTip = value; }
        public ToolTipController ToolTipController { get => _tips.Controller; set => _tips.Controller = value; }
        public int ItemCount => Items.Count;
        public bool HotTrackItems { get; set; }

        private void Refill()
        {
            _syncing = true;
            try
            {
                BeginUpdate();
                base.Items.Clear();
                foreach (CheckedListBoxItem item in Items)
                {
                    item.CheckStateChanged -= OnItemCheckStateChanged;
                    item.CheckStateChanged += OnItemCheckStateChanged;
                    base.Items.Add(item, item.CheckState);
                }
                EndUpdate();
            }
            finally { _syncing = false; }
        }

        private void OnItemCheckStateChanged(object sender, EventArgs e)
        {
            int index = Items.IndexOf((CheckedListBoxItem)sender);
            if (index < 0 || index >= base.Items.Count || _syncing) return;
            _syncing = true;
            try { SetItemCheckState(index, ((CheckedListBoxItem)sender).CheckState); } finally { _syncing = false; }
        }

        protected override void OnItemCheck(ItemCheckEventArgs ice)
        {
            base.OnItemCheck(ice);
            if (_syncing || ice.Index < 0 || ice.Index >= Items.Count) return;
            _syncing = true;
            try { Items[ice.Index].CheckState = ice.NewValue; } finally { _syncing = false; }
        }

        public void CheckAll() { foreach (CheckedListBoxItem i in Items) i.CheckState = CheckState.Checked; }
        public void UnCheckAll() { foreach (CheckedListBoxItem i in Items) i.CheckState = CheckState.Unchecked; }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraEditors.DXErrorProvider
{
    public enum ErrorType { None, Default, Information, Warning, Critical, User1, User2, User3, User4, User5, User6, User7, User8, User9 }

    /// <summary>An ErrorProvider whose errors carry a severity.</summary>
    public class DXErrorProvider : Component
    {
        private readonly ErrorProvider _provider = new ErrorProvider { BlinkStyle = ErrorBlinkStyle.NeverBlink };
        public DXErrorProvider() { }
        public DXErrorProvider(IContainer container) { container?.Add(this); }
        public ContainerControl ContainerControl { get => _provider.ContainerControl; set => _provider.ContainerControl = value; }
        public bool HasErrors { get; private set; }

        public void SetError(Control control, string errorText) => SetError(control, errorText, ErrorType.Default);
        public void SetError(Control control, string errorText, ErrorType errorType)
        {
            _provider.SetError(control, errorText ?? string.Empty);
            if (!string.IsNullOrEmpty(errorText)) HasErrors = true;
        }
        public string GetError(Control control) => _provider.GetError(control);
        public void ClearErrors() { _provider.Clear(); HasErrors = false; }

        /// <summary>The icon shown for that severity.</summary>
        public static Image GetErrorIconInternal(ErrorType errorType)
        {
            Icon icon;
            switch (errorType)
            {
                case ErrorType.Information: icon = SystemIcons.Information; break;
                case ErrorType.Warning: icon = SystemIcons.Warning; break;
                case ErrorType.None: return null;
                default: icon = SystemIcons.Error; break;
            }
            return new Icon(icon, 16, 16).ToBitmap();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) _provider.Dispose();
            base.Dispose(disposing);
        }
    }
}
