// Stand-in for DevExpress.XtraEditors.Repository (DevExpress.XtraEditors assembly): the settings objects
// ("Properties") of the editors. An editor reads them to set up the stock control it is built on; a grid
// column reads them to choose its cell editor.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Mask;
using DevExpress.XtraEditors.Registrator;

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItem : Component, ISupportInitialize
    {
        private int _initCount;
        private bool _readOnly;
        private string _nullText = string.Empty;
        private BorderStyles _borderStyle;

        public RepositoryItem()
        {
            Appearance.Changed += (s, e) => OnPropertiesChanged();
        }

        /// <summary>Raised when a setting changes, so that the editor that owns the settings applies them.</summary>
        public event EventHandler PropertiesChanged;
        protected internal void OnPropertiesChanged() { if (_initCount == 0) PropertiesChanged?.Invoke(this, EventArgs.Empty); }

        public virtual string EditorTypeName => "TextEdit";
        public BaseEdit OwnerEdit { get; internal set; }
        public string Name { get; set; } = string.Empty;
        public object Tag { get; set; }
        public bool AutoHeight { get; set; } = true;
        public bool ReadOnly { get => _readOnly; set { _readOnly = value; OnPropertiesChanged(); } }
        public virtual string NullText { get => _nullText; set { _nullText = value ?? string.Empty; OnPropertiesChanged(); } }
        public BorderStyles BorderStyle { get => _borderStyle; set { _borderStyle = value; OnPropertiesChanged(); } }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceDisabled { get; } = new AppearanceObject();
        public AppearanceObject AppearanceFocused { get; } = new AppearanceObject();
        public AppearanceObject AppearanceReadOnly { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public FormatInfo EditFormat { get; } = new FormatInfo();
        public bool AllowFocused { get; set; } = true;
        public bool IsLoading => _initCount > 0;

        public event EventHandler EditValueChanged;
        public event ChangingEventHandler EditValueChanging;
        public event ConvertEditValueEventHandler FormatEditValue;
        public event ConvertEditValueEventHandler ParseEditValue;
        public event EventHandler Enter;
        public event EventHandler Leave;
        public event CancelEventHandler Validating;
        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public event KeyEventHandler KeyDown;
        public event DragEventHandler DragDrop;
        public event DragEventHandler DragEnter;
        public event DragEventHandler DragOver;
        public event BeforeShowMenuEventHandler BeforeShowMenu;
        public virtual void RaiseDragDrop(object sender, DragEventArgs e) => DragDrop?.Invoke(sender, e);
        public virtual void RaiseDragEnter(object sender, DragEventArgs e) => DragEnter?.Invoke(sender, e);
        public virtual void RaiseDragOver(object sender, DragEventArgs e) => DragOver?.Invoke(sender, e);
        public virtual void RaiseBeforeShowMenu(object sender, BeforeShowMenuEventArgs e) => BeforeShowMenu?.Invoke(sender, e);

        public virtual void RaiseEditValueChanged(object sender, EventArgs e) => EditValueChanged?.Invoke(sender, e);
        public virtual void RaiseEditValueChanging(object sender, ChangingEventArgs e) => EditValueChanging?.Invoke(sender, e);
        public virtual void RaiseEnter(object sender, EventArgs e) => Enter?.Invoke(sender, e);
        public virtual void RaiseLeave(object sender, EventArgs e) => Leave?.Invoke(sender, e);
        public virtual void RaiseValidating(object sender, CancelEventArgs e) => Validating?.Invoke(sender, e);
        public virtual void RaiseClick(object sender, EventArgs e) => Click?.Invoke(sender, e);
        public virtual void RaiseDoubleClick(object sender, EventArgs e) => DoubleClick?.Invoke(sender, e);
        public virtual void RaiseKeyDown(object sender, KeyEventArgs e) => KeyDown?.Invoke(sender, e);

        /// <summary>The edit value as the editor shows it (FormatEditValue, then DisplayFormat).</summary>
        public virtual string GetDisplayText(object editValue)
        {
            var args = new ConvertEditValueEventArgs(editValue);
            FormatEditValue?.Invoke(this, args);
            var value = args.Value;
            if (value == null || value is DBNull) return NullText;
            return DisplayFormat.GetDisplayText(value);
        }

        /// <summary>The value typed text stands for (ParseEditValue, if handled).</summary>
        public virtual object ParseText(object text)
        {
            var args = new ConvertEditValueEventArgs(text);
            ParseEditValue?.Invoke(this, args);
            return args.Value;
        }

        public virtual void BeginInit() => _initCount++;
        public virtual void EndInit() { if (_initCount > 0 && --_initCount == 0) OnPropertiesChanged(); }
        public void BeginUpdate() => BeginInit();
        public void EndUpdate() => EndInit();

        /// <summary>Builds a new editor of the registered kind that uses a copy of these settings.</summary>
        public virtual BaseEdit CreateEditor()
        {
            var info = EditorRegistrationInfo.Default.Editors[EditorTypeName];
            var edit = info != null ? (BaseEdit)Activator.CreateInstance(info.EditorType) : new TextEdit();
            edit.Properties.Assign(this);
            return edit;
        }

        /// <summary>Copies the settings of another item of the same kind.</summary>
        public virtual void Assign(RepositoryItem item)
        {
            if (item == null || item == this) return;
            BeginInit();
            try
            {
                _readOnly = item._readOnly; _nullText = item._nullText; _borderStyle = item._borderStyle;
                AutoHeight = item.AutoHeight; Tag = item.Tag;
                Appearance.Assign(item.Appearance);
                DisplayFormat.FormatType = item.DisplayFormat.FormatType; DisplayFormat.FormatString = item.DisplayFormat.FormatString;
                EditFormat.FormatType = item.EditFormat.FormatType; EditFormat.FormatString = item.EditFormat.FormatString;
                EditValueChanged += item.EditValueChanged; EditValueChanging += item.EditValueChanging;
                FormatEditValue += item.FormatEditValue; ParseEditValue += item.ParseEditValue;
            }
            finally { EndInit(); }
        }
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        private char _passwordChar;
        private int _maxLength;
        private CharacterCasing _casing;
        public RepositoryItemTextEdit() { Mask.Changed += (s, e) => OnPropertiesChanged(); }
        public override string EditorTypeName => "TextEdit";
        public MaskProperties Mask { get; } = new MaskProperties();
        public char PasswordChar { get => _passwordChar; set { _passwordChar = value; OnPropertiesChanged(); } }
        public int MaxLength { get => _maxLength; set { _maxLength = value; OnPropertiesChanged(); } }
        public CharacterCasing CharacterCasing { get => _casing; set { _casing = value; OnPropertiesChanged(); } }
        public bool UseSystemPasswordChar { get; set; }
        public bool HideSelection { get; set; } = true;

        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemTextEdit t)
            {
                _passwordChar = t._passwordChar; _maxLength = t._maxLength; _casing = t._casing;
                Mask.MaskType = t.Mask.MaskType; Mask.EditMask = t.Mask.EditMask;
            }
        }
    }

    public class RepositoryItemMemoEdit : RepositoryItemTextEdit
    {
        private ScrollBars _scrollBars = ScrollBars.Vertical;
        private bool _wordWrap = true;
        public override string EditorTypeName => "MemoEdit";
        public ScrollBars ScrollBars { get => _scrollBars; set { _scrollBars = value; OnPropertiesChanged(); } }
        public bool WordWrap { get => _wordWrap; set { _wordWrap = value; OnPropertiesChanged(); } }
        public bool AcceptsReturn { get; set; } = true;
        public bool AcceptsTab { get; set; }
        public int LinesCount { get; set; }
    }

    public class RepositoryItemHyperLinkEdit : RepositoryItemTextEdit
    {
        public override string EditorTypeName => "HyperLinkEdit";
        public string Caption { get; set; } = string.Empty;
        public bool SingleClick { get; set; }
        public Color LinkColor { get; set; } = Color.Empty;
        public event OpenLinkEventHandler OpenLink;
        public void RaiseOpenLink(object sender, OpenLinkEventArgs e) => OpenLink?.Invoke(sender, e);
    }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        private TextEditStyles _textEditStyle;
        private BorderStyles _buttonsStyle;
        public RepositoryItemButtonEdit() { Buttons.CollectionChanged += (s, e) => OnPropertiesChanged(); }
        public override string EditorTypeName => "ButtonEdit";
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
        public BorderStyles ButtonsStyle { get => _buttonsStyle; set { _buttonsStyle = value; OnPropertiesChanged(); } }
        public virtual TextEditStyles TextEditStyle { get => _textEditStyle; set { _textEditStyle = value; OnPropertiesChanged(); } }
        public event ButtonPressedEventHandler ButtonClick;
        public event ButtonPressedEventHandler ButtonPressed;
        public void RaiseButtonClick(object sender, ButtonPressedEventArgs e) => ButtonClick?.Invoke(sender, e);
        public void RaiseButtonPressed(object sender, ButtonPressedEventArgs e) => ButtonPressed?.Invoke(sender, e);

        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemButtonEdit b)
            {
                _textEditStyle = b._textEditStyle; _buttonsStyle = b._buttonsStyle;
                Buttons.BeginUpdate();
                Buttons.Clear();
                foreach (EditorButton btn in b.Buttons) Buttons.Add(btn);
                Buttons.EndUpdate();
                ButtonClick += b.ButtonClick; ButtonPressed += b.ButtonPressed;
            }
        }
    }

    public class RepositoryItemPopupBase : RepositoryItemButtonEdit
    {
        public override string EditorTypeName => "PopupBaseEdit";
        public bool CloseOnLostFocus { get; set; } = true;
        public bool CloseOnOuterMouseClick { get; set; } = true;
        public bool ShowPopupCloseButton { get; set; } = true;
        public bool PopupSizeable { get; set; } = true;
        public ShowDropDown ShowDropDown { get; set; } = ShowDropDown.SingleClick;
        public Size PopupFormSize { get; set; }
        public Size PopupFormMinSize { get; set; }
        public event CancelEventHandler QueryPopUp;
        public event CancelEventHandler QueryCloseUp;
        public event CloseUpEventHandler CloseUp;
        public event EventHandler Closed;
        public event EventHandler Popup;
        public void RaiseQueryPopUp(object s, CancelEventArgs e) => QueryPopUp?.Invoke(s, e);
        public void RaiseQueryCloseUp(object s, CancelEventArgs e) => QueryCloseUp?.Invoke(s, e);
        public void RaiseCloseUp(object s, CloseUpEventArgs e) => CloseUp?.Invoke(s, e);
        public void RaiseClosed(object s, EventArgs e) => Closed?.Invoke(s, e);
        public void RaisePopup(object s, EventArgs e) => Popup?.Invoke(s, e);
    }

    public class RepositoryItemComboBox : RepositoryItemPopupBase
    {
        private int _dropDownRows = 7;
        public RepositoryItemComboBox() { Items.CollectionChanged += (s, e) => OnPropertiesChanged(); }
        public override string EditorTypeName => "ComboBoxEdit";
        public ComboBoxItemCollection Items { get; } = CreateItems();
        private static ComboBoxItemCollection CreateItems() => new ComboBoxItemCollection();
        public int DropDownRows { get => _dropDownRows; set { _dropDownRows = value; OnPropertiesChanged(); } }
        public bool Sorted { get; set; }
        public bool CycleOnDblClick { get; set; } = true;
        public bool ImmediatePopup { get; set; }
        public bool UseCtrlScroll { get; set; }
        public event EventHandler SelectedIndexChanged;
        public void RaiseSelectedIndexChanged(object s, EventArgs e) => SelectedIndexChanged?.Invoke(s, e);

        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemComboBox c && !(this is RepositoryItemImageComboBox))
            {
                Items.BeginUpdate();
                Items.Clear();
                foreach (var i in c.Items) Items.Add(i);
                Items.EndUpdate();
            }
        }
    }

    public class RepositoryItemImageComboBox : RepositoryItemComboBox
    {
        public RepositoryItemImageComboBox() { Items.CollectionChanged += (s, e) => OnPropertiesChanged(); }
        public override string EditorTypeName => "ImageComboBoxEdit";
        public new ImageComboBoxItemCollection Items { get; } = new ImageComboBoxItemCollection();
        public object SmallImages { get; set; }
        public object LargeImages { get; set; }
        public HorzAlignment GlyphAlignment { get; set; }

        public override string GetDisplayText(object editValue)
        {
            var item = Items.GetItem(editValue);
            return item != null ? item.Description : base.GetDisplayText(editValue);
        }

        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemImageComboBox c)
            {
                Items.BeginUpdate(); Items.Clear();
                foreach (var i in c.Items) Items.Add(i);
                Items.EndUpdate();
                SmallImages = c.SmallImages;
            }
        }
    }

    public class RepositoryItemLookUpEditBase : RepositoryItemPopupBase
    {
        private object _dataSource;
        private string _displayMember = string.Empty, _valueMember = string.Empty;
        public override string EditorTypeName => "LookUpEditBase";
        public object DataSource { get => _dataSource; set { _dataSource = value; OnPropertiesChanged(); } }
        public string DisplayMember { get => _displayMember; set { _displayMember = value ?? string.Empty; OnPropertiesChanged(); } }
        public string ValueMember { get => _valueMember; set { _valueMember = value ?? string.Empty; OnPropertiesChanged(); } }
        public int DropDownRows { get; set; } = 7;
        public BestFitMode BestFitMode { get; set; }

        /// <summary>The rows of the data source (a list, a table or a binding source).</summary>
        public IList GetRows()
        {
            object ds = _dataSource;
            if (ds is IListSource ls) ds = ls.GetList();
            if (ds is IList list) return list;
            if (ds is IEnumerable e) return e.Cast<object>().ToList();
            return new object[0];
        }

        public static object GetMember(object row, string member)
        {
            if (row == null) return null;
            if (string.IsNullOrEmpty(member)) return row;
            var prop = TypeDescriptor.GetProperties(row).Find(member, true);
            return prop?.GetValue(row);
        }

        protected internal virtual string EffectiveDisplayMember => DisplayMember;
        protected internal string EffectiveValueMember => string.IsNullOrEmpty(ValueMember) ? EffectiveDisplayMember : ValueMember;

        /// <summary>The value (ValueMember) of the row whose display text (DisplayMember) is the text given.</summary>
        public object GetKeyValueByDisplayText(string displayText)
        {
            foreach (var row in GetRows())
                if (string.Equals(Convert.ToString(GetMember(row, EffectiveDisplayMember)), displayText, StringComparison.Ordinal))
                    return GetMember(row, EffectiveValueMember);
            return null;
        }

        public object GetKeyValueByDisplayValue(object displayValue) => GetKeyValueByDisplayText(Convert.ToString(displayValue));

        /// <summary>The display text (DisplayMember) of the row whose value (ValueMember) is the value given.</summary>
        public object GetDisplayValueByKeyValue(object keyValue)
        {
            foreach (var row in GetRows())
                if (Equals(GetMember(row, EffectiveValueMember), keyValue) || Convert.ToString(GetMember(row, EffectiveValueMember)) == Convert.ToString(keyValue) && keyValue != null)
                    return GetMember(row, EffectiveDisplayMember);
            return null;
        }

        public object GetDataSourceRowByKeyValue(object keyValue)
        {
            foreach (var row in GetRows()) if (Equals(GetMember(row, EffectiveValueMember), keyValue)) return row;
            return null;
        }

        public override string GetDisplayText(object editValue)
        {
            if (editValue == null || editValue is DBNull) return NullText;
            var display = GetDisplayValueByKeyValue(editValue);
            return display != null ? Convert.ToString(display) : base.GetDisplayText(editValue);
        }

        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemLookUpEditBase l) { _dataSource = l._dataSource; _displayMember = l._displayMember; _valueMember = l._valueMember; }
        }
    }

    public class RepositoryItemLookUpEdit : RepositoryItemLookUpEditBase
    {
        public RepositoryItemLookUpEdit() { Columns.CollectionChanged += (s, e) => OnPropertiesChanged(); }
        public override string EditorTypeName => "LookUpEdit";
        public LookUpColumnInfoCollection Columns { get; } = new LookUpColumnInfoCollection();
        public bool ShowHeader { get; set; } = true;
        public bool ShowFooter { get; set; } = true;
        public bool ShowLines { get; set; } = true;
        public int SortColumnIndex { get; set; }
        public int PopupWidth { get; set; }
        public TextEditStyles SearchMode { get; set; }
        public bool AutoSearchColumnIndex { get; set; }

        protected internal override string EffectiveDisplayMember =>
            !string.IsNullOrEmpty(DisplayMember) ? DisplayMember : Columns.FirstOrDefault(c => c.Visible)?.FieldName ?? string.Empty;

        public void PopulateColumns()
        {
            Columns.BeginUpdate();
            Columns.Clear();
            var rows = GetRows();
            PropertyDescriptorCollection props = rows is ITypedList tl ? tl.GetItemProperties(null) : rows.Count > 0 ? TypeDescriptor.GetProperties(rows[0]) : null;
            if (props != null) foreach (PropertyDescriptor p in props) Columns.Add(new LookUpColumnInfo(p.Name, p.DisplayName));
            Columns.EndUpdate();
        }

        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemLookUpEdit l)
            {
                Columns.BeginUpdate(); Columns.Clear();
                foreach (LookUpColumnInfo c in l.Columns) Columns.Add(c);
                Columns.EndUpdate();
            }
        }
    }

    public class RepositoryItemPopupContainerEdit : RepositoryItemPopupBase
    {
        public override string EditorTypeName => "PopupContainerEdit";
        public PopupContainerControl PopupControl { get; set; }
        public event QueryResultValueEventHandler QueryResultValue;
        public event QueryDisplayTextEventHandler QueryDisplayText;
        public void RaiseQueryResultValue(object s, QueryResultValueEventArgs e) => QueryResultValue?.Invoke(s, e);
        public void RaiseQueryDisplayText(object s, QueryDisplayTextEventArgs e) => QueryDisplayText?.Invoke(s, e);

        public override string GetDisplayText(object editValue)
        {
            var e = new QueryDisplayTextEventArgs(editValue, base.GetDisplayText(editValue));
            QueryDisplayText?.Invoke(OwnerEdit ?? (object)this, e);
            return e.DisplayText;
        }

        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemPopupContainerEdit p)
            {
                PopupControl = p.PopupControl; CloseOnLostFocus = p.CloseOnLostFocus; CloseOnOuterMouseClick = p.CloseOnOuterMouseClick;
                QueryResultValue += p.QueryResultValue; QueryDisplayText += p.QueryDisplayText;
            }
        }
    }

    public class RepositoryItemSpinEdit : RepositoryItemButtonEdit
    {
        private decimal _min, _max, _increment = 1;
        private bool _isFloat = true;
        public override string EditorTypeName => "SpinEdit";
        public decimal MinValue { get => _min; set { _min = value; OnPropertiesChanged(); } }
        public decimal MaxValue { get => _max; set { _max = value; OnPropertiesChanged(); } }
        public decimal Increment { get => _increment; set { _increment = value; OnPropertiesChanged(); } }
        public bool IsFloatValue { get => _isFloat; set { _isFloat = value; OnPropertiesChanged(); } }
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemSpinEdit s) { _min = s._min; _max = s._max; _increment = s._increment; _isFloat = s._isFloat; }
        }
    }

    public class RepositoryItemCalcEdit : RepositoryItemPopupBase
    {
        public override string EditorTypeName => "CalcEdit";
        public int Precision { get; set; } = 6;
    }

    public class RepositoryItemDateEdit : RepositoryItemPopupBase
    {
        public override string EditorTypeName => "DateEdit";
        public RepositoryItemTimeEdit VistaTimeProperties { get; } = new RepositoryItemTimeEdit();
        public DateTime MinValue { get; set; } = DateTime.MinValue;
        public DateTime MaxValue { get; set; } = DateTime.MinValue;
        public DefaultBoolean VistaDisplayMode { get; set; }
        public DefaultBoolean VistaEditTime { get; set; }
        public bool ShowClear { get; set; } = true;
        public bool ShowToday { get; set; } = true;
    }

    public class RepositoryItemTimeEdit : RepositoryItemButtonEdit
    {
        public override string EditorTypeName => "TimeEdit";
        public bool ShowToday { get; set; }
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
        private string _caption = "Check";
        private HorzAlignment _glyphAlignment;
        private bool _allowGrayed;
        public override string EditorTypeName => "CheckEdit";
        public string Caption { get => _caption; set { _caption = value; OnPropertiesChanged(); } }
        public HorzAlignment GlyphAlignment { get => _glyphAlignment; set { _glyphAlignment = value; OnPropertiesChanged(); } }
        public bool AllowGrayed { get => _allowGrayed; set { _allowGrayed = value; OnPropertiesChanged(); } }
        public StyleIndeterminate NullStyle { get; set; } = StyleIndeterminate.Grayed;
        public CheckStyles CheckStyle { get; set; }
        public int RadioGroupIndex { get; set; } = -1;
        public object ValueChecked { get; set; } = true;
        public object ValueUnchecked { get; set; } = false;
        public object ValueGrayed { get; set; }
        public event EventHandler CheckedChanged;
        public event EventHandler CheckStateChanged;
        public void RaiseCheckedChanged(object s, EventArgs e) => CheckedChanged?.Invoke(s, e);
        public void RaiseCheckStateChanged(object s, EventArgs e) => CheckStateChanged?.Invoke(s, e);

        public override string GetDisplayText(object editValue) => Equals(editValue, ValueChecked) ? "Checked" : Equals(editValue, ValueUnchecked) ? "Unchecked" : string.Empty;

        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemCheckEdit c)
            {
                _caption = c._caption; _glyphAlignment = c._glyphAlignment; _allowGrayed = c._allowGrayed;
                NullStyle = c.NullStyle; ValueChecked = c.ValueChecked; ValueUnchecked = c.ValueUnchecked; ValueGrayed = c.ValueGrayed;
                CheckedChanged += c.CheckedChanged;
            }
        }
    }

    public class RepositoryItemRadioGroup : RepositoryItem
    {
        private int _columns;
        public RepositoryItemRadioGroup() { Items.CollectionChanged += (s, e) => OnPropertiesChanged(); }
        public override string EditorTypeName => "RadioGroup";
        public RadioGroupItemCollection Items { get; } = new RadioGroupItemCollection();
        public int Columns { get => _columns; set { _columns = value; OnPropertiesChanged(); } }
        public bool EnableFocusRect { get; set; }
        public override string GetDisplayText(object editValue)
        {
            var i = Items.GetItemIndexByValue(editValue);
            return i >= 0 ? Items[i].Description : base.GetDisplayText(editValue);
        }
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemRadioGroup r) { Items.BeginUpdate(); Items.Clear(); foreach (RadioGroupItem i in r.Items) Items.Add(i); Items.EndUpdate(); _columns = r._columns; }
        }
    }

    /// <summary>The repository items of a container control (a grid keeps its cell editors here).</summary>
    public class RepositoryItemCollection : System.Collections.ObjectModel.Collection<RepositoryItem>
    {
        public void AddRange(RepositoryItem[] items) { foreach (var i in items) Add(i); }

        /// <summary>Creates, adds and returns a repository item of the registered editor name.</summary>
        public RepositoryItem Add(string editorName)
        {
            var info = Registrator.EditorRegistrationInfo.Default.Editors[editorName];
            if (info == null) throw new ArgumentException("Unknown editor: " + editorName, nameof(editorName));
            var item = info.CreateRepositoryItem();
            Add(item);
            return item;
        }

        public RepositoryItem this[string name] => this.FirstOrDefault(i => i.Name == name);
    }

    public class PersistentRepository : Component
    {
        public PersistentRepository() { }
        public PersistentRepository(IContainer container) { container?.Add(this); }
        public RepositoryItemCollection Items { get; } = new RepositoryItemCollection();
    }
}
