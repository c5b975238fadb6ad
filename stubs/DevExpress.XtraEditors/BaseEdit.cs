// Stand-in for DevExpress.XtraEditors.BaseEdit and BaseControl (DevExpress.XtraEditors assembly). Every
// editor is a container that hosts one stock WinForms control (TextBox, ComboBox, CheckBox, ...) filling it,
// keeps the edit value, and takes its settings from its repository item (Properties).
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    /// <summary>Tool tip settings shared by the DevExpress controls; shown through ToolTipController or a stock ToolTip.</summary>
    internal sealed class ToolTipState
    {
        private static readonly ToolTip Shared = new ToolTip();
        private readonly Control _owner;
        private string _toolTip;
        private SuperToolTip _superTip;
        private ToolTipController _controller;

        public ToolTipState(Control owner) { _owner = owner; }

        public string ToolTip { get => _toolTip ?? string.Empty; set { _toolTip = value; Apply(); } }
        public SuperToolTip SuperTip { get => _superTip; set { _superTip = value; Apply(); } }
        public ToolTipController Controller { get => _controller; set { _controller = value; Apply(); } }
        public string Title { get; set; } = string.Empty;
        public ToolTipIconType IconType { get; set; }

        private void Apply()
        {
            var text = _superTip != null && !_superTip.IsEmpty ? _superTip.ToString() : _toolTip ?? string.Empty;
            if (_controller != null) _controller.SetToolTip(_owner, text);
            else Shared.SetToolTip(_owner, text);
            foreach (Control child in _owner.Controls)
            {
                if (_controller != null) _controller.SetToolTip(child, text);
                else Shared.SetToolTip(child, text);
            }
        }
    }

    public class BaseControl : Control, ISupportInitialize
    {
        private readonly ToolTipState _tips;
        public BaseControl() { _tips = new ToolTipState(this); }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public string ToolTip { get => _tips.ToolTip; set => _tips.ToolTip = value; }
        public SuperToolTip SuperTip { get => _tips.SuperTip; set => _tips.SuperTip = value; }
        public ToolTipController ToolTipController { get => _tips.Controller; set => _tips.Controller = value; }
        public string ToolTipTitle { get => _tips.Title; set => _tips.Title = value; }
        public ToolTipIconType ToolTipIconType { get => _tips.IconType; set => _tips.IconType = value; }
        public DefaultBoolean AllowHtmlTextInToolTip { get; set; } = DefaultBoolean.Default;
        public virtual void BeginInit() { }
        public virtual void EndInit() { }
    }

    public abstract class BaseEdit : BaseControl
    {
        private RepositoryItem _properties;
        private object _editValue;
        private bool _syncing;
        private ErrorProvider _errorProvider;
        private string _errorText = string.Empty;
        private Control _inner;

        protected BaseEdit()
        {
            SetStyle(ControlStyles.Selectable, true);
            Size = new Size(100, 20);
        }

        public virtual string EditorTypeName => "TextEdit";

        /// <summary>The settings of this editor, created from the registration of EditorTypeName.</summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RepositoryItem Properties
        {
            get
            {
                if (_properties == null)
                {
                    var info = EditorRegistrationInfo.Default.Editors[EditorTypeName];
                    _properties = info != null ? info.CreateRepositoryItem() : new RepositoryItemTextEdit();
                    _properties.OwnerEdit = this;
                    _properties.PropertiesChanged += (s, e) => ApplyProperties();
                    ApplyProperties();
                }
                return _properties;
            }
        }

        /// <summary>The stock control this editor is built on.</summary>
        protected Control InnerControl => _inner;

        protected void SetInnerControl(Control inner)
        {
            _inner = inner;
            inner.Dock = DockStyle.Fill;
            Controls.Add(inner);
            Controls.SetChildIndex(inner, 0);
            inner.Click += (s, e) => OnClick(e);
            inner.DoubleClick += (s, e) => OnDoubleClick(e);
            inner.KeyDown += (s, e) => OnKeyDown(e);
            inner.KeyUp += (s, e) => OnKeyUp(e);
            inner.KeyPress += (s, e) => OnKeyPress(e);
            inner.MouseDown += (s, e) => OnMouseDown(e);
            inner.MouseUp += (s, e) => OnMouseUp(e);
            inner.MouseMove += (s, e) => OnMouseMove(e);
            inner.MouseEnter += (s, e) => OnMouseEnter(e);
            inner.MouseLeave += (s, e) => OnMouseLeave(e);
            inner.TextChanged += (s, e) => OnTextChanged(e);
            inner.DragDrop += (s, e) => OnDragDrop(e);
            inner.DragEnter += (s, e) => OnDragEnter(e);
            inner.DragOver += (s, e) => OnDragOver(e);
            inner.DragLeave += (s, e) => OnDragLeave(e);
            inner.AllowDrop = AllowDrop;
            inner.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right && ContextMenuStrip == null && inner.ContextMenuStrip == null) ShowEditMenu(e.Location); };
        }

        public event BeforeShowMenuEventHandler BeforeShowMenu;

        /// <summary>The edit menu (Cut, Copy, Paste, Select All) of a text editor; BeforeShowMenu handlers may change it.</summary>
        private void ShowEditMenu(Point location)
        {
            var menu = new DevExpress.Utils.Menu.DXPopupMenu();
            if (_inner is TextBoxBase tb)
            {
                menu.Items.Add(new DevExpress.Utils.Menu.DXMenuItem("Undo", (s, e) => tb.Undo()) { Enabled = tb.CanUndo && !tb.ReadOnly });
                menu.Items.Add(new DevExpress.Utils.Menu.DXMenuItem("Cut", (s, e) => tb.Cut()) { Enabled = tb.SelectionLength > 0 && !tb.ReadOnly, BeginGroup = true });
                menu.Items.Add(new DevExpress.Utils.Menu.DXMenuItem("Copy", (s, e) => tb.Copy()) { Enabled = tb.SelectionLength > 0 });
                menu.Items.Add(new DevExpress.Utils.Menu.DXMenuItem("Paste", (s, e) => tb.Paste()) { Enabled = !tb.ReadOnly });
                menu.Items.Add(new DevExpress.Utils.Menu.DXMenuItem("Select All", (s, e) => tb.SelectAll()) { BeginGroup = true });
            }
            var args = new BeforeShowMenuEventArgs(menu) { Location = location };
            BeforeShowMenu?.Invoke(this, args);
            Properties.RaiseBeforeShowMenu(this, args);
            if (menu.Items.Count > 0) menu.ShowPopup(_inner, args.Location);
        }

        public override bool AllowDrop
        {
            get => base.AllowDrop;
            set { base.AllowDrop = value; if (_inner != null) _inner.AllowDrop = value; }
        }

        public override ContextMenuStrip ContextMenuStrip
        {
            get => base.ContextMenuStrip;
            set { base.ContextMenuStrip = value; if (_inner != null) _inner.ContextMenuStrip = value; }
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            if (_inner != null && _inner.CanFocus) _inner.Focus();
        }

        /// <summary>Copies the settings onto the stock control.</summary>
        protected virtual void ApplyProperties()
        {
            if (_inner == null || _properties == null) return;
            _properties.Appearance.ApplyTo(_inner);
        }

        public event EventHandler EditValueChanged;
        public event ChangingEventHandler EditValueChanging;
        public event EventHandler Modified;

        [Bindable(true)]
        public virtual object EditValue
        {
            get => _editValue;
            set => ChangeEditValue(value, true);
        }

        /// <summary>Sets the value; updateInner is false when the stock control already shows it (the user changed it).</summary>
        protected bool ChangeEditValue(object value, bool updateInner)
        {
            if (_syncing) return false;
            if (Equals(_editValue, value))
            {
                if (updateInner) SyncInner();
                return true;
            }
            var changing = new ChangingEventArgs(_editValue, value);
            EditValueChanging?.Invoke(this, changing);
            Properties.RaiseEditValueChanging(this, changing);
            if (changing.Cancel)
            {
                SyncInner();
                return false;
            }
            _editValue = changing.NewValue;
            if (updateInner || !Equals(changing.NewValue, value)) SyncInner();
            if (!updateInner) { IsModified = true; Modified?.Invoke(this, EventArgs.Empty); }
            OnEditValueChanged();
            return true;
        }

        private void SyncInner()
        {
            _syncing = true;
            try { UpdateInnerControl(_editValue); }
            finally { _syncing = false; }
        }

        /// <summary>True while the stock control is being set from the edit value (its change events are then ignored).</summary>
        protected bool IsSyncing => _syncing;

        protected virtual void UpdateInnerControl(object value) { if (_inner != null) _inner.Text = Properties.GetDisplayText(value); }

        protected virtual void OnEditValueChanged()
        {
            EditValueChanged?.Invoke(this, EventArgs.Empty);
            Properties.RaiseEditValueChanged(this, EventArgs.Empty);
        }

        public bool IsModified { get; set; }
        public virtual string EditText => _inner?.Text ?? string.Empty;
        public virtual bool ReadOnly { get => Properties.ReadOnly; set => Properties.ReadOnly = value; }
        public BorderStyles BorderStyle { get => Properties.BorderStyle; set => Properties.BorderStyle = value; }

        [Bindable(true)]
        public override string Text
        {
            get => _inner != null ? _inner.Text : base.Text;
            set
            {
                if (_inner != null) EditValue = value;
                else base.Text = value;
            }
        }

        /// <summary>Text shown beside the editor by an error icon; empty clears it.</summary>
        public string ErrorText
        {
            get => _errorText;
            set
            {
                _errorText = value ?? string.Empty;
                if (_errorProvider == null)
                {
                    if (_errorText.Length == 0) return;
                    _errorProvider = new ErrorProvider { BlinkStyle = ErrorBlinkStyle.NeverBlink };
                }
                _errorProvider.SetError(this, _errorText);
            }
        }

        public ErrorIconAlignment ErrorIconAlignment
        {
            get => _errorProvider?.GetIconAlignment(this) ?? ErrorIconAlignment.MiddleRight;
            set { if (_errorProvider == null) _errorProvider = new ErrorProvider(); _errorProvider.SetIconAlignment(this, value); }
        }

        public virtual void SelectAll() { if (_inner is TextBoxBase tb) tb.SelectAll(); }
        public bool DoValidate()
        {
            var e = new CancelEventArgs();
            OnValidating(e);
            if (e.Cancel) return false;
            OnValidated(EventArgs.Empty);
            return true;
        }
        public virtual void Reset() => EditValue = null;
        public virtual void SendKey(object message, KeyPressEventArgs e) => OnKeyPress(e);

        protected override void OnEnter(EventArgs e) { base.OnEnter(e); Properties.RaiseEnter(this, e); }
        protected override void OnLeave(EventArgs e) { base.OnLeave(e); Properties.RaiseLeave(this, e); }
        protected override void OnValidating(CancelEventArgs e) { base.OnValidating(e); Properties.RaiseValidating(this, e); }
        protected override void OnClick(EventArgs e) { base.OnClick(e); Properties.RaiseClick(this, e); }
        protected override void OnDoubleClick(EventArgs e) { base.OnDoubleClick(e); Properties.RaiseDoubleClick(this, e); }
        protected override void OnKeyDown(KeyEventArgs e) { base.OnKeyDown(e); Properties.RaiseKeyDown(this, e); }
        protected override void OnDragDrop(DragEventArgs e) { base.OnDragDrop(e); Properties.RaiseDragDrop(this, e); }
        protected override void OnDragEnter(DragEventArgs e) { base.OnDragEnter(e); Properties.RaiseDragEnter(this, e); }
        protected override void OnDragOver(DragEventArgs e) { base.OnDragOver(e); Properties.RaiseDragOver(this, e); }

        protected override void Dispose(bool disposing)
        {
            if (disposing) { _errorProvider?.Dispose(); _properties?.Dispose(); }
            base.Dispose(disposing);
        }
    }
}
