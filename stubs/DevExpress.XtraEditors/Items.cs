// Stand-in for the DevExpress.XtraEditors.Controls item types (DevExpress.XtraEditors assembly): editor
// buttons, combo/lookup/radio items and their collections.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using DevExpress.Utils;

namespace DevExpress.XtraEditors.Controls
{
    /// <summary>A typed list (a CollectionBase, as callers expect) that tells its owner when it changes.</summary>
    public class NotifyingList<T> : CollectionBase, IEnumerable<T>
    {
        private int _updating;
        public event EventHandler CollectionChanged;
        protected void Fire() { if (_updating == 0) CollectionChanged?.Invoke(this, EventArgs.Empty); }
        public void BeginUpdate() => _updating++;
        public void EndUpdate() { if (_updating > 0 && --_updating == 0) Fire(); }

        public T this[int index] { get => (T)List[index]; set => List[index] = value; }
        public int Add(T item) => List.Add(item);
        public void Insert(int index, T item) => List.Insert(index, item);
        public void Remove(T item) => List.Remove(item);
        public bool Contains(T item) => List.Contains(item);
        public int IndexOf(T item) => List.IndexOf(item);
        protected void AddItems(IEnumerable<T> items) { BeginUpdate(); try { foreach (var i in items) Add(i); } finally { EndUpdate(); } }
        public void AddRange(T[] items) => AddItems(items);
        public T[] ToArray() => InnerList.Cast<T>().ToArray();

        IEnumerator<T> IEnumerable<T>.GetEnumerator() => InnerList.Cast<T>().GetEnumerator();
        protected virtual void OnItemAdded(T item) { }
        protected override void OnInsert(int index, object value) { OnItemAdded((T)value); base.OnInsert(index, value); }
        protected override void OnInsertComplete(int index, object value) { base.OnInsertComplete(index, value); Fire(); }
        protected override void OnRemoveComplete(int index, object value) { base.OnRemoveComplete(index, value); Fire(); }
        protected override void OnSetComplete(int index, object oldValue, object newValue) { base.OnSetComplete(index, oldValue, newValue); Fire(); }
        protected override void OnClearComplete() { base.OnClearComplete(); Fire(); }
    }

    public class EditorButton
    {
        public EditorButton() : this(ButtonPredefines.Ellipsis) { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        public EditorButton(ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft,
            ImageLocation imageLocation, Image image, KeyShortcut shortcut, AppearanceObject appearance, string toolTip,
            object tag, SuperToolTip superTip, bool enableImageTransparency)
        {
            Kind = kind; Caption = caption; Width = width; Enabled = enabled; Visible = visible; IsLeft = isLeft;
            ImageLocation = imageLocation; Image = image; Shortcut = shortcut ?? KeyShortcut.Empty;
            if (appearance != null) Appearance.Assign(appearance);
            ToolTip = toolTip; Tag = tag; SuperTip = superTip; EnableImageTransparency = enableImageTransparency;
        }
        public EditorButton(ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft,
            ImageLocation imageLocation, Image image, KeyShortcut shortcut, AppearanceObject appearance, string toolTip, object tag, SuperToolTip superTip)
            : this(kind, caption, width, enabled, visible, isLeft, imageLocation, image, shortcut, appearance, toolTip, tag, superTip, true) { }
        public EditorButton(ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft,
            ImageLocation imageLocation, Image image, KeyShortcut shortcut, AppearanceObject appearance, string toolTip)
            : this(kind, caption, width, enabled, visible, isLeft, imageLocation, image, shortcut, appearance, toolTip, null, null, true) { }

        public ButtonPredefines Kind { get; set; }
        public string Caption { get; set; } = string.Empty;
        public int Width { get; set; } = -1;
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool IsLeft { get; set; }
        public ImageLocation ImageLocation { get; set; }
        public Image Image { get; set; }
        public KeyShortcut Shortcut { get; set; } = KeyShortcut.Empty;
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public string ToolTip { get; set; }
        public object Tag { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public bool EnableImageTransparency { get; set; }
        public bool IsDefaultButton { get; set; }
        public int Index => Collection?.IndexOf(this) ?? -1;
        public EditorButtonCollection Collection { get; internal set; }

        /// <summary>The text a stock button shows for this kind.</summary>
        internal string DisplayCaption
        {
            get
            {
                if (!string.IsNullOrEmpty(Caption)) return Caption;
                switch (Kind)
                {
                    case ButtonPredefines.Ellipsis: return "...";
                    case ButtonPredefines.Combo: case ButtonPredefines.Down: case ButtonPredefines.SpinDown: return "▾";
                    case ButtonPredefines.Up: case ButtonPredefines.SpinUp: return "▴";
                    case ButtonPredefines.Right: case ButtonPredefines.SpinRight: return "›";
                    case ButtonPredefines.Left: case ButtonPredefines.SpinLeft: return "‹";
                    case ButtonPredefines.Delete: case ButtonPredefines.Close: case ButtonPredefines.Clear: return "×";
                    case ButtonPredefines.Plus: return "+";
                    case ButtonPredefines.Minus: return "-";
                    case ButtonPredefines.OK: return "OK";
                    case ButtonPredefines.Search: return "?";
                    case ButtonPredefines.Redo: return "↷";
                    case ButtonPredefines.Undo: return "↶";
                    default: return string.Empty;
                }
            }
        }
    }

    public class EditorButtonCollection : NotifyingList<EditorButton>
    {
        protected override void OnItemAdded(EditorButton item) => item.Collection = this;
        public EditorButton this[string caption] => ((IEnumerable<EditorButton>)this).FirstOrDefault(b => b.Caption == caption);
        public int VisibleCount => ((IEnumerable<EditorButton>)this).Count(b => b.Visible);
    }

    /// <summary>The items of a combo box editor (plain objects).</summary>
    public class ComboBoxItemCollection : NotifyingList<object>
    {
        public ComboBoxItemCollection() { }
        public void AddRange(ICollection items) { BeginUpdate(); try { foreach (var i in items) Add(i); } finally { EndUpdate(); } }
        public new void AddRange(object[] items) => AddRange((ICollection)items);
        public new int Add(object item) => base.Add(item);
    }

    public class ComboBoxItem
    {
        public ComboBoxItem() { }
        public ComboBoxItem(object value) { Value = value; }
        public object Value { get; set; }
        public override string ToString() => Convert.ToString(Value);
    }

    public class ImageComboBoxItem : ComboBoxItem
    {
        public ImageComboBoxItem() { }
        public ImageComboBoxItem(object value) : this(Convert.ToString(value), value, -1) { }
        public ImageComboBoxItem(string description, object value) : this(description, value, -1) { }
        public ImageComboBoxItem(string description, int imageIndex) : this(description, null, imageIndex) { }
        public ImageComboBoxItem(string description, object value, int imageIndex) : base(value) { Description = description; ImageIndex = imageIndex; }
        public string Description { get; set; }
        public int ImageIndex { get; set; } = -1;
        public override string ToString() => Description ?? Convert.ToString(Value);
    }

    public class ImageComboBoxItemCollection : ComboBoxItemCollection
    {
        public int Add(ImageComboBoxItem item) => base.Add(item);
        public void AddRange(ImageComboBoxItem[] items) => base.AddRange(items.Cast<object>().ToArray());
        public ImageComboBoxItem GetItem(object value) => ((IEnumerable)this).OfType<ImageComboBoxItem>().FirstOrDefault(i => Equals(i.Value, value));
    }

    public class LookUpColumnInfo
    {
        public LookUpColumnInfo() { }
        public LookUpColumnInfo(string fieldName) : this(fieldName, fieldName) { }
        public LookUpColumnInfo(string fieldName, string caption) : this(fieldName, caption, 20) { }
        public LookUpColumnInfo(string fieldName, string caption, int width) { FieldName = fieldName; Caption = caption; Width = width; }
        public LookUpColumnInfo(string fieldName, string caption, int width, FormatType formatType, string formatString, bool visible, HorzAlignment alignment)
            : this(fieldName, caption, width) { FormatType = formatType; FormatString = formatString; Visible = visible; Alignment = alignment; }
        public LookUpColumnInfo(string fieldName, string caption, int width, FormatType formatType, string formatString, bool visible, HorzAlignment alignment, DevExpress.Data.ColumnSortOrder sortOrder)
            : this(fieldName, caption, width, formatType, formatString, visible, alignment) { SortOrder = sortOrder; }
        public LookUpColumnInfo(string fieldName, int width) : this(fieldName, fieldName, width) { }
        public LookUpColumnInfo(string fieldName, int width, string caption) : this(fieldName, caption, width) { }
        public string FieldName { get; set; }
        public string Caption { get; set; }
        public int Width { get; set; }
        public bool Visible { get; set; } = true;
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; }
        public HorzAlignment Alignment { get; set; }
        public DevExpress.Data.ColumnSortOrder SortOrder { get; set; }
    }

    public class LookUpColumnInfoCollection : NotifyingList<LookUpColumnInfo>
    {
        public LookUpColumnInfo this[string fieldName] => ((IEnumerable<LookUpColumnInfo>)this).FirstOrDefault(c => c.FieldName == fieldName);
        public int VisibleCount => ((IEnumerable<LookUpColumnInfo>)this).Count(c => c.Visible);
    }

    public class RadioGroupItem
    {
        public RadioGroupItem() { }
        public RadioGroupItem(object value, string description) { Value = value; Description = description; }
        public RadioGroupItem(object value, string description, bool enabled) : this(value, description) { Enabled = enabled; }
        public object Value { get; set; }
        public string Description { get; set; }
        private bool _enabled = true;
        internal event EventHandler EnabledChanged;
        public bool Enabled
        {
            get => _enabled;
            set { if (_enabled != value) { _enabled = value; EnabledChanged?.Invoke(this, EventArgs.Empty); } }
        }
        public object Tag { get; set; }
        public override string ToString() => Description;
    }

    public class RadioGroupItemCollection : NotifyingList<RadioGroupItem>
    {
        public int GetItemIndexByValue(object value)
        {
            for (int i = 0; i < Count; i++) if (Equals(this[i].Value, value)) return i;
            return -1;
        }
    }

    public class ListBoxItem
    {
        public ListBoxItem() { }
        public ListBoxItem(object value) { Value = value; }
        public object Value { get; set; }
        public object Tag { get; set; }
        public override string ToString() => Convert.ToString(Value);
    }

    public class CheckedListBoxItem : ListBoxItem
    {
        public CheckedListBoxItem() { }
        public CheckedListBoxItem(object value) : base(value) { }
        public CheckedListBoxItem(object value, bool isChecked) : base(value) { CheckState = isChecked ? System.Windows.Forms.CheckState.Checked : System.Windows.Forms.CheckState.Unchecked; }
        public CheckedListBoxItem(object value, string description) : base(value) { Description = description; }
        public CheckedListBoxItem(object value, string description, System.Windows.Forms.CheckState checkState) : this(value, description) { CheckState = checkState; }
        public CheckedListBoxItem(object value, System.Windows.Forms.CheckState checkState) : base(value) { CheckState = checkState; }
        private System.Windows.Forms.CheckState _checkState;
        internal event EventHandler CheckStateChanged;
        public string Description { get; set; }
        public System.Windows.Forms.CheckState CheckState
        {
            get => _checkState;
            set { if (_checkState != value) { _checkState = value; CheckStateChanged?.Invoke(this, EventArgs.Empty); } }
        }
        public bool Enabled { get; set; } = true;
        public override string ToString() => Description ?? base.ToString();
    }

    public class CheckedListBoxItemCollection : NotifyingList<CheckedListBoxItem>
    {
        public int Add(object value) => base.Add(value as CheckedListBoxItem ?? new CheckedListBoxItem(value));
        public int Add(object value, string description) => base.Add(new CheckedListBoxItem(value, description));
        public int Add(object value, bool isChecked) => base.Add(new CheckedListBoxItem(value, isChecked));
        public int Add(object value, System.Windows.Forms.CheckState checkState) => base.Add(new CheckedListBoxItem(value, checkState));
        public int Add(object value, string description, System.Windows.Forms.CheckState checkState, bool enabled) => base.Add(new CheckedListBoxItem(value, description, checkState) { Enabled = enabled });
    }

    public class ImageListBoxItemCollection : NotifyingList<ImageListBoxItem>
    {
        public int Add(object value) => base.Add(value as ImageListBoxItem ?? new ImageListBoxItem(value));
        public int Add(object value, int imageIndex) => base.Add(new ImageListBoxItem(value, imageIndex));
        public int Add(object value, string description, int imageIndex) => base.Add(new ImageListBoxItem(value, description, imageIndex));
    }

    public class ImageListBoxItem : ListBoxItem
    {
        public ImageListBoxItem() { }
        public ImageListBoxItem(object value) : this(value, -1) { }
        public ImageListBoxItem(object value, int imageIndex) : base(value) { ImageIndex = imageIndex; }
        public ImageListBoxItem(object value, string description, int imageIndex) : this(value, imageIndex) { Description = description; }
        public string Description { get; set; }
        public int ImageIndex { get; set; } = -1;
        public override string ToString() => Description ?? base.ToString();
    }
}
